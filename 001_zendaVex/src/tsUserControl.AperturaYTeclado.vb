' Sets up a screen and hosts it either as a tab in a docking DocumentGroup or as a standalone
' dxwGenerica window, and handles its keyboard shortcuts. AbreAplicacionEnPestaña and
' AbreVentanaGenerica both call ConfiguraAplicacion first, which builds the ContenedorAplicacion,
' loads the data context, permissions, controls and saved grid layouts, and attaches the Loaded
' and PreviewKeyDown handlers. Tabs share the docking manager kept in ApCabLin.dm, and the
' DockItemClosing handler is attached to it once so closing a tab can release the screen's record
' lock. uc_PreviewKeyDown maps function keys to the toolbar buttons, and uses Enter to walk focus
' through ObjetosSeleccionables in TabIndex order. Ctrl+Insert or Ctrl+A opens a grid's new-item
' row, and Ctrl+B focuses a search box.
Imports DevExpress.Xpf.Docking
Imports System.Data.Objects
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Bars
Imports System.Data.Objects.DataClasses
Imports System.Linq.Expressions
Imports System.IO
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports PKICOAS

Partial Public MustInherit Class tsUserControl

    Inherits UserControl

    ''' <summary>
    ''' Attached in ConfiguraAplicacion only when the screen was not cancelled, so it runs only for
    ''' fully configured screens; it previews keys before the focused control gets them.
    ''' </summary>
    Private Sub uc_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        ' F1 to F7 call the toolbar handlers directly, with Nothing arguments, and only when the
        ' main bar and that button are both visible and enabled; otherwise the case does nothing.
        ' e.Handled is not set here, so the key still travels on to the focused control.
        Select Case e.Key
            Case Key.F1
                If ContenedorAplicacion.BarraPrincipal.Visible And ContenedorAplicacion.btGuardarYBuscar.IsVisible And ContenedorAplicacion.btGuardarYBuscar.IsEnabled _
                   Then ContenedorAplicacion.btGuardarYBuscar_ItemClick(Nothing, Nothing) : Exit Select
            Case Key.F2
                If ContenedorAplicacion.BarraPrincipal.Visible And ContenedorAplicacion.btGuardar.IsVisible And ContenedorAplicacion.btGuardar.IsEnabled _
                    Then ContenedorAplicacion.btGuardar_ItemClick(Nothing, Nothing) : Exit Select
            Case Key.F3
                If ContenedorAplicacion.BarraPrincipal.Visible And ContenedorAplicacion.btBuscar.IsVisible And ContenedorAplicacion.btBuscar.IsEnabled _
                    Then ContenedorAplicacion.btBuscar_ItemClick(Nothing, Nothing) : Exit Select
            Case Key.F4
                ' F4 goes through Nuevo rather than a button ItemClick handler, but is gated on
                ' btNuevo's state in the same way.
                If ContenedorAplicacion.BarraPrincipal.Visible And ContenedorAplicacion.btNuevo.IsVisible And ContenedorAplicacion.btNuevo.IsEnabled _
                    Then ContenedorAplicacion.Nuevo(Nothing, Nothing) : Exit Select
            Case Key.F5
                If ContenedorAplicacion.BarraPrincipal.Visible And ContenedorAplicacion.btActualizar.IsVisible And ContenedorAplicacion.btActualizar.IsEnabled _
                 Then ContenedorAplicacion.btActualizar_ItemClick(Nothing, Nothing) : Exit Select
            Case Key.F7
                If ContenedorAplicacion.BarraPrincipal.Visible And ContenedorAplicacion.btImprimirPlantilla.IsVisible And ContenedorAplicacion.btImprimirPlantilla.IsEnabled _
                 Then ContenedorAplicacion.btImprimirPlantilla_ItemClick(Nothing, Nothing) : Exit Select
            Case Key.F8
                'NO LO PONGO COMO ATAJO A TECLADO, PORQUE SI NO NO FUNCIONABA 
                'en la Barra principal He puesto KeyGesture=F8 y dicho ItemClick me llamaba a LimpiaPestaña
                ' A screen opened as a window has no panel to remove.
                If docpanel IsNot Nothing AndAlso ApCabLin.dm IsNot Nothing Then ApCabLin.dm.DockController.RemovePanel(docpanel)
            Case Key.Pause
                ' Shift must be the only modifier held. The mode can be switched on once per
                ' screen and is never switched off here; the configured function decides, given
                ' this control, whether to grant it.
                If System.Windows.Input.Keyboard.Modifiers = ModifierKeys.Shift And Not ModoSuperUsuario Then
                    If Not Configuracion.FuncionModoSuperUsuario Is Nothing Then
                        ModoSuperUsuario = Configuracion.FuncionModoSuperUsuario.Invoke(Me)
                        If ModoSuperUsuario Then
                            ContenedorAplicacion.IniciaAnimacionBlink("Modo Super Usuario", Colors.Red)
                            ' After a grant the screen is refreshed so controls can reflect the
                            ' new mode.
                            RefrescaUC(True, False)
                        End If
                    End If
                End If
            Case Else
                ' Any error while inspecting the focused element is ignored, and handling carries
                ' on as if no rich editor had focus.
                Try
                    If Keyboard.FocusedElement IsNot Nothing Then
                        ' The check is by type name, so any focused element whose full type name
                        ' contains ".richedit." keeps every remaining key, Enter and Ctrl+B
                        ' included.
                        If System.Windows.Input.Keyboard.FocusedElement.GetType.ToString.ToLower.Contains(".richedit.") Then
                            'Si tiene el foco un richedit, no hacemos nada.
                            Exit Select
                        End If
                    End If
                Catch ex As Exception
                End Try
                ' With a default button on the screen, Enter is left alone so that button can act.
                ' Otherwise Enter moves to the next control, unless the current object is a grid
                ' and Ctrl is not held, in which case the grid itself handles it.
                If e.Key = Key.Enter And Not TieneBotonDefecto Then
                    'Gestión de la tecla enter.
                    'Si está sobre una rejilla o área de texto la gestionará esa rejilla o área ..
                    'A no ser que se active el ctrl. ENTONCES PASA AL SIGUNTE CONTROL.
                    If Not ObjetoActual Is Nothing AndAlso (ObjetoActual.GetType IsNot GetType(tsGridControl) OrElse Keyboard.Modifiers = ModifierKeys.Control) Then
                        ' gk is the NumeroObjeto of the current control, used to find its place in
                        ' ObjetosSeleccionables; psCapturarEnter stays True for grids.
                        Dim gk As Integer, psCapturarEnter As Boolean = True
                        'Capturar enter podría ser controlado por la rejilla de forma específica
                        If ObjetoActual.GetType Is GetType(tsGridControl) Then
                            gk = TryCast(ObjetoActual, tsGridControl).PropiedadesTS.NumeroObjeto
                        Else
                            ' Non-grid editors carry no settings of their own here, so
                            ' NumeroObjeto and CapturarEnter are read late-bound from the parent's
                            ' PropiedadesTs.
                            Dim psPropiedades As PropiedadesTS = CType(ObjetoActual.parent, Object).PropiedadesTs
                            gk = psPropiedades.NumeroObjeto
                            psCapturarEnter = psPropiedades.CapturarEnter
                        End If

                        Dim DesplegableCerrado As Boolean
                        Select Case ObjetoActual.GetType
                            Case GetType(ComboBoxEdit)
                                ' While a popup is open, Enter is left to the editor to pick an
                                ' item.
                                DesplegableCerrado = Not TryCast(ObjetoActual, ComboBoxEdit).IsPopupOpen
                            Case GetType(DevExpress.Xpf.Grid.LookUp.LookUpEdit)
                                DesplegableCerrado = Not TryCast(ObjetoActual, DevExpress.Xpf.Grid.LookUp.LookUpEdit).IsPopupOpen
                            Case Else
                                DesplegableCerrado = True
                        End Select
                        ' Focus moves only when no dropdown is open and the control's settings
                        ' allow Enter to be captured.
                        If DesplegableCerrado And psCapturarEnter Then
                            'Obtenemos el control seleccionable siguiente al control de nuestro objeto actual
                            Dim Obj As ObjetoSeleccionable, pObjetoActual As Object
                            ' ObjetosSeleccionables was sorted by TabIndex in ConfiguraAplicacion,
                            ' so its index order is the Enter navigation order.
                            Obj = ObjetosSeleccionables.Where(Function(os) os.PropiedadesTS.NumeroObjeto = gk).First
                            Dim I As Integer = ObjetosSeleccionables.IndexOf(Obj)

                            ' Steps forward and wraps from the last entry to index 0, skipping
                            ' entries whose UsualCorreccion is false. With 4 entries and the
                            ' current one at index 3, the next checked is index 0, then 1. If only
                            ' the current entry qualifies, the loop comes back to it.
                            Do
                                If I = ObjetosSeleccionables.Count - 1 Then
                                    I = 0
                                Else
                                    I += 1
                                End If
                            Loop Until ObjetosSeleccionables(I).PropiedadesTS.UsualCorreccion
                            pObjetoActual = ObjetosSeleccionables(I).Objeto

                            'Iniciamos una rutina para activar las pestañas adecuadas para que este
                            'control pueda activarse.
                            Dim IdObjActivo As Object = pObjetoActual.parent
                            ' Walks up the late-bound Parent chain to the root. Each DXTabItem on
                            ' the way that is visible but not selected gets selected, so the
                            ' target control is on a showing page even inside nested tabs.
                            While IdObjActivo IsNot Nothing

                                If IdObjActivo.GetType Is GetType(DevExpress.Xpf.Core.DXTabItem) Then
                                    With CType(IdObjActivo, DevExpress.Xpf.Core.DXTabItem)
                                        If Not .IsSelected And _
                                            .Visibility = Windows.Visibility.Visible Then
                                            .IsSelected = True
                                        End If
                                    End With
                                    IdObjActivo = IdObjActivo.Parent
                                Else
                                    IdObjActivo = IdObjActivo.PARENT
                                End If
                            End While
                            ' Marks the key handled so the current control does not also act on
                            ' this Enter.
                            e.Handled = psCapturarEnter
                            ' Focus is deferred to ContextIdle so the tab selections made above
                            ' have been processed before Focus is called on the target.
                            Me.Dispatcher.BeginInvoke(New Action(Sub()
                                                                     pObjetoActual.Focus()
                                                                 End Sub), Windows.Threading.DispatcherPriority.ContextIdle)
                        End If
                    Else
                        ' Grid path. If ObjetoActual is Nothing, the GetType call throws here and
                        ' is swallowed, so Enter goes on unhandled.
                        Try
                            If ObjetoActual.GetType Is GetType(tsGridControl) Then

                                Dim rejilla As tsGridControl = CType(ObjetoActual, tsGridControl)

                                Dim gg As tsGridColumn = TryCast(rejilla.CurrentColumn, tsGridColumn)
                                ' A tsGridColumn with its own CapturarEnter keeps Enter for
                                ' itself; otherwise the grid moves only if the grid-level
                                ' CapturarEnter is set.
                                If gg Is Nothing OrElse Not gg.CapturarEnter Then
                                    If rejilla.PropiedadesTS.CapturarEnter Then
                                        ' LanzaEnterPulsado is raised before the cell moves, so it
                                        ' sees the cell where Enter was pressed.
                                        rejilla.LanzaEnterPulsado()
                                        ' MoveNextCell leaves the column unchanged on the last
                                        ' cell of a row, which is detected by comparing field
                                        ' names. The grid then drops to the next row and first
                                        ' column. It repeats until a TabStop column is current:
                                        ' with columns A, B (no TabStop), C, Enter on A lands on
                                        ' C.
                                        Do
                                            Dim gh As String = rejilla.CurrentColumn.FieldName
                                            rejilla.View.MoveNextCell()
                                            Dim gi As String = rejilla.CurrentColumn.FieldName
                                            'Controlamos si está en la última celda de una Fila
                                            If gh = gi Then
                                                rejilla.View.MoveNextRow()
                                                rejilla.CurrentColumn = rejilla.Columns.First()
                                            End If

                                        Loop Until TryCast(ObjetoActual, tsGridControl).CurrentColumn.TabStop
                                        e.Handled = True
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                Else
                    'Capturar las teclas de inserción
                    If Not ObjetoActual Is Nothing AndAlso Keyboard.Modifiers = ModifierKeys.Control Then

                        ' Runs for any key other than Enter, or for Enter when a default button
                        ' exists, but only acts on Ctrl+Insert or Ctrl+A with exactly Ctrl held
                        ' over a tsGridControl. Pending edits are committed first so they are not
                        ' lost when focus moves to the new-item row's first column.
                        If (e.Key = Key.Insert Or e.Key = Key.A) And ObjetoActual.GetType Is GetType(tsGridControl) Then
                            With TryCast(ObjetoActual, tsGridControl)
                                .View.CommitEditing()
                                .View.FocusedRowHandle = GridControl.NewItemRowHandle
                                .CurrentColumn = .Columns(0)
                            End With
                        End If
                    End If

                End If
                'COntrolamos si se pulsa la tecla B
                If (System.Windows.Input.Keyboard.Modifiers And System.Windows.Input.ModifierKeys.Control) <> 0 AndAlso e.Key = Key.B Then

                    ' Ctrl is tested as a flag here, so Ctrl+Shift+B also works. When both grids
                    ' exist, GridBusqueda's search box wins over GridSeleccion's; either grid
                    ' needs a TableView whose SearchControl exists.
                    If Not GridSeleccion Is Nothing OrElse GridBusqueda IsNot Nothing Then
                        'Devemos hacer focus sobre el control de búsqueda o su cuadro de texto interno
                        If GridBusqueda IsNot Nothing Then
                            Dim tvWhereClause As TableView = TryCast(GridBusqueda.View, TableView)
                            If tvWhereClause IsNot Nothing Then
                                If tvWhereClause.SearchControl IsNot Nothing Then
                                    tvWhereClause.SearchControl.Focus()
                                End If
                            End If
                        Else

                            Dim tv As TableView = TryCast(GridSeleccion.View, TableView)
                            If tv IsNot Nothing Then
                                If tv.SearchControl IsNot Nothing Then
                                    tv.SearchControl.Focus()
                                End If
                            End If
                        End If
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Wraps the existing container in a new window without configuring anything, so it needs
    ''' ConfiguraAplicacion to have already set _ContenedorAplicacion.
    ''' </summary>
    Public Function ObtieneVentana() As dxwGenerica
        Dim ventana As New dxwGenerica
        ventana.Content = _ContenedorAplicacion
        Return ventana
    End Function

    ''' <summary>
    ''' Shared lookup for an already open tab. It fills ApCabLin.dm from the group if it is still
    ''' empty and attaches the closing handler, then activates the first item whose Tag equals
    ''' idPestaña. It returns True when such a tab exists, so callers can skip building a new
    ''' screen.
    ''' </summary>
    Public Shared Function ActivaPestaña(ByVal Dg As DocumentGroup, ByVal idPestaña As String) As Boolean

        ' The closing handler is attached once to the shared manager, whichever screen set it.
        If ApCabLin.dm Is Nothing Then
            ApCabLin.dm = LayoutItemsHelper.GetDockLayoutManager(Dg)
        End If
        EnlazaCerrandoDocitem()

        'Establecemos si la aplicación ya está ejecutándose y lo mostramos
        'en caso de que el panel esté desactivado.
        Dim dpcontenedores As IEnumerable(Of BaseLayoutItem)
        dpcontenedores = Dg.Items.Where(Function(p) p.Tag = idPestaña)
        If dpcontenedores.Count > 0 Then
            ApCabLin.dm.Activate(dpcontenedores(0))
        End If
        Return dpcontenedores.Count > 0
    End Function

    ''' <summary>
    ''' Configures the screen first; a cancelled configuration adds no tab. Any exception, including
    ''' a missing DocumentGroup or a denied permission from ConfiguraAplicacion, is passed to the
    ''' error delegate if one was given and then shown in a message box rather than rethrown.
    ''' </summary>
    Public Sub AbreAplicacionEnPestaña(ByVal DocumentGroup As DocumentGroup,
                                       Optional ByVal FuncionAyuda As Ayuda = Nothing,
                                       Optional ByVal FuncionDiseño As Diseño = Nothing,
                                       Optional ByVal FuncionErrorNoControlado As ErrorNoControlado = Nothing,
                                       Optional ByVal OtrosParametros As String = "",
                                       Optional ByVal FuncionBloqueo As DelegadoBloqueo = Nothing)
        Try
            ConfiguraAplicacion(FuncionAyuda, FuncionDiseño,
                               FuncionErrorNoControlado, OtrosParametros, FuncionBloqueo)

            If Estado <> EstadosAplicacion.Cancelado Then
                'Grabamos una referencia al grupo de documentos y el manejador.
                If DocumentGroup Is Nothing Then
                    Throw New Exception("DocumentGroup es nothing. Pila de llamadas: " & Environment.StackTrace)
                End If
                GrupoDocumentos = DocumentGroup
                If ApCabLin.dm Is Nothing Then
                    ApCabLin.dm = LayoutItemsHelper.GetDockLayoutManager(DocumentGroup)
                End If
                EnlazaCerrandoDocitem()


                Dim dpcontenedores As IEnumerable(Of BaseLayoutItem)
                ' Allows one tab per idRegistroAplicacionActual: when a tab with that Tag already
                ' exists, it is activated and no new panel is created for the configured
                ' container.
                dpcontenedores = GrupoDocumentos.Items.Where(Function(p) p.Tag IsNot Nothing AndAlso p.Tag = idRegistroAplicacionActual)

                If dpcontenedores.Count = 0 Then

                    docpanel = New DevExpress.Xpf.Docking.DocumentPanel
                    docpanel.Content = _ContenedorAplicacion
                    ' ImmediatelyRemove takes the panel out of the group on close instead of
                    ' hiding it, so a closed screen's Tag no longer matches and the next open
                    ' builds a fresh tab.
                    docpanel.ClosingBehavior = ClosingBehavior.ImmediatelyRemove
                    If Configuracion.MostrarBotonCerrarEnPestaña Then GrupoDocumentos.ClosePageButtonShowMode = ClosePageButtonShowMode.InAllTabPageHeaders
                    GrupoDocumentos.Items.Add(docpanel)

                    ApCabLin.dm.Activate(docpanel)
                    EstableceTitulo()
                    ' The Tag is the key used by this method and ActivaPestaña to find the tab
                    ' again.
                    docpanel.Tag = idRegistroAplicacionActual

                    ' ValidarControles is turned on at Background priority, after the dispatcher
                    ' has handled the higher-priority work queued while the tab was added and
                    ' loaded.
                    Me.Dispatcher.BeginInvoke(New Action(Sub()
                                                             ValidarControles = True
                                                         End Sub), Windows.Threading.DispatcherPriority.Background)

                Else
                    ApCabLin.dm.Activate(dpcontenedores(0))
                End If
            End If
        Catch ex As Exception
            If DelegadoErrorNoControlado IsNot Nothing Then DelegadoErrorNoControlado.Invoke(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
    ''' <summary>
    ''' Remembers the manager that already has Cerrando_Docitem attached, so repeated calls do not
    ''' attach it twice.
    ''' </summary>
    Private Shared dmConCerrandoDocitem As DockLayoutManager

    ''' <summary>
    ''' Attaches Cerrando_Docitem to ApCabLin.dm once, whether a tsUserControl, ApCabLin or
    ''' ApLineas screen set the shared manager.
    ''' </summary>
    Private Shared Sub EnlazaCerrandoDocitem()
        ' Compared by reference: if ApCabLin.dm is later set to a different manager, that one gets
        ' its own handler too, and the earlier one keeps the handler it had.
        If ApCabLin.dm IsNot Nothing AndAlso ApCabLin.dm IsNot dmConCerrandoDocitem Then
            AddHandler ApCabLin.dm.DockItemClosing, AddressOf Cerrando_Docitem
            dmConCerrandoDocitem = ApCabLin.dm
        End If
    End Sub

    ''' <summary>
    ''' Releases the record lock when a tab holding a ContenedorAplicacion closes. Exceptions are swallowed,
    ''' so a failure here never stops the tab from closing.
    ''' </summary>
    Private Shared Sub Cerrando_Docitem(sender As Object, e As DevExpress.Xpf.Docking.Base.ItemCancelEventArgs)

        Try
            ' Exact type checks, so subclasses of DocumentPanel or ContenedorAplicacion are not
            ' handled.
            If e.Item.GetType Is GetType(DevExpress.Xpf.Docking.DocumentPanel) Then
                Dim docitem As DocumentPanel = CType(e.Item, DocumentPanel)

                If docitem.Content.GetType Is GetType(zendaVex.ContenedorAplicacion) Then

                    Dim at As ContenedorAplicacion = CType(docitem.Content, zendaVex.ContenedorAplicacion)
                    Dim uc As tsUserControl = at._Aplicacion
                    If uc.BloqueoActivo IsNot Nothing Then
                        ' The lock delegate is called with False only when a lock is active and
                        ' reports HaBloqueado.
                        If uc.BloqueoActivo.HaBloqueado Then uc._DelegadoBloqueo.Invoke(uc, False)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Steps run in dependency order: container, delegates, data context, permissions, controls,
    ''' main data (DCPrincipal), then grid layouts and button visibility. The splash screen is
    ''' closed on both success and failure, and any error is rethrown wrapped with the same message.
    ''' </summary>
    Private Sub ConfiguraAplicacion(Optional ByVal FuncionAyuda As Ayuda = Nothing,
                                    Optional ByVal FuncionDiseño As Diseño = Nothing,
                                    Optional ByVal FuncionErrorNoControlado As ErrorNoControlado = Nothing,
                                    Optional ByVal OtrosParametros As String = "",
                                    Optional ByVal FuncionBloqueo As DelegadoBloqueo = Nothing,
                                    Optional ByVal ModoVentana As Boolean = False)
        Try
            If Not (DevExpress.Xpf.Core.DXSplashScreen.IsActive) Then DevExpress.Xpf.Core.DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
            DevExpress.Xpf.Core.DXSplashScreen.SetState("Cargando ...")
            _DelegadoBloqueo = FuncionBloqueo
            Me.OtrosParametros = OtrosParametros
            ' Raised right after the value is stored, so handlers can read OtrosParametros;
            ' ContenedorAplicacionEstablecido follows the same rule for the new container.
            RaiseEvent OtrosParametrosEstablecido()
            _ContenedorAplicacion = New ContenedorAplicacion(Me)
            RaiseEvent ContenedorAplicacionEstablecido()
            DelegadoAyuda = FuncionAyuda
            ' With no help function, the help button is hidden.
            If DelegadoAyuda Is Nothing Then _ContenedorAplicacion.btAyuda.IsVisible = False
            DelegadoDiseño = FuncionDiseño
            DelegadoErrorNoControlado = FuncionErrorNoControlado
            Contexto = ObtieneBD()

            ' A context whose direct base type is ObjectContext is used as ContextoOc as is; any
            ' other context goes through RellenaContextoOCDesdeDBcontext.
            If Contexto.GetType.BaseType Is GetType(ObjectContext) Then
                ContextoOc = Contexto
            Else
                RellenaContextoOCDesdeDBcontext()
            End If
            ' SavingChanges is hooked only in EventoSavingChanges mode and only for an ObjectContext.
            If Configuracion.ModoEventosContextoSavingChanges = ModoContextoSavingChangesEnum.EventoSavingChanges AndAlso Contexto.GetType.BaseType Is GetType(ObjectContext) Then AddHandler CType(Contexto, ObjectContext).SavingChanges, AddressOf Contexto_SavingChanges
            PermisosConcedidos = ObtienePermisos()
            ' Without Consultar permission, the screen stops here with a tsException before any
            ' control is collected or shown.
            If Not PermisosConcedidos.Consultar Then
                Throw New tsException("Permiso de acceso a " & DescripcionRegistro & " Denegado", "PERMISO_DENEGADO", Nothing)
            End If
            ObtieneControlesTS(Content, ControlesTS, ObjetosContenedores, Lineas, 0, True)
            _ContenedorAplicacion.contenido.Children.Add(Me)
            Me.ErroresValidacion = New ErroresValidacion(_ContenedorAplicacion.lpMensajes)
            ' DCPrincipal sets Estado. A Cancelado result skips everything below, including the
            ' key and Loaded handlers.
            Estado = DCPrincipal(False, False, False)
            If Estado <> EstadosAplicacion.Cancelado Then
                EstableceDCSecundarios(False)
                For Each rejilla In Lineas
                    tsGridControl.EstableceFilterPopupModePredeterminados(rejilla)
                Next
                ' Fixes the Enter navigation order used by uc_PreviewKeyDown.
                ObjetosSeleccionables = ObjetosSeleccionables.OrderBy(Function(os) os.TabIndex).ToList

                AddHandler Me.Loaded, AddressOf uc_Loaded

                AddHandler Me.PreviewKeyDown, AddressOf uc_PreviewKeyDown

                '***************************************************************************************************
                'Diseño de grids
                '***************************************************************************************************
                If Not DelegadoDiseño Is Nothing AndAlso Lineas.Count > 0 Then 'Estamos en disposición de establecer el diseño
                    Try

                        Dim bDiseño() As Byte = Nothing
                        ' The current layout is stored before any saved layout is applied, so
                        ' DiseñoOriginal is the state before any saved design is restored.
                        DiseñoOriginal = _ContenedorAplicacion.ObtieneDiseñoActual


                        ''********************************************************************
                        'Nos traemos el diseño
                        '********************************************************************
                        bDiseño = DelegadoDiseño.Invoke(Contexto, OperacionDiseñoEnum.ABRIR, Me.GetType.ToString, "", True, Nothing)
                        'carga del layout
                        If Not bDiseño Is Nothing Then
                            ' The stored bytes are read as UTF-16 text (Encoding.Unicode) and
                            ' deserialized into a DiseñoRejillas holding one entry per grid name.
                            Dim oDiseño As New DiseñoRejillas
                            oDiseño = norbeno.Utilidades.deserializar(System.Text.Encoding.Unicode.GetString(bDiseño), oDiseño.GetType)
                            'Establecemos el estado original
                            For Each g In Lineas
                                ' A VB local declared without an initializer inside a loop keeps
                                ' its value between iterations, so idGrid counts every grid. An
                                ' unnamed third grid becomes tsRejilla-3 even if the first two had
                                ' names, matching the names layouts were saved under.
                                Dim idGrid As Integer
                                '****************************************************************
                                'EStabecemos el nombre de la rejilla en caso de no tenerlo
                                '*****************************************************************
                                idGrid += 1
                                If g.Name = "" Then g.Name = "tsRejilla-" & idGrid.ToString
                                '*************************************************************
                                Try
                                    ' Only the first saved entry with this grid's name is
                                    ' restored. A failure on one grid is reported and the loop
                                    ' goes on to the next.
                                    If oDiseño.Rejillas.Any(Function(Rejilla) Rejilla.Nombre = g.Name) Then
                                        Dim dsRejilla As DiseñoRejilla
                                        dsRejilla = oDiseño.Rejillas.Where(Function(Rejilla) Rejilla.Nombre = g.Name).First

                                        g.RestoreLayoutFromStream(New IO.MemoryStream(dsRejilla.Diseño))
                                    End If
                                Catch ex As Exception
                                    If DelegadoErrorNoControlado IsNot Nothing Then DelegadoErrorNoControlado.Invoke(Me, ex)
                                    'Una excepción dentro del diseño de Grids no debería invalidar la aplicación ...
                                End Try
                            Next




                        End If
                        '***************************************************************************************************
                        'fin del layout
                        '***************************************************************************************************

                    Catch ex As Exception
                        ' A failure anywhere in layout loading is reported but does not stop
                        ' configuration.
                        If DelegadoErrorNoControlado IsNot Nothing Then DelegadoErrorNoControlado.Invoke(Me, ex)
                    End Try
                Else
                    ' Without a design function or without grids, the design menu is hidden.
                    ContenedorAplicacion.MenuDiseño.IsVisible = False
                End If
                ' In these two states, saving is not offered. Delete stays only when a selection
                ' grid exists, and refresh is switched off.
                If Estado = EstadosAplicacion.AplicacionSinIndice Or Estado = EstadosAplicacion.SinDatos Then

                    ContenedorAplicacion.btGuardar.IsVisible = False
                    ContenedorAplicacion.btGuardarYBuscar.IsVisible = False
                    If GridSeleccion Is Nothing Then _ContenedorAplicacion.btEliminar.IsVisible = False
                    HabilitarRefresco = False
                Else
                    HabilitarRefresco = True
                End If
                ' Cargado runs after the main button states are set; the selection, search and
                ' export buttons are adjusted after it.
                Cargado()

                If GridSeleccion Is Nothing Then ContenedorAplicacion.btSeleccionar.IsVisible = False

                ' A window has no search flow, so both search buttons are hidden in window mode as
                ' well as when no search control type is set.
                If Tipo_ucControlBusqueda Is Nothing Or ModoVentana Then
                    ContenedorAplicacion.btGuardarYBuscar.IsVisible = False
                    ContenedorAplicacion.btBuscar.IsVisible = False
                End If
                ' Export stays visible but disabled without the Exportar permission.
                If Not PermisosConcedidos.Exportar Then ContenedorAplicacion.btExportar.IsEnabled = False
            End If
            '***************************************************************************************************
            'fin de configuración
            '***************************************************************************************************
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
        Catch ex As Exception
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            ' The original exception is kept as InnerException.
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Same configuration as the tab path, but with ModoVentana True. There is no Catch here, so
    ''' configuration errors reach the caller. The window is returned in Normal state without being
    ''' shown.
    ''' </summary>
    Public Function AbreVentanaGenerica(Optional ByVal FuncionAyuda As Ayuda = Nothing,
                                        Optional ByVal FuncionDiseño As Diseño = Nothing,
                                        Optional ByVal FuncionErrorNoControlado As ErrorNoControlado = Nothing,
                                        Optional ByVal OtrosParametros As String = "",
                                        Optional ByVal FuncionBloqueo As DelegadoBloqueo = Nothing) As dxwGenerica


        ConfiguraAplicacion(FuncionAyuda, FuncionDiseño,
                            FuncionErrorNoControlado, OtrosParametros, FuncionBloqueo, True)

        Dim ventana As New dxwGenerica
        ventana.WindowState = WindowState.Normal
        ventana.Content = _ContenedorAplicacion
        EstableceTitulo()

        ' Same deferral as the tab path, letting queued higher-priority work run before
        ' ValidarControles is set.
        Me.Dispatcher.BeginInvoke(New Action(Sub()
                                                 ValidarControles = True
                                             End Sub), Windows.Threading.DispatcherPriority.Background)


        Return ventana

    End Function

    ''' <summary>
    ''' Once the control is loaded, focus goes to the first control.
    ''' </summary>
    Private Sub uc_Loaded(sender As Object, e As RoutedEventArgs)

        EstableceFocoPrimerControl()
    End Sub


End Class
