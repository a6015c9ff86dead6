' Walks a WPF visual tree from a given parent and prepares every data-entry control it finds for
' the form. Each tsLayoutItem editor and each tsGridControl gets the next number from a shared
' ByRef counter and is registered as an ObjetoSeleccionable. The method also copies its bound
' field name, caps text length from the database column size, and hooks the shared update,
' validation and focus handlers. Tab controls, visible tab items, radio buttons with non-text
' content and any other element are walked recursively. Tab controls and layout groups are also
' recorded in the instance's ObjetosContenedores list, so one top-level call numbers the whole
' form in tree order.
Option Explicit On
Option Strict Off
Imports System.Windows
Imports System.Data.SqlClient
Imports System.Windows.Controls
Imports System.Windows.Media
Imports DevExpress.Mvvm
Imports System.ComponentModel
Imports System.Windows.Media.Effects
Imports DevExpress.Xpf.Grid
Imports norbeno.Extensiones.StringExtensions
Partial Public Class ApCabLin
    ''' <summary>
    ''' ListaControles and Lineas are filled by adding to the caller's lists, and NumeroObjetos is
    ''' ByRef so numbering continues across recursive calls: if the counter is 4 on entry and two
    ''' editors are found, it is 6 on return.
    ''' </summary>
    Private Sub ObtieneControlesTS(parent As DependencyObject, ListaControles As List(Of tsLayoutItem), ObjetosContenedores As List(Of Object), Lineas As List(Of tsGridControl), ByRef NumeroObjetos As Integer)
        ' Nothing runs in the designer, so no styles, handlers or database length lookups are
        ' applied there.
        If Not DesignerProperties.GetIsInDesignMode(uc) Then
            Try
                Dim ChildrenNumber As Integer = VisualTreeHelper.GetChildrenCount(parent)
                ' Upper-casing is on unless OtrosParametros contains NOMAYUSCULIZAR in any letter
                ' case; for example "x;NoMayusculizar" sets SiMayuscula to False and every
                ' TextEdit below gets Normal casing.
                Dim SiMayuscula As Boolean = Not OtrosParametros.ToUpper.Contains("NOMAYUSCULIZAR")
                ' For a DXTabControl the loop runs over its Items collection (the tab items)
                ' instead of its visual children, so the count is replaced here.
                If parent.GetType Is GetType(Core.DXTabControl) Then ChildrenNumber = TryCast(parent, Core.DXTabControl).Items.Count
                ' Math.Max keeps the loop running once even when there are no children: 0 children
                ' gives only j = 0, and 3 children gives j = 0 to 2.
                For j As Integer = 0 To Math.Max(0, ChildrenNumber - 1)
                    Dim child As Object
                    If parent.GetType Is GetType(Core.DXTabControl) Then
                        child = TryCast(parent, Core.DXTabControl).Items(j)
                    Else
                        If ChildrenNumber = 0 Then
                            ' With no children the parent itself is examined as the child, so a
                            ' tsLayoutItem passed in directly (for example the content of a radio
                            ' button) is still processed.
                            child = parent
                        Else
                            child = VisualTreeHelper.GetChild(parent, j)
                        End If
                    End If
                    ' The comparisons use the exact runtime type, so classes derived from
                    ' tsLayoutItem, tsGridControl or the editors below do not match any branch.
                    If child.GetType Is GetType(tsLayoutItem) Then
                        ' Layout items without content are skipped entirely and are not added to
                        ' ListaControles.
                        If child.content IsNot Nothing Then
                            ListaControles.Add(child)
                            ' A required field has its layout item made semi-bold. The content's
                            ' original weight is then put back so only the label looks bold. Any
                            ' failure in this late-bound code is ignored.
                            If CType(child, tsLayoutItem).PropiedadesTS.Obligatorio Then
                                Try
                                    Dim FontBackUp = child.content.FontWeight
                                    CType(child, tsLayoutItem).FontWeight = FontWeights.SemiBold
                                    child.content.FontWeight = FontBackUp
                                Catch
                                End Try
                            End If
                            ' Each editor case follows the same pattern: it takes the next object
                            ' number, registers the editor with its TabIndex, and copies the
                            ' EditValue binding path into NombreCampo. It then attaches
                            ' _CampoActualizado, _ValidarControl and _ObtieneFoco and applies the
                            ' configured invalid-value behaviour. Content of any other type is
                            ' listed in ListaControles but gets no number.
                            Select Case child.content.GetType
                                Case GetType(Editors.CheckEdit)
                                    Dim Chk As Editors.CheckEdit = child.content
                                    NumeroObjetos += 1
                                    child.propiedadests.NumeroObjeto = NumeroObjetos
                                    Dim ObjetoSeleccionable As New ObjetoSeleccionable(Chk, Chk.TabIndex, child.PropiedadesTS)
                                    ObjetosSeleccionables.Add(ObjetoSeleccionable)
                                    Dim beFieldName = CType(Chk, FrameworkElement).GetBindingExpression(DevExpress.Xpf.Editors.BaseEdit.EditValueProperty)
                                    ' CheckEdit has no length limit, so only the field name is
                                    ' taken from the binding.
                                    If beFieldName IsNot Nothing Then child.propiedadests.NombreCampo = beFieldName.ParentBinding.Path.Path
                                    AddHandler CType(Chk, FrameworkElement).SourceUpdated, AddressOf _CampoActualizado
                                    AddHandler Chk.Validate, AddressOf _ValidarControl
                                    AddHandler Chk.GotFocus, AddressOf _ObtieneFoco
                                    Chk.InvalidValueBehavior = Configuracion.ComportamientoValidacion
                                Case GetType(Editors.ButtonEdit)
                                    Dim Botonedit As Editors.ButtonEdit = child.content
                                    ' If the tsStylebe resource cannot be found, FindResource
                                    ' throws and the exception is ignored, so the editor keeps its
                                    ' current style.
                                    Try
                                        Botonedit.Style = uc.FindResource("tsStylebe")
                                    Catch ex As Exception
                                    End Try
                                    ' With text-input validation off, _ValidarControl runs when
                                    ' the edit is committed rather than on every keystroke.
                                    Botonedit.ValidateOnTextInput = False
                                    NumeroObjetos += 1
                                    child.propiedadests.NumeroObjeto = NumeroObjetos
                                    Dim ObjetoSeleccionable As New ObjetoSeleccionable(Botonedit, Botonedit.TabIndex, child.PropiedadesTS)
                                    ObjetosSeleccionables.Add(ObjetoSeleccionable)
                                    Dim beFieldName = CType(Botonedit, FrameworkElement).GetBindingExpression(DevExpress.Xpf.Editors.BaseEdit.EditValueProperty)
                                    Dim MaxLen As Integer
                                    If beFieldName IsNot Nothing Then
                                        child.propiedadests.NombreCampo = beFieldName.ParentBinding.Path.Path
                                        ' The table for the length lookup is NombreTablaBase when
                                        ' the editor has no DataContext, otherwise the
                                        ' DataContext's ToString text. A result of 0 or less
                                        ' leaves MaxLength unchanged.
                                        If CType(Botonedit, FrameworkElement).DataContext Is Nothing Then
                                            MaxLen = GetMaxlenght(bdEntidad, NombreTablaBase, beFieldName.ParentBinding.Path.Path)
                                        Else
                                            MaxLen = GetMaxlenght(bdEntidad, CType(Botonedit, FrameworkElement).DataContext.ToString, beFieldName.ParentBinding.Path.Path)
                                        End If
                                        If MaxLen > 0 Then Botonedit.MaxLength = MaxLen
                                    End If
                                    AddHandler CType(Botonedit, FrameworkElement).SourceUpdated, AddressOf _CampoActualizado
                                    AddHandler Botonedit.Validate, AddressOf _ValidarControl
                                    AddHandler Botonedit.GotFocus, AddressOf _ObtieneFoco
                                    Botonedit.InvalidValueBehavior = Configuracion.ComportamientoValidacion
                                Case GetType(Editors.PasswordBoxEdit)
                                    Dim PasswordBoxEdit As Editors.PasswordBoxEdit = child.content
                                    Try
                                        PasswordBoxEdit.Style = CType(uc.FindResource("tsStyle"), Style)
                                    Catch ex As Exception
                                    End Try
                                    PasswordBoxEdit.ValidateOnTextInput = False
                                    NumeroObjetos += 1
                                    child.propiedadests.NumeroObjeto = NumeroObjetos
                                    Dim ObjetoSeleccionable As New ObjetoSeleccionable(PasswordBoxEdit, PasswordBoxEdit.TabIndex, child.PropiedadesTS)
                                    ObjetosSeleccionables.Add(ObjetoSeleccionable)
                                    Dim beFieldName = CType(PasswordBoxEdit, FrameworkElement).GetBindingExpression(DevExpress.Xpf.Editors.BaseEdit.EditValueProperty)
                                    ' For PasswordBoxEdit the handlers and invalid-value behaviour
                                    ' are only attached when EditValue is bound; an unbound one is
                                    ' numbered and selectable but raises none of the shared
                                    ' events.
                                    If beFieldName IsNot Nothing Then
                                        child.propiedadests.NombreCampo = beFieldName.ParentBinding.Path.Path
                                        Dim MaxLen As Integer
                                        If CType(PasswordBoxEdit, FrameworkElement).DataContext Is Nothing Then
                                            MaxLen = GetMaxlenght(bdEntidad, NombreTablaBase, beFieldName.ParentBinding.Path.Path)
                                        Else
                                            MaxLen = GetMaxlenght(bdEntidad, CType(PasswordBoxEdit, FrameworkElement).DataContext.ToString, beFieldName.ParentBinding.Path.Path)
                                        End If
                                        If MaxLen > 0 Then PasswordBoxEdit.MaxLength = MaxLen
                                        AddHandler CType(PasswordBoxEdit, FrameworkElement).SourceUpdated, AddressOf _CampoActualizado
                                        AddHandler PasswordBoxEdit.Validate, AddressOf _ValidarControl
                                        AddHandler PasswordBoxEdit.GotFocus, AddressOf _ObtieneFoco
                                        PasswordBoxEdit.InvalidValueBehavior = Configuracion.ComportamientoValidacion
                                    End If
                                Case GetType(Editors.TextEdit)
                                    Dim TextEdit As Editors.TextEdit = child.content
                                    ' This FindResource is not wrapped locally. A missing tsStyle
                                    ' resource therefore ends this level's loop through the outer
                                    ' Catch, while an enclosing recursive call carries on with its
                                    ' remaining children.
                                    TextEdit.Style = CType(uc.FindResource("tsStyle"), Style)
                                    TextEdit.ValidateOnTextInput = False
                                    If SiMayuscula Then
                                        ' The casing comes from the layout item's
                                        ' MayusculasMinusculas setting unless NOMAYUSCULIZAR was
                                        ' given.
                                        TextEdit.CharacterCasing = CType(child, tsLayoutItem).PropiedadesTS.MayusculasMinusculas
                                    Else
                                        TextEdit.CharacterCasing = CharacterCasing.Normal
                                    End If
                                    NumeroObjetos += 1
                                    child.propiedadests.NumeroObjeto = NumeroObjetos
                                    Dim ObjetoSeleccionable As New ObjetoSeleccionable(TextEdit, TextEdit.TabIndex, child.PropiedadesTS)
                                    ObjetosSeleccionables.Add(ObjetoSeleccionable)
                                    Dim beFieldName = CType(TextEdit, FrameworkElement).GetBindingExpression(DevExpress.Xpf.Editors.BaseEdit.EditValueProperty)
                                    If beFieldName IsNot Nothing Then
                                        child.propiedadests.NombreCampo = beFieldName.ParentBinding.Path.Path
                                        Dim MaxLen As Integer
                                        If CType(TextEdit, FrameworkElement).DataContext Is Nothing Then
                                            MaxLen = GetMaxlenght(bdEntidad, NombreTablaBase, beFieldName.ParentBinding.Path.Path)
                                        Else
                                            MaxLen = GetMaxlenght(bdEntidad, CType(TextEdit, FrameworkElement).DataContext.ToString, beFieldName.ParentBinding.Path.Path)
                                        End If
                                        If MaxLen > 0 Then TextEdit.MaxLength = MaxLen
                                    End If
                                    AddHandler CType(TextEdit, FrameworkElement).SourceUpdated, AddressOf _CampoActualizado
                                    AddHandler TextEdit.Validate, AddressOf _ValidarControl
                                    AddHandler TextEdit.GotFocus, AddressOf _ObtieneFoco

                                    TextEdit.InvalidValueBehavior = Configuracion.ComportamientoValidacion
                                ' DateEdit gets a field name but no MaxLength lookup, and its
                                ' handlers are attached whether or not it is bound.
                                Case GetType(Editors.DateEdit)
                                    Dim DateEdit As Editors.DateEdit = child.content
                                    DateEdit.Style = CType(uc.FindResource("tsStyle"), Style)
                                    DateEdit.ValidateOnTextInput = False
                                    NumeroObjetos += 1
                                    child.propiedadests.NumeroObjeto = NumeroObjetos
                                    Dim ObjetoSeleccionable As New ObjetoSeleccionable(DateEdit, DateEdit.TabIndex, child.PropiedadesTS)
                                    ObjetosSeleccionables.Add(ObjetoSeleccionable)
                                    Dim beFieldName = CType(DateEdit, FrameworkElement).GetBindingExpression(DevExpress.Xpf.Editors.BaseEdit.EditValueProperty)
                                    If beFieldName IsNot Nothing Then child.propiedadests.NombreCampo = beFieldName.ParentBinding.Path.Path
                                    AddHandler CType(DateEdit, FrameworkElement).SourceUpdated, AddressOf _CampoActualizado
                                    AddHandler DateEdit.Validate, AddressOf _ValidarControl
                                    AddHandler DateEdit.GotFocus, AddressOf _ObtieneFoco

                                    DateEdit.InvalidValueBehavior = Configuracion.ComportamientoValidacion
                                Case GetType(Editors.ComboBoxEdit)
                                    Dim Combo As Editors.ComboBoxEdit = child.content
                                    Combo.Style = CType(uc.FindResource("tsStylecbe"), Style)
                                    Combo.ValidateOnTextInput = False
                                    NumeroObjetos += 1
                                    child.propiedadests.NumeroObjeto = NumeroObjetos
                                    Dim ObjetoSeleccionable As New ObjetoSeleccionable(Combo, Combo.TabIndex, child.PropiedadesTS)
                                    ObjetosSeleccionables.Add(ObjetoSeleccionable)
                                    Dim beFieldName = CType(Combo, FrameworkElement).GetBindingExpression(DevExpress.Xpf.Editors.BaseEdit.EditValueProperty)
                                    ' As the closing comment says, an unbound ComboBoxEdit gets no
                                    ' handlers; it is still numbered, registered and styled.
                                    If beFieldName IsNot Nothing Then
                                        child.propiedadests.NombreCampo = beFieldName.ParentBinding.Path.Path
                                        Dim MaxLen As Integer
                                        If CType(Combo, FrameworkElement).DataContext Is Nothing Then
                                            MaxLen = GetMaxlenght(bdEntidad, NombreTablaBase, beFieldName.ParentBinding.Path.Path)
                                        Else
                                            MaxLen = GetMaxlenght(bdEntidad, CType(Combo, FrameworkElement).DataContext.ToString, beFieldName.ParentBinding.Path.Path)
                                        End If
                                        If MaxLen > 0 Then Combo.MaxLength = MaxLen
                                        AddHandler CType(Combo, FrameworkElement).SourceUpdated, AddressOf _CampoActualizado
                                        AddHandler Combo.Validate, AddressOf _ValidarControl
                                        AddHandler Combo.GotFocus, AddressOf _ObtieneFoco
                                        Combo.InvalidValueBehavior = Configuracion.ComportamientoValidacion
                                    Else
                                        Debug.Write("este no")
                                    End If ' si no hay campo enlazado no intentamos hacer nada mas
                                Case GetType(DevExpress.Xpf.Grid.LookUp.LookUpEdit)
                                    Dim LookUp As DevExpress.Xpf.Grid.LookUp.LookUpEdit = child.content
                                    LookUp.ValidateOnTextInput = False
                                    LookUp.Style = CType(uc.FindResource("tsStyle"), Style)
                                    NumeroObjetos += 1
                                    child.propiedadests.NumeroObjeto = NumeroObjetos
                                    Dim ObjetoSeleccionable As New ObjetoSeleccionable(LookUp, LookUp.TabIndex, child.PropiedadesTS)
                                    ObjetosSeleccionables.Add(ObjetoSeleccionable)
                                    Dim beFieldName = CType(LookUp, FrameworkElement).GetBindingExpression(DevExpress.Xpf.Editors.BaseEdit.EditValueProperty)
                                    If beFieldName IsNot Nothing Then
                                        child.propiedadests.NombreCampo = beFieldName.ParentBinding.Path.Path
                                        ' For LookUpEdit the length is always looked up against
                                        ' NombreTablaBase, ignoring DataContext, and assigned even
                                        ' when the result is 0.
                                        LookUp.MaxLength = GetMaxlenght(bdEntidad, NombreTablaBase, beFieldName.ParentBinding.Path.Path)
                                        ' A binding with no path leaves NombreCampo empty, so the
                                        ' layout item's Name is used instead, converted by
                                        ' NothingAVacio.
                                        If child.propiedadests.NombreCampo Is Nothing Then child.propiedadests.NombreCampo = NothingAVacio(CType(child, tsLayoutItem).Name)
                                        AddHandler CType(LookUp, FrameworkElement).SourceUpdated, AddressOf _CampoActualizado
                                        AddHandler LookUp.Validate, AddressOf _ValidarControl
                                        AddHandler LookUp.GotFocus, AddressOf _ObtieneFoco
                                        LookUp.InvalidValueBehavior = Configuracion.ComportamientoValidacion
                                    End If
                            End Select
                            ' Every processed item that still has an empty NombreCampo, bound or
                            ' not and of any content type, falls back to the content's Name.
                            If CType(child, tsLayoutItem).PropiedadesTS.NombreCampo = "" Then CType(child, tsLayoutItem).PropiedadesTS.NombreCampo = child.Content.Name
                        End If
                    ElseIf child.GetType Is GetType(tsGridControl) Then
                        Dim tsgc As tsGridControl = CType(child, tsGridControl)
                        ' The grid's delegated command is routed to Seleccionar with an Object
                        ' parameter.
                        tsgc.ComandoDelegado = New DelegateCommand(Of Object)(AddressOf Seleccionar)

                        Lineas.Add(child)
                        ' Grids share the same numbering sequence as editors, so a grid after
                        ' three editors becomes object 4.
                        NumeroObjetos += 1
                        CType(child, tsGridControl).PropiedadesTS.NumeroObjeto = NumeroObjetos
                        Dim ObjetoSeleccionable As New ObjetoSeleccionable(tsgc, tsgc.TabIndex, child.PropiedadesTS)
                        ObjetosSeleccionables.Add(ObjetoSeleccionable)
                        AddHandler tsgc.GotFocus, AddressOf _ObtieneFoco
                        AddHandler tsgc.PreviewKeyDown, AddressOf _tsgc_PreviewkeyDown
                        ' The grid's View is cast to TableView for row validation. If the view is
                        ' another type the cast throws, and the outer Catch ends this level's
                        ' walk.
                        Dim tv As DevExpress.Xpf.Grid.TableView = CType(tsgc.View, DevExpress.Xpf.Grid.TableView)
                        AddHandler tv.ValidateRow, AddressOf _tv_ValidateRow
                        AddHandler tv.InvalidRowException, AddressOf _tv_InvvalidRowException
                        For Each col As DevExpress.Xpf.Grid.GridColumn In tsgc.Columns
                            ' A column without edit settings is given plain TextEditSettings
                            ' first, so it falls into the TextEditSettings case and gets a length
                            ' limit.
                            If col.EditSettings Is Nothing Then col.EditSettings = New DevExpress.Xpf.Editors.Settings.TextEditSettings
                            Dim EditSettingsTypeActual As Type = col.EditSettings.GetType
                            Select Case EditSettingsTypeActual
                                Case GetType(DevExpress.Xpf.Editors.Settings.TextEditSettings)
                                    Dim TextEditSettings As DevExpress.Xpf.Editors.Settings.TextEditSettings = col.EditSettings
                                    ' The grid's own table name is filled from NombreTablaBase
                                    ' only if it is empty. Because this happens on the first text
                                    ' column, later columns reuse it. On Oracle connections it is
                                    ' upper-cased before the lookups.
                                    If tsgc.NombreTablaBase Is Nothing OrElse tsgc.NombreTablaBase.ToString = "" Then
                                        tsgc.NombreTablaBase = NombreTablaBase
                                        If dcn.BasesDatos(NumeroBD).Tipo = norbeno.Enumeraciones.TipoBD.oracle Then
                                            tsgc.NombreTablaBase = tsgc.NombreTablaBase.ToUpper
                                        End If
                                    End If
                                    ' The column's MaxLength is taken from the grid table and the
                                    ' column's FieldName and assigned whatever the lookup returns.
                                    TextEditSettings.MaxLength = GetMaxlenght(bdEntidad, tsgc.NombreTablaBase, col.FieldName)
                                    AddHandler col.SourceUpdated, AddressOf _CampoActualizado
                            End Select
                        Next
                        ' Menu items carry fixed Tag strings such as MI_ELIMINA, MI_EXPORTAR_EXCEL
                        ' and MI_EXPORTAR. The delete caption is built from the grid description,
                        ' for example "Elimina " followed by the Descripcion text.
                        Dim mnuTSGC As New ContextMenu
                        If tsgc.PropiedadesTSGC.PermitirEliminar Then
                            Dim MenuEliminaLinea As New MenuItem
                            MenuEliminaLinea.Tag = "MI_ELIMINA"
                            MenuEliminaLinea.Header = "Elimina " & tsgc.PropiedadesTSGC.Descripcion
                            AddHandler MenuEliminaLinea.Click, AddressOf _EliminaLinea
                            mnuTSGC.Items.Add(MenuEliminaLinea)
                        End If
                        If PermisosConcedidos.Exportar Then
                            Dim MenuExporrtarExcel As New MenuItem
                            MenuExporrtarExcel.Tag = "MI_EXPORTAR_EXCEL"
                            MenuExporrtarExcel.Header = "Exportar a Excel"
                            AddHandler MenuExporrtarExcel.Click, AddressOf _ExportarExcel
                            mnuTSGC.Items.Add(MenuExporrtarExcel)
                            Dim MenuExportar As New MenuItem
                            MenuExportar.Tag = "MI_EXPORTAR"
                            MenuExportar.Header = "Exportar Otros Formatos"
                            AddHandler MenuExportar.Click, AddressOf _Exportar
                            mnuTSGC.Items.Add(MenuExportar)
                        End If
                        ' The menu is attached under the same two conditions that add its items,
                        ' so a grid with neither delete nor export permission gets no context
                        ' menu.
                        If (tsgc.PropiedadesTSGC.PermitirEliminar OrElse PermisosConcedidos.Exportar) Then
                            tsgc.ContextMenu = mnuTSGC
                            AddHandler tsgc.ContextMenu.Opened, AddressOf _tsgc_Opened
                        End If
                        ' The grid keeps the permissions granted to this form as its defaults.
                        tsgc.PropiedadesTSGC.PermisosDefecto = PermisosConcedidos
                    ElseIf child.GetType Is GetType(Controls.RadioButton) AndAlso child.content.GetType IsNot GetType(String) Then
                        ObtieneControlesTS(child.content, ListaControles, ObjetosContenedores, Lineas, NumeroObjetos)
                    ElseIf child.GetType Is GetType(Core.DXTabControl) Then
                        ' Tab controls are recorded in the instance's container list before the
                        ' recursion, which then walks their Items.
                        Me.ObjetosContenedores.Add(child)
                        ObtieneControlesTS(child, ListaControles, ObjetosContenedores, Lineas, NumeroObjetos)
                    ElseIf child.GetType Is GetType(Core.DXTabItem) Then
                        Dim ti As Core.DXTabItem = child
                        ' Only visible tab items with content are walked, so editors on hidden
                        ' tabs are not collected or numbered.
                        If ti.Content IsNot Nothing AndAlso ti.Visibility = Visibility.Visible Then
                            ObtieneControlesTS(child.content, ListaControles, ObjetosContenedores, Lineas, NumeroObjetos)
                        End If
                    Else
                        ' Layout groups are recorded as containers but are still walked like any
                        ' other element.
                        If child.GetType Is GetType(LayoutControl.LayoutGroup) Then Me.ObjetosContenedores.Add(child)
                        ' The guard stops recursion when the parent had no children; in that case
                        ' the child is the parent itself and recursing would loop forever.
                        If ChildrenNumber > 0 Then ObtieneControlesTS(child, ListaControles, ObjetosContenedores, Lineas, NumeroObjetos)
                    End If
                Next
            Catch ex As Exception
                ' An exception shows its message and stack trace, and only this call's loop stops,
                ' because each recursive level has its own Try and the caller continues with its
                ' next child.
                MsgBox(ex.Message & " " & ex.StackTrace, 0, " en obtienecontrolests")
            End Try
        End If
    End Sub

End Class
