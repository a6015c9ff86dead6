' Opens a header/lines application as a tab in a DevExpress DocumentGroup and prepares it for use.
' AbrirUcCL looks for an existing tab whose Tag matches the request and activates it; otherwise it
' builds an ApCabLin, checks permissions, builds its ContenedorCabLin, loads the data context and
' auxiliary data, adds the panel and sets the starting state. The constructor notes whether the
' entity context's connection starts closed, and if so EstableceDataContext and
' EstableceOrigenDatosAuxiliares open and close it around their work. Saved grid layouts are
' restored once on the control's Loaded event, and the EstableceSoloLectura overloads lock
' editors, grids and buttons.
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports System.Linq
Imports DevExpress.Xpf.Bars
Imports System.Collections.Generic
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Mvvm.Native
Imports DevExpress.Xpf.Core
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Mvvm
Imports DevExpress.Data.Filtering
Imports System.IO
Imports System.Text
Imports norbeno.Datos
Imports norbeno
Imports PKICOAS

Partial Public Class ApCabLin
#Region "Propiedades"
    ''' <summary>
    ''' Panel that hosts this instance; its Tag is what tab-reuse lookups match and what
    ''' Contexto_SavingChanges passes on when refreshing other tabs.
    ''' </summary>
    Public DocPanel As DocumentPanel = New DocumentPanel

