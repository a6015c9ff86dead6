' Opens a grid-based list screen (a user control that implements IApLineas) as a tab in a
' DevExpress docking document group, and then handles that tab's grid, selection, deletion, saving
' and refresh. The shared AbrirUcL builds an ApLineas and finds or creates a DocumentPanel keyed
' by OtrosParametros. It pulls the context, index field, permissions and grid from the control,
' then adds a hidden unbound checkbox column, "zendavex_seleccionar", and wraps everything in a
' ContenedorLineas. Checkbox state lives in ElementosSeleccionados and passes through
' CustomUnboudColumnData; Eliminar and RefrescaUC replace it with an empty set. When the control
' loads, saved grid layouts are restored through the design delegate, and each save of the context
' asks the other tabs to refresh unless DeshabilitarRefrescarOtrasPestañas is set.
Imports DevExpress.Xpf.Grid
Imports DevExpress.Mvvm
Imports DevExpress.Xpf.Editors
Imports System.IO
Imports norbeno
Imports System.Text
Imports System.Data.Objects
Imports System.Windows
Imports System.Windows.Input
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors.Settings

''' <summary>
''' ExpandableObjectConverter lets property grids and designers show this object's members as an
''' expandable node instead of a single text value.
''' </summary>
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
Public Class ApLineas
    Public dcfg As norbeno.Datos.DatosConfiguracionCliente
    Public dcn As norbeno.Datos.DatosConexionCliente
    Public dsc As norbeno.Datos.DatosSesionCliente
    Public OtrosParametros As String
    Public Titulo As String
    Public CampoIndice As String
    Friend DatosCambiados As Boolean
    Public uc As Controls.UserControl
    Public Rejilla As tsGridControl
    Public IApLin As IApLineas
    ''' <summary>
    ''' Declared WithEvents so that the SavingChanges handler below follows whatever context is
    ''' assigned here, including the new one RefrescaUC obtains.
    ''' </summary>
    Public WithEvents Contexto As ObjectContext
    Public Property Refrescar As Boolean = True
    Public PermisosConcedidos As Permisos

    Public Event Cargado()
    Public Event Enlazar(Celda As EditGridCellData, Defecto As Boolean)
    Public Event ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer)
    Public Event EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer)
    Public Event SeleccionMultipleHabilitadoCambiado(Habilitar As Boolean)
    Public Event InvertirSeleccion()
    Public Event ValidarSeleccionar()
    Public Event AntesEliminar(Fila As Object, ByRef Cancelar As Boolean)

    Public Delegate Sub Ayuda(Codigo As String)
    Public Delegate Sub DelegadoCargado(Aplicacion As ApLineas)
    Public Delegate Sub ErrorNoControlado(Aplicacion As ApLineas, ex As Exception)

    Public Property ContenedorL As ContenedorLineas

    ''' <summary>
    ''' Filled by CustomUnboudColumnData as checkboxes change. Eliminar and RefrescaUC replace it
    ''' with a new empty instance rather than clearing it.
    ''' </summary>
    Public ElementosSeleccionados As New SelectionHelper(Of Integer)
    Public GrupoDocumentos As DevExpress.Xpf.Docking.DocumentGroup
    Public DocPanel As DevExpress.Xpf.Docking.DocumentPanel
    Public Property RefrescoSolicitado As Boolean = False
    Public Property DeshabilitarRefresco As Boolean = False
    ''' <summary>
    ''' Read by Contexto_SavingChanges; while it is False, every save of this context refreshes the
    ''' other tabs.
    ''' </summary>
    Public Property DeshabilitarRefrescarOtrasPestañas = False

    Friend Property DelegadoAyuda As Ayuda
    Friend Property DelegadoDiseño As ApCabLin.Diseño
    Friend Property DelegadoErrorNoControlado As ErrorNoControlado
    Friend Property dlgCargado As DelegadoCargado
    ''' <summary>
    ''' Grid layout captured on load before any stored layout is applied over it.
    ''' </summary>
    Friend DiseñoOriginal As Byte()
    ''' <summary>
    ''' True when the context's connection was closed at open time. Eliminar then opens the
    ''' connection itself before rebinding, and RefrescaUC closes it after fetching a new context.
    ''' </summary>
    Friend Property AperturaAutomatica As Boolean
    ''' <summary>
    ''' Set before the stored layout is applied, so later Loaded events (a WPF control can load more
    ''' than once) do not reapply it.
    ''' </summary>
    Private DiseñoCargado As Boolean

    Public ApCargado As Boolean

    ''' <summary>
    ''' Delegates to the full overload with database number 0.
    ''' </summary>
    Public Shared Sub AbrirUcL(uc As IApLineas, DocumentGroup As DevExpress.Xpf.Docking.DocumentGroup, dcfg As Datos.DatosConfiguracionCliente, dcn As Datos.DatosConexionCliente, dsc As norbeno.Datos.DatosSesionCliente, OtrosParametros As String, Optional EditarEnDobleClick As Boolean = True, Optional FuncionAyuda As Ayuda = Nothing, Optional FuncionDiseño As ApCabLin.Diseño = Nothing, Optional FuncionErrorNoControlado As ErrorNoControlado = Nothing, Optional FuncionCargado As DelegadoCargado = Nothing)
        AbrirUcL(uc, DocumentGroup, dcfg, dcn, 0, dsc, OtrosParametros, EditarEnDobleClick, FuncionAyuda, FuncionDiseño, FuncionErrorNoControlado, FuncionCargado)
    End Sub

    ''' <summary>
    ''' Builds and docks the screen. The panel is looked up first, and only a newly created panel
    ''' receives the delegates, caption, content and a place in the group. Both paths end by
    ''' activating the panel. Any failure closes the splash, shows the message and calls
    ''' FuncionErrorNoControlado.
    ''' </summary>
    Public Shared Sub AbrirUcL(uc As IApLineas, DocumentGroup As DevExpress.Xpf.Docking.DocumentGroup, dcfg As Datos.DatosConfiguracionCliente, dcn As Datos.DatosConexionCliente, NumeroBD As Integer, dsc As norbeno.Datos.DatosSesionCliente, OtrosParametros As String, Optional EditarEnDobleClick As Boolean = True, Optional FuncionAyuda As Ayuda = Nothing, Optional FuncionDiseño As ApCabLin.Diseño = Nothing, Optional FuncionErrorNoControlado As ErrorNoControlado = Nothing, Optional FuncionCargado As DelegadoCargado = Nothing)
        Dim Crear = True
        Dim Apl As ApLineas
        Try
            ' A new ApLineas is built even when a tab for these parameters already exists, and the
            ' control is rebound to it below.
            Apl = New ApLineas(uc, uc, dcfg, dcn, dsc, OtrosParametros)
            Dim ucd As Controls.UserControl = uc
            Dim DocPanel As DevExpress.Xpf.Docking.DocumentPanel
            ' Tabs are matched by Tag equal to OtrosParametros, so opening the same parameters
            ' again reuses the existing panel and clears Crear.
            Dim Cj = (From Dp As DevExpress.Xpf.Docking.BaseLayoutItem In DocumentGroup.Items Where Dp.Tag = OtrosParametros)
            If Cj.Count > 0 Then
                DocPanel = Cj.First
                Crear = False
            Else
                If Configuracion.MostrarBotonCerrarEnPestaña Then
                    DocumentGroup.ClosePageButtonShowMode = DevExpress.Xpf.Docking.ClosePageButtonShowMode.InActiveTabPageHeader
                End If
                ' The splash is shown only on the path that creates a new panel.
                If Not DXSplashScreen.IsActive Then
                    DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
                    DXSplashScreen.SetState("Cargando ...")
                End If
                DocPanel = New DevExpress.Xpf.Docking.DocumentPanel
                DocPanel.Tag = OtrosParametros
            End If
            uc.EstableceApLin(Apl)
            Apl.Titulo = Apl.IApLin.Titulo
            Apl.GrupoDocumentos = DocumentGroup
            Apl.Contexto = uc.ObtieneContexto(dcn)
            ' A context whose connection is still closed here marks the screen for automatic
            ' opening and closing by Eliminar and RefrescaUC.
            If Apl.Contexto IsNot Nothing AndAlso Apl.Contexto.Connection.State = System.Data.ConnectionState.Closed Then
                Apl.AperturaAutomatica = True
            End If
            Apl.CampoIndice = uc.ObtieneCampoIndice()
            Apl.DocPanel = DocPanel
            Apl.PermisosConcedidos = uc.ObtienePermisos()
            ' Without the Consultar permission, the thrown exception reaches the catch block
            ' before anything is added to the document group.
            If Not Apl.PermisosConcedidos.Consultar Then
                Throw New Exception("No tiene permiso para abrir esta aplicación (" & uc.Titulo & ")")
            End If
            Apl.Rejilla = uc.ObtieneRejilla()
            Apl.Rejilla.PropiedadesTSGC.PermisosDefecto = Apl.PermisosConcedidos
            Dim TbV = CType(Apl.Rejilla.View, TableView)
            Apl.Rejilla.View.ShowSearchPanelCloseButton = False

            Apl.Rejilla = uc.ObtieneRejilla()
            ' Editing is turned on at view level so the checkbox column can be toggled, while the
            ' loop below locks the columns already present.
            Apl.Rejilla.View.AllowEditing = True
            Apl.Rejilla.View.SearchPanelFindMode = FindMode.Default
            Apl.Rejilla.View.ShowSearchPanel(True)
            ' Columns without a cell template become read-only; templated columns keep their
            ' template but may not be edited.
            For Each Col As DevExpress.Xpf.Grid.GridColumn In Apl.Rejilla.Columns
                If Col.CellTemplate Is Nothing Then
                    Col.ReadOnly = True
                Else
                    Col.AllowEditing = DevExpress.Utils.DefaultBoolean.False
                End If
            Next
            ' Three-state is off, so the checkbox only yields True or False to the unbound column.
            Dim CheckEditSettings As New CheckEditSettings
            CheckEditSettings.IsThreeState = False
            Dim CheckedBoxTemplate As New DataTemplate
            CheckedBoxTemplate.VisualTree = New FrameworkElementFactory(GetType(DevExpress.Xpf.Editors.CheckEdit))
            ' The template's CheckEdit binds to Data.zendavex_seleccionar, the unbound value on
            ' the row's data, and not to the cell's own value.
            CheckedBoxTemplate.VisualTree.SetBinding(DevExpress.Xpf.Editors.CheckEdit.IsCheckedProperty, New System.Windows.Data.Binding("Data.zendavex_seleccionar"))
            CheckedBoxTemplate.VisualTree.SetValue(CheckEdit.HorizontalAlignmentProperty, HorizontalAlignment.Center)
            ' Added only if absent. It stays hidden at index 0 until SeleccionarHabilitadoCambiado
            ' shows it, and its values come from CustomUnboudColumnData.
            If Apl.Rejilla.Columns.Any(Function(x) x.FieldName = "zendavex_seleccionar") = False Then
                Dim Ncx = New GridColumn With {.FieldName = "zendavex_seleccionar", .UnboundType = DevExpress.Data.UnboundColumnType.Boolean, .Width = 80, .IsSmart = True, .Visible = False, .VisibleIndex = 0, .EditSettings = CheckEditSettings, .AllowEditing = DevExpress.Utils.DefaultBoolean.True, .Header = "Seleccionar", .HorizontalHeaderContentAlignment = HorizontalAlignment.Center, .CellTemplate = CheckedBoxTemplate}
                Apl.Rejilla.Columns.Insert(0, Ncx)
            End If
            AddHandler Apl.Rejilla.CustomUnboundColumnData, AddressOf Apl.CustomUnboudColumnData
            If EditarEnDobleClick Then
                AddHandler CType(Apl.Rejilla, Controls.Control).MouseDoubleClick, AddressOf Apl.RejillaDobleClick
            End If
            ' Delete starts disabled; it is enabled only when selection mode is on, at least one
            ' row is checked and Eliminar is granted.
            Dim ContL As New ContenedorLineas(Apl, uc)
            ContL.btNuevo.IsEnabled = Apl.PermisosConcedidos.Nuevos
            ContL.btEliminar.IsEnabled = False
            If Crear Then
                Apl.DelegadoAyuda = FuncionAyuda
                Apl.DelegadoDiseño = FuncionDiseño
                Apl.DelegadoErrorNoControlado = FuncionErrorNoControlado
                Apl.dlgCargado = FuncionCargado
                DocPanel.Caption = uc.Titulo
                DocPanel.Content = ContL
                DocPanel.ClosingBehavior = DevExpress.Xpf.Docking.ClosingBehavior.ImmediatelyRemove
                DocumentGroup.Items.Add(DocPanel)
                ' The shared dock manager is taken from the first document group opened and reused
                ' for activation afterwards.
                If ApCabLin.dm Is Nothing Then
                    ApCabLin.dm = DevExpress.Xpf.Docking.LayoutItemsHelper.GetDockLayoutManager(DocumentGroup)
                End If
                Apl.ContenedorL.btAyuda.IsVisible = FuncionAyuda IsNot Nothing
                Apl.ContenedorL.MenuDiseño.IsVisible = FuncionDiseño IsNot Nothing
                Apl.ContenedorL.MenuExportar.IsEnabled = Apl.PermisosConcedidos.Exportar
            End If
            ApCabLin.dm.DockController.Activate(DocPanel)
        Catch ex As Exception
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            If FuncionErrorNoControlado IsNot Nothing Then
                FuncionErrorNoControlado(Apl, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Double-click raises Enlazar with no cell and Defecto True, leaving it to the handler to work
    ''' out the target row.
    ''' </summary>
    Private Sub RejillaDobleClick(sender As Object, e As MouseButtonEventArgs)
        Try
            RaiseEvent Enlazar(Nothing, True)
        Catch ex As Exception
            If DelegadoErrorNoControlado IsNot Nothing Then
                DelegadoErrorNoControlado.Invoke(Me, ex)
            End If
            DXMessageBox.Show(ex.Message, "Error Enlazando")
        End Try
    End Sub


#Region "Inicialización"
    ''' <summary>
    ''' Stores the arguments and hooks keyboard and Loaded handling; everything else is set up by
    ''' AbrirUcL after construction.
    ''' </summary>
    Public Sub New(IApLIN As IApLineas, UC As Controls.UserControl, dcfg As norbeno.Datos.DatosConfiguracionCliente, dcn As norbeno.Datos.DatosConexionCliente, dsc As norbeno.Datos.DatosSesionCliente, OtrosParametros As String)
        Me.uc = UC
        Me.IApLin = IApLIN
        Me.dcfg = dcfg
        Me.dcn = dcn
        Me.dsc = dsc
        Me.OtrosParametros = OtrosParametros
        AddHandler UC.PreviewKeyDown, AddressOf ApLin_PreviewKeyDown
        AddHandler UC.Loaded, AddressOf usctrl_Cargado
    End Sub

    ''' <summary>
    ''' Restores saved layouts once, and only when a design delegate was given. Errors are reported
    ''' through the error delegate and a message box instead of propagating.
    ''' </summary>
    Private Sub usctrl_Cargado(sender As Object, e As RoutedEventArgs)
        Try
            If DelegadoDiseño IsNot Nothing And Not DiseñoCargado Then
                Try
                    DiseñoCargado = True
                    Dim Ds As Byte()
                    Ds = Nothing
                    DiseñoOriginal = ContenedorL.ObtieneDiseñoActual()
                    ' Asks for the stored design of this control type, passing the context, 0, the
                    ' full type name, an empty string, True and Nothing. The delegate returns
                    ' Unicode text of a serialized DiseñoRejillas, or Nothing when there is none.
                    Ds = DelegadoDiseño.Invoke(Contexto, 0, uc.GetType().ToString, "", True, Nothing)
                    If Ds IsNot Nothing Then
                        Dim TpDise As New DiseñoRejillas
                        TpDise = norbeno.Utilidades.deserializar(Encoding.Unicode.GetString(Ds), TpDise.GetType)
                        Dim Rj As List(Of tsGridControl) = Nothing
                        ' Collects the tsGridControl descendants of the loaded control. Unnamed
                        ' grids are named by their position in that list, so a third unnamed grid
                        ' becomes "tsRejilla-3" and can match a stored entry of that name.
                        CType(sender, DependencyObject).ObtieneHijosDeTipo(Of tsGridControl)(Rj)
                        Dim Ind As Integer
                        For Each Rjilla In Rj
                            Ind += 1
                            If Rjilla.Name = "" Then
                                Rjilla.Name = "tsRejilla-" & Ind.ToString
                            End If
                            ' Each grid has its own try, so one unreadable layout does not stop
                            ' the remaining grids from being restored.
                            Try
                                If TpDise.Rejillas.Any(Function(x) x.Nombre = Rjilla.Name) Then
                                    Dim dr As DiseñoRejilla = (From Dsr As DiseñoRejilla In TpDise.Rejillas Where Dsr.Nombre = Rjilla.Name).First
                                    Rjilla.RestoreLayoutFromStream(New MemoryStream(dr.Diseño))
                                End If
                            Catch ex As Exception
                                If DelegadoErrorNoControlado IsNot Nothing Then
                                    DelegadoErrorNoControlado.Invoke(Me, ex)
                                End If
                                DXMessageBox.Show(ex.Message, "Error btDiseño_Itemclick")
                            End Try
                        Next
                    End If
                Catch ex As Exception
                    If DelegadoErrorNoControlado IsNot Nothing Then
                        DelegadoErrorNoControlado.Invoke(Me, ex)
                    End If
                    DXMessageBox.Show(ex.Message, "Error AbrirUclL - Diseño")
                End Try
            End If
        Catch ex As Exception
            If DelegadoErrorNoControlado IsNot Nothing Then
                DelegadoErrorNoControlado.Invoke(Me, ex)
            End If
            DXMessageBox.Show(ex.Message, "Error AbrirUclL - Diseño")
        End Try
    End Sub


#End Region

#Region "eventos grid"
    ''' <summary>
    ''' Space or Return raises Enlazar only when the focused element's exact type is RowIndicator or
    ''' InplaceBaseEdit. Its DataContext is cast to EditGridCellData, and any exception from the
    ''' cast or the handler is discarded.
    ''' </summary>
    Private Sub ApLin_PreviewKeyDown(sender As Object, e As Input.KeyEventArgs)
        If e.Key = Key.Space Or e.Key = Key.Return Then
            Try
                If Keyboard.FocusedElement.GetType() = GetType(DevExpress.Xpf.Grid.RowIndicator) Or Keyboard.FocusedElement.GetType() = GetType(DevExpress.Xpf.Editors.InplaceBaseEdit) Then
                    Dim celda As DevExpress.Xpf.Grid.EditGridCellData = CType(Keyboard.FocusedElement, FrameworkElement).DataContext
                    ' A cell whose value is Nothing or turns into an empty string does not raise
                    ' Enlazar.
                    If celda.Value IsNot Nothing AndAlso If(celda.Value, "").ToString <> "" Then
                        RaiseEvent Enlazar(celda, True)
                    End If
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Uses GuardarCambios when the context implements ItsObjectContext and plain SaveChanges
    ''' otherwise; errors are reported, not rethrown.
    ''' </summary>
    Public Sub Guardar()
        Try
            If Me.Contexto.GetType().GetInterfaces.Contains(GetType(ItsObjectContext)) Then
                CType(Contexto, ItsObjectContext).GuardarCambios()
            Else
                Me.Contexto.SaveChanges()
            End If
        Catch ex As Exception
            If DelegadoErrorNoControlado IsNot Nothing Then
                DelegadoErrorNoControlado.Invoke(Me, ex)
            End If
            DXMessageBox.Show(ex.Message, "Error Guardando")
        End Try
    End Sub

    Public Sub Eliminar()
        Try
            Rejilla.View.CommitEditing()
            ' The count shown comes from the selection helper, not from the grid's own row
            ' selection.
            Dim Resp = DXMessageBox.Show("¿Está seguro de querer eliminar los " & ElementosSeleccionados.GetSelectionCount().ToString & " registros seleccionados?", "Atención", MessageBoxButton.YesNo)
            If Resp = MessageBoxResult.Yes Then
                ' The rows are taken by the list index they were checked at before any is
                ' deleted, so sorting, filtering or earlier deletions do not shift them.
                For Each Fila In ElementosSeleccionados.GetSelectedrwh.Select(Function(i) Rejilla.GetRowByListIndex(i)).ToList
                    ' AntesEliminar can veto each row. Each row not vetoed is deleted and saved on
                    ' its own, so a failure partway leaves the earlier deletions saved and jumps
                    ' to the catch.
                    Dim Cancelar As Boolean = False
                    RaiseEvent AntesEliminar(Fila, Cancelar)
                    If Not Cancelar Then
                        Contexto.DeleteObject(Fila)
                        If Me.Contexto.GetType().GetInterfaces.Contains(GetType(ItsObjectContext)) Then
                            CType(Contexto, ItsObjectContext).GuardarCambios()
                        Else
                            Me.Contexto.SaveChanges()
                        End If
                    End If

                Next
                ' The old row positions are no longer valid after deleting, so the selection
                ' starts empty.
                ElementosSeleccionados = New SelectionHelper(Of Integer)
                ' The connection is opened for the rebind and closed again only if the rebind
                ' throws.
                If AperturaAutomatica Then
                    Contexto.Connection.Open()
                End If
                Try
                    IApLin.EstableceDataContext(uc.DataContext, False)
                Catch ex As Exception
                    Try
                        If AperturaAutomatica Then
                            Contexto.Connection.Close()
                        End If
                    Catch
                    End Try
                End Try
            End If
        Catch ex As Exception
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            If DelegadoErrorNoControlado IsNot Nothing Then
                DelegadoErrorNoControlado.Invoke(Me, ex)
            End If
            DXMessageBox.Show(ex.Message, "Error Eliminando")
        End Try
    End Sub

    ''' <summary>
    ''' Serves as the grid command when EnlazarNulosOVacios is off, so empty or null cells do not
    ''' raise Enlazar.
    ''' </summary>
    Public Sub Seleccionar(Celda As EditGridCellData)
        If Celda.Value IsNot Nothing AndAlso Celda.Value.ToString <> "" Then
            RaiseEvent Enlazar(Celda, False)
        End If
    End Sub

    ''' <summary>
    ''' Serves as the grid command when EnlazarNulosOVacios is on and raises Enlazar for every cell,
    ''' empty ones included.
    ''' </summary>
    Public Sub SeleccionarIncluirNulosOVacios(Celda As EditGridCellData)
        RaiseEvent Enlazar(Celda, False)
    End Sub

    ''' <summary>
    ''' Must run after Rejilla is set. The grid's delegate command is chosen by EnlazarNulosOVacios,
    ''' then Cargado is raised and ApCargado is set.
    ''' </summary>
    Public Sub LanzaEventoCargado()
        Dim TGC = CType(Rejilla.View.DataControl, tsGridControl)
        If TGC.PropiedadesTSGC.EnlazarNulosOVacios Then
            TGC.ComandoDelegado = New DelegateCommand(Of Object)(AddressOf SeleccionarIncluirNulosOVacios)
        Else
            TGC.ComandoDelegado = New DelegateCommand(Of Object)(AddressOf Seleccionar)
        End If

        RaiseEvent Cargado()
        ApCargado = True
    End Sub

    ''' <summary>
    ''' Switches multi-select mode: the toolbar, the checkbox column and the invert button follow
    ''' Habilitar, and the column is moved back to the first position.
    ''' </summary>
    Public Sub SeleccionarHabilitadoCambiado(Habilitar As Boolean)
        ContenedorL.Barsm.IsEnabled = Habilitar
        Rejilla.Columns("zendavex_seleccionar").Visible = Habilitar
        Rejilla.Columns("zendavex_seleccionar").VisibleIndex = 0
        ' For example, with Eliminar granted, two rows checked and Habilitar True, delete is
        ' enabled; turning the mode off disables it even though the two rows stay recorded.
        ContenedorL.btEliminar.IsEnabled = PermisosConcedidos.Eliminar And ElementosSeleccionados.GetSelectionCount() > 0 And Habilitar
        ContenedorL.btInvertir.IsEnabled = Habilitar
        RaiseEvent SeleccionMultipleHabilitadoCambiado(Habilitar)
    End Sub

    ''' <summary>
    ''' Supplies and stores the checkbox column's value. The row's CampoIndice value is the key. A
    ''' read returns whether that key is selected, and a write records both the list row index and
    ''' the key, then recomputes the delete button from the toolbar's btSeleccionar state.
    ''' </summary>
    Private Sub CustomUnboudColumnData(sender As Object, e As GridColumnDataEventArgs)
        If e.Column.FieldName = "zendavex_seleccionar" Then
            Dim ind As Integer = e.GetListSourceFieldValue(CampoIndice)
            If e.IsGetData Then
                e.Value = ElementosSeleccionados.GetIsSelected(ind)
            End If
            If e.IsSetData Then
                ElementosSeleccionados.SetIsSelected(e.ListSourceRowIndex, ind, e.Value)
                ContenedorL.btEliminar.IsEnabled = PermisosConcedidos.Eliminar And ElementosSeleccionados.GetSelectionCount() > 0 And ContenedorL.btSeleccionar.IsChecked
            End If
        End If
    End Sub

    Public Sub LanzaImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer)
        RaiseEvent ImprimirPlantilla(sender, e, idPlantilla)
    End Sub
    Public Sub LanzaEjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer)
        RaiseEvent EjecutarAccion(sender, e, idAccion)
    End Sub

    ''' <summary>
    ''' Optionally fetches a new context, rebinds the control, hides print and action controls that
    ''' have nothing to offer, empties the selection and calls the loaded delegate.
    ''' </summary>
    Public Sub RefrescaUC(Optional BackGround As Boolean = False, Optional IniciaContexto As Boolean = True)
        If IniciaContexto Then
            Try
                ' A failure in ObtieneContexto escapes RefrescaUC, skipping the rebind and leaving
                ' RefrescoSolicitado set; the Finally still closes an automatically managed
                ' connection.
                Try
                    Me.Contexto = IApLin.ObtieneContexto(dcn)
                Catch ex As Exception
                    Throw
                End Try
            Finally
                Try
                    If Contexto IsNot Nothing Then
                        If AperturaAutomatica AndAlso Contexto.Connection.State <> System.Data.ConnectionState.Closed Then
                            Contexto.Connection.Close()
                        End If
                    End If
                Catch ex As Exception

                End Try
            End Try
        End If
        Try
            IApLin.EstableceDataContext(uc.DataContext, BackGround)
            tsGridControl.EstableceFilterPopupModePredeterminados(Rejilla)
            ' Print controls are hidden when there are no templates or Impresion is not granted.
            ' Nothing here makes them visible again.
            If ContenedorL.cbPlantillaAImprimir.ItemsSource Is Nothing OrElse ContenedorL.cbPlantillaAImprimir.ItemsSource.Count = 0 OrElse Not PermisosConcedidos.Impresion Then
                ContenedorL.bePlantilla.IsVisible = False
                ContenedorL.btImprimirPlantilla.IsVisible = False
            End If
            If ContenedorL.cbAcciones.ItemsSource Is Nothing OrElse ContenedorL.cbAcciones.ItemsSource.Count = 0 Then
                ContenedorL.beAcciones.IsVisible = False
                ContenedorL.btAcciones.IsVisible = False
            End If
            ' Rows may have changed with the rebind, so stored selections are dropped.
            ElementosSeleccionados = New SelectionHelper(Of Integer)
            If dlgCargado IsNot Nothing Then
                dlgCargado.Invoke(Me)
            End If
        Catch ex As Exception
            If DelegadoErrorNoControlado IsNot Nothing Then
                DelegadoErrorNoControlado.Invoke(Me, ex)
            End If
            DXMessageBox.Show(ex.Message, "Error Refrescando")
        End Try
        ' Cleared after every refresh that got past fetching the context, including one whose
        ' rebind failed and was reported.
        RefrescoSolicitado = False
    End Sub

    Public Sub LanzaEventoInvertirSeleccion()
        RaiseEvent InvertirSeleccion()
    End Sub

    ''' <summary>
    ''' Runs on each save of the current context, including each per-row save in Eliminar, and asks
    ''' Comun to refresh the applications under the group's parent, passing this panel's Tag.
    ''' </summary>
    Private Sub Contexto_SavingChanges(sender As Object, e As EventArgs) Handles Contexto.SavingChanges
        If DeshabilitarRefrescarOtrasPestañas = False Then
            Comun.RefrescaAplicaciones(GrupoDocumentos.Parent, Nothing, DocPanel.Tag)
        End If
    End Sub
#End Region

End Class
