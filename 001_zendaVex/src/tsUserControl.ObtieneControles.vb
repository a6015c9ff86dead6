' Walks a WPF visual tree once, outside design mode, and wires each recognised data-entry element
' into the user control's shared state. Each tsLayoutItem holding a DevExpress editor of a listed
' exact type, and each tsGridControl, gets the next number from a counter that is passed by
' reference through every recursive call. Each is then wrapped in an ObjetoSeleccionable, added to
' ObjetosSeleccionables, and given its field name, maximum length and update, validation and focus
' handlers. Layout items and grids go into the lists the caller supplies, tab controls and layout
' groups into the ObjetosContenedores field. Tab controls, visible tab items and other elements
' with visual children are descended into, and a default button sets TieneBotonDefecto.
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Data.Objects
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Grid.LookUp
Imports DevExpress.Xpf.LayoutControl

Partial Public MustInherit Class tsUserControl
    Inherits UserControl

#Region "Funciones"
#Region "Obtiene Controles"
    ''' <summary>
    ''' Recursive scan of parent's subtree: ListaControles receives layout items with content,
    ''' Lineas receives grids, and NumeroObjetos is the shared counter. For example, entering with 0
    ''' and finding a TextEdit and then a grid inside a nested group numbers them 1 and 2 and leaves
    ''' NumeroObjetos at 2 for the caller. Mayusculizar controls whether character casing is applied
    ''' to editors and grid columns.
    ''' </summary>
    Private Sub ObtieneControlesTS(ByVal parent As DependencyObject, ByVal ListaControles As List(Of tsLayoutItem), ByVal ObjetosContenedores As List(Of Object), ByVal Lineas As List(Of tsGridControl), ByRef NumeroObjetos As Integer, Optional ByVal Mayusculizar As Boolean = True)
        ' At design time the method returns without touching the tree, resources or context.
        If Not ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then 'Solo si no esta en modo diseñador
            Try
                Dim Controles As Integer = VisualTreeHelper.GetChildrenCount(parent)
                ' For a DXTabControl the count comes from Items instead of visual children, so
                ' every tab in Items is visited whatever the visual tree currently holds.
                If parent.GetType Is GetType(DXTabControl) Then Controles = TryCast(parent, DXTabControl).Items.Count
                ' Math.Max makes the loop run at least once. With Controles = 0 it runs for i = 0
                ' only and examines parent itself; with Controles = 3 it runs for i = 0, 1, 2.
                For i = 0 To Math.Max(0, Controles - 1)
                    Dim o As Object
                    If parent.GetType Is GetType(DevExpress.Xpf.Core.DXTabControl) Then
                        o = TryCast(parent, DevExpress.Xpf.Core.DXTabControl).Items(i)
                    Else
                        ' Leaf case: a tsLayoutItem or grid reached by recursion with no visual
                        ' children is processed as o itself.
                        If Controles = 0 Then
                            o = parent
                        Else
                            o = VisualTreeHelper.GetChild(parent, i)
                        End If
                    End If
                    ' Type tests here use exact type identity, so a subclass of tsLayoutItem or
                    ' tsGridControl falls through to the generic branch at the end. Layout items
                    ' without content are neither listed nor numbered.
                    If o.GetType Is GetType(tsLayoutItem) Then
                        If o.content IsNot Nothing Then
                            ListaControles.Add(o)
                            ' FontWeight is inherited down the WPF tree, so the editor's current
                            ' weight is read first and then set back as a local value after the
                            ' item is made SemiBold. This keeps the editor at its own weight while
                            ' the required item shows SemiBold.
                            If CType(o, tsLayoutItem).PropiedadesTS.Obligatorio Then
                                Dim fw As Object = o.content.FontWeight
                                CType(o, tsLayoutItem).FontWeight = FontWeights.SemiBold
                                o.content.FontWeight = fw
                            End If
                            Dim ttc As Type = o.content.GetType
                            ' Editor types are matched exactly. Content of any other type gets
                            ' none of the registration below but stays in ListaControles and still
                            ' receives the name fallback at the end.
                            If ttc = GetType(CheckEdit) Then
                                Dim te As CheckEdit = o.content
                                ' Incremented before assignment, so numbering starts at the
                                ' incoming value plus one.
                                NumeroObjetos = NumeroObjetos + 1
                                o.propiedadests.NumeroObjeto = NumeroObjetos
                                Dim ods As New ObjetoSeleccionable(te, te.TabIndex, o.PropiedadesTS)
                                ObjetosSeleccionables.Add(ods)
                                ' For check boxes the field name is taken from the EditValue
                                ' binding path with no context check and no length lookup.
                                Dim be As BindingExpression = te.GetBindingExpression(BaseEdit.EditValueProperty)
                                If be IsNot Nothing Then
                                    o.propiedadests.NombreCampo = be.ParentBinding.Path.Path
                                End If
                                ' The same set of change, validation and focus handlers and the
                                ' configured invalid-value behaviour is applied to every editor
                                ' type except ComboBoxEdit, which sets them conditionally.
                                AddHandler te.SourceUpdated, AddressOf _CampoActualizado
                                AddHandler te.Validate, AddressOf _ValidarControl
                                AddHandler te.GotFocus, AddressOf _ObtieneFoco
                                te.InvalidValueBehavior = Configuracion.ComportamientoValidacion
                            ElseIf ttc = GetType(ButtonEdit) Then
                                Dim te As ButtonEdit = o.content
                                ' FindResource throws when the key is missing, and the empty catch
                                ' leaves ButtonEdit with its current style. TextEdit, DateEdit,
                                ' ComboBoxEdit and LookUpEdit have no such guard, so a missing key
                                ' there reaches the handler at the end and stops the loop over the
                                ' current container's remaining children.
                                Try
                                    te.Style = FindResource("tsStylebe")
                                Catch ex As Exception

                                End Try
                                te.ValidateOnTextInput = False
                                NumeroObjetos = NumeroObjetos + 1
                                o.propiedadests.NumeroObjeto = NumeroObjetos
                                Dim ods As New ObjetoSeleccionable(te, te.TabIndex, o.PropiedadesTS)
                                ObjetosSeleccionables.Add(ods)
                                Dim be As BindingExpression = te.GetBindingExpression(BaseEdit.EditValueProperty)
                                ' Both operands of And are evaluated, which is harmless here
                                ' because neither dereferences anything. The BaseType test accepts
                                ' only a context whose direct base class is ObjectContext.
                                If be IsNot Nothing And Not Contexto Is Nothing Then
                                    If Contexto.GetType.BaseType Is GetType(ObjectContext) Then
                                        o.propiedadests.NombreCampo = be.ParentBinding.Path.Path
                                        Dim i2 As Integer
                                        ' The table name is NombreTablaBase when the editor has no
                                        ' DataContext, otherwise the DataContext's ToString text.
                                        If te.DataContext Is Nothing Then
                                            i2 = ApCabLin.GetMaxlenght(ContextoOc, NombreTablaBase, be.ParentBinding.Path.Path)
                                        Else
                                            i2 = ApCabLin.GetMaxlenght(ContextoOc, te.DataContext.ToString, be.ParentBinding.Path.Path)
                                        End If
                                        ' Only a positive length is applied. A lookup returning 0
                                        ' leaves the editor's existing MaxLength; one returning 40
                                        ' sets it to 40.
                                        If i2 > 0 Then
                                            te.MaxLength = i2
                                        End If
                                    End If
                                End If
                                AddHandler te.SourceUpdated, AddressOf _CampoActualizado
                                AddHandler te.Validate, AddressOf _ValidarControl
                                AddHandler te.GotFocus, AddressOf _ObtieneFoco
                                te.InvalidValueBehavior = Configuracion.ComportamientoValidacion
                            ElseIf ttc = GetType(PasswordBoxEdit) Then
                                Dim te As PasswordBoxEdit = o.content
                                Try
                                    ' Handled the same way as ButtonEdit, but with the general
                                    ' tsStyle resource.
                                    te.Style = FindResource("tsStyle")
                                Catch ex As Exception

                                End Try
                                te.ValidateOnTextInput = False
                                NumeroObjetos = NumeroObjetos + 1
                                o.propiedadests.NumeroObjeto = NumeroObjetos
                                Dim ods As New ObjetoSeleccionable(te, te.TabIndex, o.PropiedadesTS)
                                ObjetosSeleccionables.Add(ods)
                                Dim be As BindingExpression = te.GetBindingExpression(BaseEdit.EditValueProperty)
                                If be IsNot Nothing And Not Contexto Is Nothing Then
                                    If Contexto.GetType.BaseType Is GetType(ObjectContext) Then
                                        o.propiedadests.NombreCampo = be.ParentBinding.Path.Path
                                        Dim i2 As Integer
                                        If te.DataContext Is Nothing Then
                                            i2 = ApCabLin.GetMaxlenght(ContextoOc, NombreTablaBase, be.ParentBinding.Path.Path)
                                        Else
                                            i2 = ApCabLin.GetMaxlenght(ContextoOc, te.DataContext.ToString, be.ParentBinding.Path.Path)
                                        End If
                                        If i2 > 0 Then
                                            te.MaxLength = i2
                                        End If
                                    End If
                                End If
                                AddHandler te.SourceUpdated, AddressOf _CampoActualizado
                                AddHandler te.Validate, AddressOf _ValidarControl
                                AddHandler te.GotFocus, AddressOf _ObtieneFoco
                                te.InvalidValueBehavior = Configuracion.ComportamientoValidacion
                            ElseIf ttc = GetType(TextEdit) Then
                                Dim te As TextEdit = o.content
                                te.Style = FindResource("tsStyle")
                                te.ValidateOnTextInput = False
                                ' The casing is copied from the layout item's properties only when
                                ' Mayusculizar is set; otherwise the editor keeps its own
                                ' CharacterCasing.
                                If Mayusculizar Then te.CharacterCasing = CType(o, tsLayoutItem).PropiedadesTS.MayusculasMinusculas
                                NumeroObjetos = NumeroObjetos + 1
                                o.propiedadests.NumeroObjeto = NumeroObjetos
                                Dim ods As New ObjetoSeleccionable(te, te.TabIndex, o.PropiedadesTS)
                                ObjetosSeleccionables.Add(ods)
                                Dim be As BindingExpression = te.GetBindingExpression(BaseEdit.EditValueProperty)
                                If be IsNot Nothing And Not Contexto Is Nothing Then
                                    ' TextEdit is the only editor branch that also accepts a
                                    ' context derived directly from DbContext for the length
                                    ' lookup.
                                    If Contexto.GetType.BaseType Is GetType(ObjectContext) Or Contexto.GetType.BaseType Is GetType(DbContext) Then
                                        o.propiedadests.NombreCampo = be.ParentBinding.Path.Path
                                        Dim i2 As Integer
                                        If te.DataContext Is Nothing Then
                                            i2 = ApCabLin.GetMaxlenght(ContextoOc, NombreTablaBase, be.ParentBinding.Path.Path)
                                        Else
                                            i2 = ApCabLin.GetMaxlenght(ContextoOc, te.DataContext.ToString, be.ParentBinding.Path.Path)
                                        End If
                                        If i2 > 0 Then
                                            te.MaxLength = i2
                                        End If
                                    End If
                                End If
                                AddHandler te.SourceUpdated, AddressOf _CampoActualizado
                                AddHandler te.Validate, AddressOf _ValidarControl
                                AddHandler te.GotFocus, AddressOf _ObtieneFoco
                                te.InvalidValueBehavior = Configuracion.ComportamientoValidacion
                            ElseIf ttc = GetType(DateEdit) Then
                                Dim te As DateEdit = o.content
                                te.Style = FindResource("tsStyle")
                                te.ValidateOnTextInput = False
                                NumeroObjetos = NumeroObjetos + 1
                                o.propiedadests.NumeroObjeto = NumeroObjetos
                                Dim ods As New ObjetoSeleccionable(te, te.TabIndex, o.PropiedadesTS)
                                ObjetosSeleccionables.Add(ods)
                                Dim be As BindingExpression = te.GetBindingExpression(BaseEdit.EditValueProperty)
                                ' Date editors get their field name from the binding path only,
                                ' with no length lookup.
                                If be IsNot Nothing Then
                                    o.propiedadests.NombreCampo = be.ParentBinding.Path.Path
                                End If
                                AddHandler te.SourceUpdated, AddressOf _CampoActualizado
                                AddHandler te.Validate, AddressOf _ValidarControl
                                AddHandler te.GotFocus, AddressOf _ObtieneFoco
                                te.InvalidValueBehavior = Configuracion.ComportamientoValidacion
                            ElseIf ttc = GetType(ComboBoxEdit) Then
                                Dim te As ComboBoxEdit = o.content
                                te.Style = FindResource("tsStylecbe")
                                te.ValidateOnTextInput = False
                                NumeroObjetos = NumeroObjetos + 1
                                o.propiedadests.NumeroObjeto = NumeroObjetos
                                Dim ods As New ObjetoSeleccionable(te, te.TabIndex, o.PropiedadesTS)
                                ObjetosSeleccionables.Add(ods)
                                Dim be As BindingExpression = te.GetBindingExpression(BaseEdit.EditValueProperty)
                                If be IsNot Nothing And Not Contexto Is Nothing Then
                                    If Contexto.GetType.BaseType Is GetType(ObjectContext) Then
                                        o.propiedadests.NombreCampo = be.ParentBinding.Path.Path
                                        Dim i2 As Integer
                                        If te.DataContext Is Nothing Then
                                            i2 = ApCabLin.GetMaxlenght(ContextoOc, NombreTablaBase, be.ParentBinding.Path.Path)
                                        Else
                                            i2 = ApCabLin.GetMaxlenght(ContextoOc, te.DataContext.ToString, be.ParentBinding.Path.Path)
                                        End If
                                        If i2 > 0 Then
                                            te.MaxLength = i2
                                        End If
                                        ' Here the handlers and validation behaviour are attached
                                        ' only inside the ObjectContext path. A combo with no
                                        ' binding, no context or another context type is still
                                        ' numbered and selectable, but gets no update, validation
                                        ' or focus handlers.
                                        If o.propiedadests.NombreCampo IsNot Nothing Then
                                            AddHandler te.SourceUpdated, AddressOf _CampoActualizado
                                            AddHandler te.Validate, AddressOf _ValidarControl
                                            AddHandler te.GotFocus, AddressOf _ObtieneFoco
                                            te.InvalidValueBehavior = Configuracion.ComportamientoValidacion
                                        End If
                                    End If
                                End If
                            ElseIf ttc = GetType(LookUpEdit) Then
                                Dim te As LookUpEdit = o.content
                                te.ValidateOnTextInput = False
                                te.Style = FindResource("tsStyle")
                                NumeroObjetos = NumeroObjetos + 1
                                o.propiedadests.NumeroObjeto = NumeroObjetos
                                Dim ods As New ObjetoSeleccionable(te, te.TabIndex, o.PropiedadesTS)
                                ObjetosSeleccionables.Add(ods)
                                Dim be As BindingExpression = te.GetBindingExpression(BaseEdit.EditValueProperty)
                                If be IsNot Nothing AndAlso Not Contexto Is Nothing Then
                                    If Contexto.GetType.BaseType Is GetType(ObjectContext) Then
                                        o.propiedadests.NombreCampo = be.ParentBinding.Path.Path
                                        ' Unlike the other editors, the length is always looked up
                                        ' under NombreTablaBase, whatever the DataContext, and is
                                        ' assigned directly, including a result of 0.
                                        te.MaxLength = ApCabLin.GetMaxlenght(ContextoOc, NombreTablaBase, be.ParentBinding.Path.Path)
                                    End If
                                End If
                                AddHandler te.SourceUpdated, AddressOf _CampoActualizado
                                AddHandler te.Validate, AddressOf _ValidarControl
                                AddHandler te.GotFocus, AddressOf _ObtieneFoco
                                te.InvalidValueBehavior = Configuracion.ComportamientoValidacion
                            End If
                            ' VB string equality treats Nothing as "", so both an unset and an
                            ' empty NombreCampo fall back to the content's Name. This runs for
                            ' every layout item with content, whatever its editor type.
                            If CType(o, tsLayoutItem).PropiedadesTS.NombreCampo = "" Then CType(o, tsLayoutItem).PropiedadesTS.NombreCampo = o.Content.Name
                        End If
                    ElseIf o.GetType Is GetType(tsGridControl) Then 'Obtenemos los campos de los grid
                        Dim a As tsGridControl = CType(o, tsGridControl)
                        ' The grid's command runs this control's Seleccionar, and the grid's
                        ' default permissions copy the permissions granted to this control.
                        a.ComandoDelegado = New DevExpress.Mvvm.DelegateCommand(Of Object)(AddressOf Seleccionar)
                        a.PropiedadesTSGC.PermisosDefecto = PermisosConcedidos
                        Lineas.Add(CType(o, tsGridControl))
                        NumeroObjetos = NumeroObjetos + 1
                        a.PropiedadesTS.NumeroObjeto = NumeroObjetos

                        Dim ods As New ObjetoSeleccionable(a, a.TabIndex, o.PropiedadesTS)
                        ObjetosSeleccionables.Add(ods)
                        AddHandler a.GotFocus, AddressOf _ObtieneFoco
                        AddHandler a.PreviewKeyDown, AddressOf _tsgc_PreviewkeyDown
                        ' CType throws if the grid's view is not a TableView; that exception ends
                        ' this level of the scan through the handler at the end.
                        Dim tv As TableView = CType(a.View, TableView)
                        AddHandler tv.ValidateRow, AddressOf _tv_ValidateRow
                        AddHandler tv.InvalidRowException, AddressOf _tv_InvvalidRowException
                        For Each col As GridColumn In a.Columns
                            ' Columns without settings get TextEditSettings and so enter the case
                            ' below. Columns with any other settings type keep their settings and
                            ' receive no casing, length or SourceUpdated handler.
                            If col.EditSettings Is Nothing Then col.EditSettings = New TextEditSettings
                            Select Case col.EditSettings.GetType
                                Case GetType(TextEditSettings)
                                    Dim tes As TextEditSettings = col.EditSettings
                                    ' An explicit MayusculasMinusculas on a tsGridColumn always
                                    ' wins, even when Mayusculizar is False. Otherwise Upper is
                                    ' applied only when Mayusculizar is set and the grid's own
                                    ' setting is Upper. A grid set to Lower or Normal leaves the
                                    ' column's casing untouched.
                                    If col.GetType Is GetType(tsGridColumn) Then
                                        Dim tscol As tsGridColumn = CType(col, tsGridColumn)
                                        If Not tscol.MayusculasMinusculas Is Nothing Then
                                            tes.CharacterCasing = tscol.MayusculasMinusculas
                                        Else
                                            If Mayusculizar Then
                                                If a.PropiedadesTS.MayusculasMinusculas = CharacterCasing.Upper Then
                                                    tes.CharacterCasing = CharacterCasing.Upper
                                                End If
                                            End If
                                        End If
                                    Else
                                        If Mayusculizar Then
                                            If a.PropiedadesTS.MayusculasMinusculas = CharacterCasing.Upper Then
                                                tes.CharacterCasing = CharacterCasing.Upper
                                            End If
                                        End If
                                    End If
                                    ' An empty grid table name is filled from the control's
                                    ' NombreTablaBase on the first column, so every column's
                                    ' length lookup uses a table name.
                                    If a.NombreTablaBase Is Nothing OrElse a.NombreTablaBase.ToString = "" Then a.NombreTablaBase = NombreTablaBase
                                    ' Without a Contexto no length is looked up, as for the editors.
                                    If Contexto IsNot Nothing AndAlso (Contexto.GetType.BaseType Is GetType(ObjectContext) Or Contexto.GetType.BaseType Is GetType(DbContext)) Then
                                        ' The length is looked up under the grid's table name and
                                        ' the column's FieldName, and is assigned directly,
                                        ' including 0.
                                        tes.MaxLength = ApCabLin.GetMaxlenght(ContextoOc, a.NombreTablaBase, col.FieldName)
                                    End If
                                    AddHandler col.SourceUpdated, AddressOf _CampoActualizado
                            End Select
                        Next
                        ' One menu collects both the delete and export items. It is assigned to
                        ' the grid only when at least one item is added; otherwise the grid keeps
                        ' whatever ContextMenu it already had.
                        Dim cm As New ContextMenu
                        If a.PropiedadesTSGC.PermitirEliminar Then
                            Dim mi As New MenuItem
                            ' Tags give the menu items fixed identifiers that do not depend on the
                            ' displayed header text.
                            mi.Tag = "MI_ELIMINA"
                            mi.Header = "Elimina " + a.PropiedadesTSGC.Descripcion
                            AddHandler mi.Click, AddressOf _EliminaLinea
                            cm.Items.Add(mi)
                            a.ContextMenu = cm
                            ' The Opened handler is attached only when the delete item exists, so
                            ' a menu holding just the export items has no Opened handler.
                            AddHandler a.ContextMenu.Opened, AddressOf _tsgc_Opened
                        End If
                        ' Export entries depend on this control's granted permissions rather than
                        ' on the grid's own properties.
                        If PermisosConcedidos.Exportar Then
                            Dim miEx As New MenuItem
                            miEx.Tag = "MI_EXPORTAR_EXCEL"
                            miEx.Header = "Exportar a Excel"
                            AddHandler miEx.Click, AddressOf _ExportarExcel
                            cm.Items.Add(miEx)
                            Dim miEx2 As New MenuItem
                            miEx2.Tag = "MI_EXPORTAR"
                            miEx2.Header = "Exportar Otros Formatos"
                            AddHandler miEx2.Click, AddressOf _Exportar
                            cm.Items.Add(miEx2)
                            a.ContextMenu = cm
                        End If
                    ElseIf o.GetType Is GetType(DXTabControl) Then 'esto para TabControls
                        ' Me.ObjetosContenedores refers to the class field, not the parameter of
                        ' the same name. The recursive call then enumerates the tab control's
                        ' Items through the DXTabControl case at the top of the loop.
                        Me.ObjetosContenedores.Add(o)
                        ObtieneControlesTS(o, ListaControles, ObjetosContenedores, Lineas, NumeroObjetos)
                    ElseIf o.GetType Is GetType(DXTabItem) Then  'Pasa por los contenedores
                        Dim t As DXTabItem = CType(o, DXTabItem)
                        ' Only visible tab items with content are scanned, and recursion starts at
                        ' their content. Editors on hidden tabs are therefore not numbered, listed
                        ' or wired.
                        If t.Content IsNot Nothing AndAlso t.Visibility = Visibility.Visible Then
                            ObtieneControlesTS(o.content, ListaControles, ObjetosContenedores, Lineas, NumeroObjetos)
                        End If
                    ElseIf o.GetType Is GetType(Button) Then
                        Dim b As Button = CType(o, Button)
                        ' Buttons are not descended into. A default button only sets the flag.
                        If b.IsDefault Then TieneBotonDefecto = True
                    Else
                        ' Only elements whose exact type is LayoutGroup are recorded as
                        ' containers. Recursion happens only when the parent had children, because
                        ' when o is the parent itself the same call would repeat without end.
                        If (o.GetType Is GetType(LayoutGroup)) Then Me.ObjetosContenedores.Add(o)
                        If Controles > 0 Then
                            ObtieneControlesTS(o, ListaControles, ObjetosContenedores, Lineas, NumeroObjetos)
                        End If
                    End If
                Next
            Catch ex As Exception
                ' Each recursion level has its own handler, so an error ends only the current
                ' level's loop and the caller continues with its remaining siblings. Any active
                ' splash screen is closed before the message and stack trace are shown.
                If DXSplashScreen.IsActive Then DXSplashScreen.Close()

                DXMessageBox.Show(ex.Message + " " + ex.StackTrace, " en obtienecontrolests")

            End Try
        End If
    End Sub
#End Region
#End Region

End Class