#End Region
#Region "Métodos"
    ''' <summary>
    ''' Every exception, including a denied permission, is caught and shown in a message box, so
    ''' nothing propagates to the caller.
    ''' </summary>
    Public Shared Sub AbrirUcCL(Aplicacion As IApCabLin, DocumentGroup As DocumentGroup, TagsApARefrescar As String(), dcfg As DatosConfiguracionCliente, dcn As DatosConexionCliente,
                     NumeroBD As Integer, dsc As DatosSesionCliente, OtrosParametros As String, ValorCampoIndice As Object, Optional SoloUnNuevo As Boolean = True,
                     Optional FuncionAyuda As Ayuda = Nothing,
                     Optional FuncionDiseño As Diseño = Nothing,
                     Optional FuncionErrorNoControlado As ErrorNoControlado = Nothing)

        Try
            Dim pan As DocumentPanel
            Dim ApCL As ApCabLin = Nothing
            Dim nuevo As Boolean = True
            If ValorCampoIndice Is Nothing Then

                ' With no index value and a non-empty CampoIndice, this is a new record.
                ' SoloUnNuevo reuses the tab tagged "<type>.<title>.NUEVO", as CambiarEstado tags a
                ' new record, which allows only one new-record tab per type.
                If Aplicacion.CampoIndice <> "" Then
                    If SoloUnNuevo = True Then
                        ' The close-button mode is applied only on this path, when a new record is
                        ' opened with SoloUnNuevo.
                        If Configuracion.MostrarBotonCerrarEnPestaña Then DocumentGroup.ClosePageButtonShowMode = ClosePageButtonShowMode.InAllTabPageHeaders
                        ' Matches the tag built from the type name and the title, e.g. type Foo
                        ' with title Bar gives "Foo.Bar.NUEVO".
                        Dim Existe = (From item In DocumentGroup.Items Where TypeOf item Is DocumentPanel AndAlso item.Tag = Aplicacion.GetType.Name & "." & Aplicacion.Titulo & ".NUEVO").ToList
                        If Existe.Count > 0 Then
                            pan = DirectCast(Existe.First, DocumentPanel)
                            nuevo = False
                        Else
                            pan = New DocumentPanel
                        End If
                    Else
                        pan = New DocumentPanel
                    End If
                Else
                    'Si el campo índice es vacío no puede haber más de un objeto abierto de la misma lista
                    Dim NombrePanel As String
                    If OtrosParametros.ToLower.Contains("idap=") Then
                        NombrePanel = Rutinas.Ttagi(OtrosParametros.ToLower, "idap")
                    Else
                        NombrePanel = Aplicacion.GetType.Name
                    End If
                    ' With no index field, the tag is just NombrePanel, so at most one such tab
                    ' per name is ever reused.
                    Dim ExistePanel = From item In DocumentGroup.Items Where TypeOf item Is DocumentPanel AndAlso item.Tag = NombrePanel
                    If ExistePanel.Count > 0 Then
                        pan = DirectCast(ExistePanel.First, DocumentPanel)
                        nuevo = False
                    Else
                        pan = New DocumentPanel
                    End If
                End If
            Else
                If OtrosParametros.ToLower.Contains("idap=") Then
                    Dim DefinicionAPLT As String = Rutinas.Ttagi(OtrosParametros.ToLower, "idap")

                    ' With idap given, the tag is "<idap value>.<index value>", e.g. index 42
                    ' gives "<idap value>.42", so each record gets its own tab.
                    Dim ExistePanel = From item In DocumentGroup.Items Where TypeOf item Is DocumentPanel AndAlso item.Tag = DefinicionAPLT & "." & ValorCampoIndice.ToString()
                    If ExistePanel.Count > 0 Then
                        pan = DirectCast(ExistePanel.First, DocumentPanel)
                        nuevo = False
                    Else
                        pan = New DocumentPanel
                    End If

                Else
                    ' Without idap, the tag is "<type name>.<index value>", e.g. type Foo with
                    ' index 42 gives "Foo.42".
                    Dim ExistePanel = From item In DocumentGroup.Items Where TypeOf item Is DocumentPanel AndAlso item.Tag = Aplicacion.GetType.Name & "." & ValorCampoIndice.ToString()
                    If ExistePanel.Count > 0 Then
                        pan = DirectCast(ExistePanel.First, DocumentPanel)
                        nuevo = False
                    Else
                        pan = New DocumentPanel
                    End If
                End If
            End If


            ' Only a freshly created panel gets a new ApCabLin; a reused panel is just activated
            ' below and ApCL stays Nothing.
            If nuevo Then
                DXSplashScreen.Show(Of SplashScreenJalberen)(startupLocation:=WindowStartupLocation.CenterScreen)
                DXSplashScreen.SetState("Cargando ...")


                ' Aplicacion is passed both as the IApCabLin and as the UserControl, so it must be
                ' both.
                ApCL = New ApCabLin(Aplicacion, Aplicacion, TagsApARefrescar, dcfg, dcn, NumeroBD, dsc, OtrosParametros)
                ApCL.DelegadoAyuda = FuncionAyuda
                ApCL.DelegadoDiseño = FuncionDiseño
                ApCL.DelegadoErrorNoControlado = FuncionErrorNoControlado

                ' DocPanel and GrupoDocumentos are set before EstableceApCabLin so the application
                ' sees a fully linked instance.
                ApCL.DocPanel = pan
                ApCL.GrupoDocumentos = DocumentGroup
                Aplicacion.EstableceApCabLin(ApCL)
                ApCL.Titulo = Aplicacion.Titulo
                ApCL.PermisosConcedidos = Aplicacion.ObtienePermisos
                ' The thrown code PERMISO_DENEGADO is caught below and shown with the "Permiso
                ' Denegado" caption; the panel is never added.
                If ApCL.PermisosConcedidos.Consultar = False Then
                    Throw New TSException("No tiene permiso para abrir esta aplicación", "PERMISO_DENEGADO")
                Else
                    ApCL.Estado = EstadosCablin.SinDatos
                    ' The container is built before the data context is loaded, because
                    ' EstableceDataContext and EstableceOrigenDatosAuxiliares work through
                    ' ContenedorCL.
                    Dim Cntr As New ContenedorCabLin(ApCL, Aplicacion, pan)
                    Cntr.btAyuda.IsVisible = (Not FuncionAyuda Is Nothing)
                    Cntr.MenuDiseño.IsVisible = (Not FuncionDiseño Is Nothing)
                    ApCL.ErroresValidacion = New ErroresValidacion(Cntr.lpMensajes)
                    ApCL.EstableceDataContext(ValorCampoIndice)

                    ApCL.EstableceOrigenDatosAuxiliares()

                    ' The panel is filled and added to the group only after loading succeeds, so a
                    ' failure above leaves the group unchanged.
                    pan.Content = Cntr
                    ' ImmediatelyRemove takes a closed tab out of DocumentGroup.Items, so later
                    ' lookups by Tag will not find it.
                    pan.ClosingBehavior = ClosingBehavior.ImmediatelyRemove
                    DocumentGroup.Items.Add(pan)
                End If
            End If

            ' dm is looked up once from the group and reused on later calls.
            If dm Is Nothing Then dm = LayoutItemsHelper.GetDockLayoutManager(DocumentGroup)
            dm.Activate(pan)
            ' Cargado is raised only for a newly built instance and only after its panel is
            ' activated.
            If nuevo And Not ApCL Is Nothing Then
                ApCL.LanzaEventoCargado()
                ApCL.ContenedorCL.MenuDiseño.IsVisible = (Not FuncionDiseño Is Nothing)
                If ApCL.PermisosConcedidos.Exportar = False Then ApCL.ContenedorCL.btExportar.IsEnabled = False
                ' Non-empty CampoIndice with an index value gives ModificandoRegistro, without one
                ' gives Nuevo; an empty CampoIndice gives AplicacionSinIndice.
                If ApCL.IApCL.CampoIndice <> "" Then
                    If ValorCampoIndice IsNot Nothing Then
                        ApCL.Estado = EstadosCablin.ModificandoRegistro
                    Else
                        ApCL.Estado = EstadosCablin.Nuevo
                    End If
                Else
                    ApCL.Estado = EstadosCablin.AplicacionSinIndice
                End If

            End If
            If ApCL IsNot Nothing Then
                ' ValidarControles is switched on at ContextIdle priority, so validation starts
                ' only after pending layout and binding work on the dispatcher has run.
                ApCL.uc.Dispatcher.BeginInvoke(New Action(Sub()
                                                              ApCL.ValidarControles = True
                                                          End Sub), System.Windows.Threading.DispatcherPriority.ContextIdle)
            End If

        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()


            ' Codes matching ERROR_SIMPLE.* show only the message; PERMISO_DENEGADO uses its own
            ' caption; any other error also shows the stack trace.
            If TSException.Es(ex, "ERROR_SIMPLE.*") Then
                DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Else
                If TSException.Es(ex, "PERMISO_DENEGADO") Then
                    DXMessageBox.Show(ex.Message, "Permiso Denegado", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Else
                    DXMessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error en AbrirucCL", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End If
            End If
        End Try

    End Sub
    Public Sub LanzaEventoCargado()
        RaiseEvent Cargado()
    End Sub
    ''' <summary>
    ''' Stores the session, connection and configuration objects and gets the entity context from
    ''' the application.
    ''' </summary>
    Public Sub New(IApCL As IApCabLin, uc As UserControl, TagsApARefrescar As String(), dcfg As DatosConfiguracionCliente, dcn As DatosConexionCliente,
                  NumeroBD As Integer, dsc As DatosSesionCliente, OtrosParametros As String)
        Me.NumeroBD = NumeroBD
        Me.uc = uc
        Me.IApCL = IApCL
        Me.TagsApARefrescar = TagsApARefrescar
        Me.dcfg = dcfg
        Me.dcn = dcn
        Me.dsc = dsc
        Me.OtrosParametros = OtrosParametros
        Me.NombreTablaBase = IApCL.NombreTablaBase

        Me.bdEntidad = IApCL.ObtieneContexto(dcn)
        If Me.bdEntidad IsNot Nothing Then
            ' AperturaAutomatica is set only when the connection is closed at construction time;
            ' it tells the load methods to open and close the connection themselves.
            If Me.bdEntidad.Connection.State = ConnectionState.Closed Then
                AperturaAutomatica = True
            End If
        End If
        ' The refresh of other tabs on save is hooked only when ModoEventosContextoSavingChanges
        ' is EventoSavingChanges.
        If Configuracion.ModoEventosContextoSavingChanges = ModoContextoSavingChangesEnum.EventoSavingChanges AndAlso Me.bdEntidad IsNot Nothing Then AddHandler Me.bdEntidad.SavingChanges, AddressOf Contexto_SavingChanges

        ' Grid layouts are restored when the control raises Loaded, handled by usctrl_Cargado.
        AddHandler uc.Loaded, AddressOf usctrl_Cargado
    End Sub
    Private Sub usctrl_Cargado(sender As Object, e As RoutedEventArgs)
        Try
            If Me.DelegadoDiseño IsNot Nothing Then
                ' Runs only with a design delegate and at least one grid, and only once:
                ' DiseñoCargado is set before the restore, so a failed restore is not retried on
                ' later Loaded events.
                If Me.Lineas.Count > 0 AndAlso Not Me.DiseñoCargado Then
                    Try
                        Me.DiseñoCargado = True
                        Dim DiseñoODB As Byte() = Nothing
                        ' The current layout is captured before any saved layout is applied.
                        Me.DiseñoOriginal = Me.ContenedorCL.ObtieneDiseñoActual
                        ' Asks the delegate to open the design stored under the control's full
                        ' type name; Nothing means no saved design and the grids keep their
                        ' layout.
                        DiseñoODB = Me.DelegadoDiseño(Me.bdEntidad, OperacionDiseñoEnum.ABRIR, Me.uc.GetType.ToString, "", True, Nothing)
                        If DiseñoODB IsNot Nothing Then

                            Dim dr As New DiseñoRejillas

                            ' The bytes are read as UTF-16 text and deserialized into
                            ' DiseñoRejillas.
                            dr = norbeno.Utilidades.deserializar(System.Text.Encoding.Unicode.GetString(DiseñoODB), dr.GetType)

                            Dim i As Integer
                            For Each Rejilla In Me.Lineas
                                i += 1
                                ' i counts every grid, named or not, so an unnamed third grid
                                ' becomes "tsRejilla-3"; saved layouts match only if the grid
                                ' order is unchanged.
                                If Rejilla.Name = "" Then Rejilla.Name = "tsRejilla-" & i.ToString
                                Try


                                    ' Layouts are matched by grid name; when several share a name,
                                    ' the first is used.
                                    If dr.Rejillas.Any(Function(r) r.Nombre = Rejilla.Name) Then
                                        Dim dise = dr.Rejillas.Where(Function(r) r.Nombre = Rejilla.Name).First
                                        Rejilla.RestoreLayoutFromStream(New MemoryStream(dise.Diseño))

                                    End If
                                Catch exr As Exception
                                    ' A failure on one grid is reported and the loop goes on with
                                    ' the next grid.
                                    If Me.DelegadoErrorNoControlado IsNot Nothing Then Me.DelegadoErrorNoControlado.Invoke(Me, exr)
                                End Try
                            Next


                        End If

                    Catch ex As Exception
                        If Me.DelegadoErrorNoControlado IsNot Nothing Then Me.DelegadoErrorNoControlado.Invoke(Me, ex)
                    End Try
                End If


            End If


        Catch ex As Exception
            ' Errors outside the inner handlers are only written to debug output.
            Debug.Write(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the data for the given index value and binds it to both the control and the
    ''' container's application.
    ''' </summary>
    Public Sub EstableceDataContext(ValorCampoIndice As Object, Optional ByVal BackGround As Boolean = False)
        If Me.AperturaAutomatica Then
            If Me.bdEntidad.Connection.State = ConnectionState.Closed Then
                Me.bdEntidad.Connection.Open()
            End If
        End If
        Try
            Me.DataContext = Me.IApCL.ObtieneDataContext(ValorCampoIndice, BackGround)
            Me.uc.DataContext = Me.DataContext
            Me.ContenedorCL.Aplicacion.DataContext = Me.DataContext
            ' The control scan runs only the first time, while ObjetosContenedores is empty, so
            ' later reloads only swap the DataContext and the key handler is not added twice.
            If Me.ObjetosContenedores.Count = 0 Then
                ObtieneControlesTS(Me.uc.Content, Me.ControlesTS, Me.ObjetosContenedores, Me.Lineas, 0)
                RaiseEvent DespuesObtenerControlesTS()
                ' Selectable objects are ordered by TabIndex.
                ObjetosSeleccionables = (From os As ObjetoSeleccionable In ObjetosSeleccionables Order By os.TabIndex Select os).ToList()
                AddHandler Me.uc.PreviewKeyDown, AddressOf ApCabLin_PreviewKeyDown
                For Each rj In Me.Lineas
                    tsGridControl.EstableceFilterPopupModePredeterminados(rj)

                Next

            End If
        Catch ex As Exception
            ' Rethrows with the same message and the original exception as InnerException.
            Throw New Exception(ex.Message, ex)
        Finally
            ' When the connection was opened here it is closed again even on failure, and errors
            ' while closing are ignored.
            Try
                If Me.AperturaAutomatica Then
                    Me.bdEntidad.Connection.Close()
                End If

            Catch exr As Exception

            End Try
        End Try
    End Sub
    Public Sub EstableceOrigenDatosAuxiliares(Optional ByVal BackGround As Boolean = False)
        If Me.AperturaAutomatica Then
            If Me.bdEntidad.Connection.State = ConnectionState.Closed Then
                Me.bdEntidad.Connection.Open()
            End If
        End If
        Try
            Me.IApCL.EstableceOrigenDatosAuxiliares(BackGround)
            ' The template print controls are shown only when the template combo has items and the
            ' user has the Impresion permission.
            Me.ContenedorCL.bePlantilla.IsVisible = Not (Me.ContenedorCL.cbPlantillaAImprimir.ItemsSource Is Nothing OrElse Me.ContenedorCL.cbPlantillaAImprimir.ItemsSource.Count = 0 OrElse Not Me.PermisosConcedidos.Impresion)
            Me.ContenedorCL.btImprimirPlantilla.IsVisible = Not (Me.ContenedorCL.cbPlantillaAImprimir.ItemsSource Is Nothing OrElse Me.ContenedorCL.cbPlantillaAImprimir.ItemsSource.Count = 0 OrElse Not Me.PermisosConcedidos.Impresion)
            ' The action controls are shown only when the actions combo has items.
            Me.ContenedorCL.beAcciones.IsVisible = Not (Me.ContenedorCL.cbAcciones.ItemsSource Is Nothing OrElse Me.ContenedorCL.cbAcciones.ItemsSource.Count = 0)
            Me.ContenedorCL.btAcciones.IsVisible = Not (Me.ContenedorCL.cbAcciones.ItemsSource Is Nothing OrElse Me.ContenedorCL.cbAcciones.ItemsSource.Count = 0)


        Catch ex As Exception

            Throw
        Finally

            Try
                If Me.AperturaAutomatica Then
                    Me.bdEntidad.Connection.Close()
                End If

            Catch exr As Exception

            End Try
        End Try


    End Sub
    ''' <summary>
    ''' When the context saves, other open applications are refreshed, passing this tab's Tag,
    ''' unless DeshabilitarRefrescarOtrasPestañas is set.
    ''' </summary>
    Private Sub Contexto_SavingChanges(sender As Object, e As EventArgs)
        If Not Me.DeshabilitarRefrescarOtrasPestañas Then
            Comun.RefrescaAplicaciones(Me.GrupoDocumentos.Parent, Nothing, Me.DocPanel.Tag)
        End If
    End Sub
    ''' <summary>
    ''' Instancia un tipo generic que se pasa como parámetro, devolviendo una instancia de ella.Solo funciona con clases que tengan Sub New sin parámetros pues llama a dicho contructor
    ''' </summary>
    Public Function f1(Of T)() As T


        ' GetConstructor returns Nothing when T has no parameterless public constructor, and the
        ' Invoke call then throws NullReferenceException.
        Return CType(GetType(T).GetConstructor(New Type() {}).Invoke(New Object() {}), T)
    End Function
    ''' <summary>
    ''' Instancia un tipo que se pasa como parámetro, devolviendo una instancia de ella.Solo funciona con clases que tengan Sub New sin parámetros pues llama a dicho contructor
    ''' </summary>
    Public Function f2(t As Type) As Object
        Return t.GetConstructor(New Type() {}).Invoke(New Object() {})
    End Function

    ''' <summary>
    ''' Locks every editor and grid and disables both the save and delete buttons.
    ''' </summary>
    Public Sub EstableceSoloLectura()
        Dim Item As tsLayoutItem
        Dim c As Object
        For Each Item In Me.ControlesTS
            Try
                c = Item.Content
                ' Errors on a single control go only to debug output, so the rest are still
                ' locked.
                EstableceSoloLectura(c, True)
            Catch exin As Exception
                Debug.Write(exin.Message)
            End Try

        Next
        For Each Rejilla In Me.Lineas
            Rejilla.View.AllowEditing = False
            If Rejilla.ContextMenu IsNot Nothing AndAlso Rejilla.ContextMenu.HasItems Then
                ' Only the first item of a grid's context menu is disabled.
                Dim p = DirectCast(Rejilla.ContextMenu.Items(0), MenuItem)
                p.IsEnabled = False
            End If
        Next


        Me.ContenedorCL.btGuardar.IsEnabled = False
        Me.ContenedorCL.btEliminar.IsEnabled = False

    End Sub
    ''' <summary>
    ''' isreadonly is set through late binding, so the object passed must expose that property.
    ''' </summary>
    Public Shared Sub EstableceSoloLectura(Control As Object, SoloLectura As Boolean)
        Control.isreadonly = SoloLectura
        ' The type checks compare exact types, so a subclass of ComboBoxEdit, ButtonEdit or
        ' DateEdit keeps its buttons as they were.
        If Control.GetType Is GetType(DevExpress.Xpf.Editors.ComboBoxEdit) Then

            Dim cb As ComboBoxEdit = DirectCast(Control, DevExpress.Xpf.Editors.ComboBoxEdit)
            For Each b As ButtonInfoBase In cb.Buttons
                b.IsEnabled = Not SoloLectura
            Next
        End If
        If Control.GetType() Is GetType(ButtonEdit) Then
            Dim Be As ButtonEdit = DirectCast(Control, ButtonEdit)
            For Each b As ButtonInfoBase In Be.Buttons

                b.IsEnabled = Not SoloLectura

            Next

        End If
        If Control.GetType Is GetType(DateEdit) Then
            Dim dt As DateEdit = DirectCast(Control, DateEdit)
            ' For DateEdit, the default button is hidden while read-only.
            dt.AllowDefaultButton = Not SoloLectura
        End If


    End Sub
    ''' <summary>
    ''' Pone a sólo lectura el formulario, excepto los controles que incluya la lista de excepciones
    ''' </summary>
    ''' <param name="Excepciones">Relación de nombres de controles que no se van a poner solo lectura</param>
    Public Sub EstableceSoloLectura(Excepciones As List(Of String), PuedeEliminar As Boolean)
        Dim c As Object
        ' Controls and grids whose Name exactly matches an entry in Excepciones stay editable;
        ' unlike the parameterless overload, the save button is left enabled.
        For Each Item In Me.ControlesTS.Where(Function(ctrl) Not Excepciones.Any(Function(excc) excc = ctrl.Name)).ToList
            Try
                c = Item.Content
                EstableceSoloLectura(c, True)
            Catch exin As Exception
                Debug.Write(exin.Message)
            End Try

        Next
        For Each Rejilla In Me.Lineas.Where(Function(lei) Not Excepciones.Any(Function(excc) excc = lei.Name))
            Rejilla.View.AllowEditing = False
            If Rejilla.ContextMenu IsNot Nothing AndAlso Rejilla.ContextMenu.HasItems Then
                Dim p = DirectCast(Rejilla.ContextMenu.Items(0), MenuItem)
                p.IsEnabled = False
            End If
        Next


        ' Delete is disabled only when PuedeEliminar is False; otherwise its state is left as it
        ' was.
        If PuedeEliminar = False Then
            Me.ContenedorCL.btEliminar.IsEnabled = False
        End If


    End Sub


#End Region


End Class
