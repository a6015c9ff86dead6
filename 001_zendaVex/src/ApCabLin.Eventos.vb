' Event handlers for a header-and-lines data-entry form: per-editor validation, Enter-key
' navigation between selectable controls, deletion of grid lines and of the whole record, and
' Escape handling on a grid's new-item row. The handlers share state through members of the class.
' ObjetoActual is written by _ObtieneFoco and read by the key handler. ErroresValidacion is filled
' by validation and the mandatory checks, cleared by deletes, and read by Eliminar to block a
' delete while a critical error exists. ValidarControles is switched off after a delete and
' switched back on later through the dispatcher.
Imports System.ComponentModel
Imports System.Data.Objects
Imports System.Windows.Threading
Imports DevExpress.Data
Imports DevExpress.Utils.Filtering
Imports DevExpress.XtraEditors.DXErrorProvider
Imports System.Data.Metadata.Edm
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Validation.Native
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Grid.LookUp
Imports DevExpress.Xpf.LayoutControl
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Input

Partial Public Class ApCabLin

#Region " Eventos "

    ''' <summary>
    ''' Runs only at run time and only for TextInput, ValueChanging or LostFocus updates while
    ''' ValidarControles is True. It goes on when errors are already recorded, when the editor is a
    ''' DateEdit or LookUpEdit, or when the new value differs from EditValue, including a change
    ''' between Nothing and a value. The editor is late-bound through sender, so EditValue and
    ''' parent are resolved at run time.
    ''' </summary>
    Private Sub _ValidarControl(ByVal sender As Object, ByVal e As ValidationEventArgs)
        Try
            'No lanza la validación si estamos en Diseño
            If uc IsNot Nothing AndAlso
           (Not DesignerProperties.GetIsInDesignMode(uc) _
           And (e.UpdateSource = UpdateEditorSource.TextInput _
           Or e.UpdateSource = UpdateEditorSource.ValueChanging _
           Or e.UpdateSource = UpdateEditorSource.LostFocus)) Then
                'Siempre que no sea la validación por defecto
                If ValidarControles Then
                    'Si ya hay error o está vacio y antes no tenía valor o el valor es diferente
                    If ErroresValidacion.Count() > 0 OrElse sender.GetType Is GetType(DateEdit) _
                    OrElse (sender.EditValue Is Nothing And e.Value IsNot Nothing) _
                    OrElse (sender.EditValue IsNot Nothing And e.Value Is Nothing) _
                    OrElse sender.GetType Is GetType(LookUpEdit) _
                    OrElse sender.EditValue <> e.Value Then
                        ' msgerror and valor are read after the ValidarControl event is raised, so
                        ' what its handlers leave in them decides the outcome.
                        Dim msgerror As ErrorValidacion = Nothing
                        Dim valor = Nothing
                        'primero miramos el evento para que nos devuelva el valor 
                        RaiseEvent ValidarControl(sender, e, msgerror, valor)
                        If msgerror Is Nothing Then
                            ' Errors are keyed by the NumeroObjeto of the PropiedadesTS on the
                            ' editor's parent layout item, so a value that passes removes the
                            ' error stored earlier for this same control.
                            ErroresValidacion.EliminaError(CType(sender.parent.propiedadests, PropiedadesTS).NumeroObjeto)
                        Else
                            If msgerror.id Is Nothing Then
                                ' An error without an id is given the control's number, so that a
                                ' later passing value can remove it through EliminaError above.
                                msgerror.id = CType(sender.parent.propiedadests, PropiedadesTS).NumeroObjeto
                            End If
                            ErroresValidacion.AgregaError(msgerror, e)
                        End If
                        ' The value checked is the one the handler returned, or else e.Value, with
                        ' Nothing turned into "". Example: a cleared TextEdit with no substitute
                        ' value checks "", and a mandatory field then gets a critical error added.
                        If e.IsValid Then
                            Dim elvalor As Object
                            If valor Is Nothing Then
                                elvalor = e.Value
                                If elvalor Is Nothing Then
                                    elvalor = ""
                                End If
                            Else
                                elvalor = valor
                            End If
                            ' CompruebaObligatorio is only reached when CompruebaUnico returns
                            ' True. Every path here leaves e.IsValid True. The effect that matters
                            ' is the errors the two checks add to ErroresValidacion.
                            If CompruebaUnico(sender.parent, elvalor) Then
                                If Not CompruebaObligatorio(sender.parent, elvalor) Then
                                    e.IsValid = True
                                End If
                            Else
                                e.IsValid = True
                            End If
                        End If

                    End If
                End If
            End If
        Catch ex As Exception
            ' The exception is passed to DelegadoErrorNoControlado when one is set and is also
            ' shown to the user. It is not rethrown, so the editor's own validation flow goes on.
            If DelegadoErrorNoControlado IsNot Nothing Then DelegadoErrorNoControlado.Invoke(Me, ex)
            DXMessageBox.Show(ex.Message, "Error Validando")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the MaxLength facet of a property from the conceptual (CSpace) metadata of the
    ''' context's default container. It returns -1 when the context or a name is missing, when the
    ''' entity set or member is not found, when the facet is absent, or when its value does not
    ''' parse as an integer.
    ''' </summary>
    Public Shared Function GetMaxlenght(oc As ObjectContext, Nombreentity As String, field As String) As Integer
        If oc IsNot Nothing AndAlso Nombreentity <> "" AndAlso Not String.IsNullOrEmpty(field) Then
            ' A namespace-qualified name is cut to its last segment, because the container lookup
            ' below takes the bare entity-set name.
            If Nombreentity.Contains(".") Then
                Nombreentity = Nombreentity.Split({"."c}).Last
            End If
            ' A dotted field path overrides the entity: for "Cliente.Direccion.Calle" the set
            ' looked up is "Direccion" and the member is "Calle".
            If field.Contains(".") Then
                Nombreentity = field.Split({"."c})(field.Split({"."c}).Count - 2)
                field = field.Split({"."c}).Last
            End If
            Dim container As EntityContainer = Nothing
            If oc.MetadataWorkspace.TryGetEntityContainer(oc.DefaultContainerName, DataSpace.CSpace, container) Then
                Dim item As EntitySet = Nothing
                ' The False argument makes the set-name lookup case-sensitive.
                If container.TryGetEntitySetByName(Nombreentity, False, item) Then
                    If item.ElementType.Members.Contains(field) AndAlso
                            item.ElementType.Members(field).TypeUsage.Facets.Contains("MaxLength") Then
                        Dim result = item.ElementType.Members(field).TypeUsage.Facets("MaxLength").Value
                        If result IsNot Nothing Then
                            Dim salida As Integer
                            If Integer.TryParse(result.ToString, salida) Then
                                Return salida
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Handles Enter and Ctrl+Insert/Ctrl+A for the whole form. On a non-grid control, Enter moves
    ''' focus to the next selectable object. On a grid, Ctrl+Enter does that, and a plain Enter
    ''' moves to the next cell.
    ''' </summary>
    Friend Sub ApCabLin_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        Try
            ' Inside a rich-text editor, Enter keeps its own meaning. If nothing has focus,
            ' FocusedElement is Nothing, and the exception is swallowed so the key is still
            ' processed.
            If Keyboard.FocusedElement.GetType.ToString.ToLower.Contains(".richedit.") Then Exit Sub
        Catch ex As Exception

        End Try
        If e.Key = Key.Enter Then
            If ObjetoActual IsNot Nothing AndAlso (ObjetoActual.GetType IsNot GetType(tsGridControl) OrElse Keyboard.Modifiers = ModifierKeys.Control) Then
                Dim numeroobjeto As Integer
                ' Grids always capture Enter. Other controls follow the CapturarEnter setting of
                ' their parent layout item.
                Dim capturaensterenelobjeto As Boolean = True
                If ObjetoActual.GetType Is GetType(tsGridControl) Then
                    numeroobjeto = DirectCast(ObjetoActual, tsGridControl).PropiedadesTS.NumeroObjeto
                Else
                    Dim pr As PropiedadesTS = ObjetoActual.parent.PropiedadesTs
                    numeroobjeto = pr.NumeroObjeto
                    capturaensterenelobjeto = pr.CapturarEnter
                End If
                Dim tmpt As Boolean
                ' While a combo or lookup popup is open, Enter belongs to the popup to pick an
                ' item, so focus does not move.
                Select Case ObjetoActual.GetType
                    Case GetType(ComboBoxEdit)
                        tmpt = Not DirectCast(ObjetoActual, ComboBoxEdit).IsPopupOpen
                    Case GetType(LookUpEdit)
                        tmpt = Not DirectCast(ObjetoActual, LookUpEdit).IsPopupOpen
                    Case Else
                        tmpt = True
                End Select
                If tmpt And capturaensterenelobjeto Then
                    ' The current object must be in ObjetosSeleccionables under its NumeroObjeto,
                    ' or First throws.
                    Dim actual = ObjetosSeleccionables.Where(Function(a) a.Clave = numeroobjeto).First
                    Dim pos As Integer = ObjetosSeleccionables.IndexOf(actual)
                    ' Steps forward cyclically, skipping items without UsualCorreccion. With four
                    ' items, current at index 3, and index 0 not flagged, pos goes 0 and then 1.
                    ' At least one item must be flagged for the loop to end.
                    Do
                        If pos = ObjetosSeleccionables.Count - 1 Then
                            pos = 0
                        Else
                            pos += 1
                        End If
                    Loop While Not ObjetosSeleccionables(pos).PropiedadesTS.UsualCorreccion
                    Dim newdoborothertab = ObjetosSeleccionables(pos).Objeto
                    Dim parentdoborothertab = newdoborothertab.parent
                    ' Walks up the parent chain and selects each visible, unselected DXTabItem, so
                    ' the target is on a displayed tab before it gets focus.
                    While parentdoborothertab IsNot Nothing
                        If parentdoborothertab.GetType Is GetType(DXTabItem) Then
                            Dim theItem = DirectCast(parentdoborothertab, DXTabItem)
                            If theItem.IsSelected = False And DirectCast(theItem, UIElement).Visibility = Visibility.Visible Then
                                theItem.IsSelected = True
                            End If
                            parentdoborothertab = parentdoborothertab.Parent
                        Else
                            parentdoborothertab = parentdoborothertab.PARENT
                        End If
                    End While
                    e.Handled = capturaensterenelobjeto
                    ' Focus is deferred to ContextIdle so the tab switch and layout are done
                    ' before Focus is called.
                    uc.Dispatcher.BeginInvoke(New Action(Sub() newdoborothertab.Focus()), DispatcherPriority.ContextIdle)
                End If
            Else
                ' Reached with a plain Enter on a grid. It is also reached when ObjetoActual is
                ' Nothing, in which case GetType throws and the Try swallows it.
                Try
                    If ObjetoActual.GetType Is GetType(tsGridControl) Then
                        Dim tsgr As tsGridControl = DirectCast(ObjetoActual, tsGridControl)
                        Dim Columna As tsGridColumn = TryCast(tsgr.CurrentColumn, tsGridColumn)
                        ' Columns with CapturarEnter keep Enter for themselves. Any other column,
                        ' or a non-tsGridColumn, moves to the next cell and consumes the key.
                        If Not (Columna IsNot Nothing AndAlso Columna.CapturarEnter) Then
                            tsgr.View.MoveNextCell()
                            e.Handled = True
                        End If
                    End If
                Catch ex As Exception

                End Try
            End If
        ElseIf ObjetoActual IsNot Nothing AndAlso Keyboard.Modifiers = ModifierKeys.Control _
       AndAlso ((e.Key = Key.Insert Or e.Key = Key.A) _
       And ObjetoActual.GetType Is GetType(tsGridControl)) Then
            ' Commits any pending cell edit first, then moves to the grid's new-item row at its
            ' first column to start a new line.
            Dim tsgr As tsGridControl = TryCast(ObjetoActual, tsGridControl)
            tsgr.View.CommitEditing()
            tsgr.View.FocusedRowHandle = GridControl.NewItemRowHandle
            tsgr.CurrentColumn = tsgr.Columns(0)
        End If

    End Sub

    Private Sub _ObtieneFoco(sender As Object, e As RoutedEventArgs)
        ' Records the control that just got focus. The PreviewKeyDown handler navigates from this
        ' object.
        ObjetoActual = sender
    End Sub

    ''' <summary>
    ''' Uses And rather than AndAlso so both checks run on every control, and every error is
    ''' recorded even after the first failure.
    ''' </summary>
    Private Function CompruebaObligatoriosOUnicos() As Boolean
        Try
            Dim result As Boolean = True
            For Each Contro In ControlesTS
                result = result And CompruebaObligatorio(Contro)
                result = result And CompruebaUnico(Contro)
            Next
            Return result
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Checks only items marked Obligatorio. It dispatches on the exact type of the content, so a
    ''' type not listed passes. A supplied valor replaces the editor's EditValue. A failure adds a
    ''' critical error keyed by the item's NumeroObjeto and returns False.
    ''' </summary>
    Private Function CompruebaObligatorio(c As tsLayoutItem, Optional valor As Object = Nothing) As Boolean
        Try
            Dim result As Boolean = True
            If c.PropiedadesTS.Obligatorio Then
                Select Case c.Content.GetType
                    ' No check is made for a CheckEdit, so a mandatory CheckEdit always passes.
                    Case GetType(CheckEdit)

                    Case GetType(ButtonEdit)
                        With DirectCast(c.Content, ButtonEdit)
                            If valor Is Nothing Then valor = .EditValue
                            If valor Is Nothing OrElse valor.ToString = "" Then
                                result = False
                                ErroresValidacion.AgregaError(New ErrorValidacion(c.PropiedadesTS.NumeroObjeto, _
                                                                                  DirectCast(c.Content, ButtonEdit),
                                                                                  "El campo " & c.Label.ToString() & " es obligatorio.",
                                                                                  Nothing, ErrorType.Critical), Nothing)
                            End If
                        End With
                    Case GetType(TextEdit)
                        With DirectCast(c.Content, TextEdit)
                            If valor Is Nothing Then valor = .EditValue
                            If valor Is Nothing OrElse valor.ToString = "" Then
                                result = False
                                ErroresValidacion.AgregaError(New ErrorValidacion(c.PropiedadesTS.NumeroObjeto,
                                                                                  DirectCast(c.Content, TextEdit),
                                                                                  "El campo " & c.Label.ToString() & " es obligatorio.",
                                                                                  Nothing, ErrorType.Critical), Nothing)
                            End If
                        End With
                    Case GetType(DateEdit)
                        With DirectCast(c.Content, DateEdit)
                            If valor Is Nothing Then valor = .EditValue
                            ' For dates only Nothing counts as empty. There is no empty-string
                            ' test as in the text-based editors.
                            If valor Is Nothing Then
                                result = False
                                ErroresValidacion.AgregaError(New ErrorValidacion(c.PropiedadesTS.NumeroObjeto,
                                                                                  DirectCast(c.Content, DateEdit),
                                                                                  "El campo " & c.Label.ToString() & " es obligatorio.",
                                                                                  Nothing, ErrorType.Critical), Nothing)
                            End If
                        End With
                    Case GetType(ComboBoxEdit)
                        With DirectCast(c.Content, ComboBoxEdit)
                            If valor Is Nothing Then valor = .EditValue
                            If valor Is Nothing OrElse valor.ToString = "" Then
                                result = False
                                ErroresValidacion.AgregaError(New ErrorValidacion(c.PropiedadesTS.NumeroObjeto,
                                                                                  DirectCast(c.Content, ComboBoxEdit),
                                                                                  "El campo " & c.Label.ToString() & " es obligatorio.",
                                                                                  Nothing, ErrorType.Critical), Nothing)
                            End If
                        End With
                    Case GetType(LookUpEdit)
                        With DirectCast(c.Content, LookUpEdit)
                            If valor Is Nothing Then valor = .EditValue
                            If valor Is Nothing OrElse valor.ToString = "" Then
                                result = False
                                ErroresValidacion.AgregaError(New ErrorValidacion(c.PropiedadesTS.NumeroObjeto,
                                                                                  DirectCast(c.Content, LookUpEdit),
                                                                                  "El campo " & c.Label.ToString() & " es obligatorio.",
                                                                                  Nothing, ErrorType.Critical), Nothing)
                            End If
                        End With
                End Select
            End If
            Return result
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Context-menu delete of grid lines. The grid is found through the menu's PlacementTarget.
    ''' When the grid's LanzaAntesEliminar returns True, nothing is deleted.
    ''' </summary>
    Private Sub _EliminaLinea(sender As Object, e As RoutedEventArgs)
        Dim menuitem = DirectCast(sender, MenuItem)
        Dim menucontext = DirectCast(menuitem.Parent, ContextMenu)
        Dim tsgr = DirectCast(menucontext.PlacementTarget, tsGridControl)
        Dim tbv = DirectCast(tsgr.View, TableView)
        Try
            If Not tsgr.LanzaAntesEliminar(tsgr) Then
                ' The grid's stored validation errors are dropped, since the lines they refer to
                ' are being removed.
                ErroresValidacion.EliminaError(tsgr.PropiedadesTS.NumeroObjeto)
                If tsgr.SelectionMode = MultiSelectMode.MultipleRow Then
                    tbv.CancelRowEdit()
                    tsgr.BeginDataUpdate()
                    Dim ProblemaAlEliminar As Boolean = False
                    ' Goes from the last selected item to the first, so removals that shrink
                    ' SelectedItems do not shift indexes not yet visited.
                    For t = tsgr.SelectedItems.Count - 1 To 0 Step -1
                        Try
                            bdEntidad.DeleteObject(tsgr.SelectedItems(t))
                        Catch ex As Exception
                            ProblemaAlEliminar = True
                        End Try
                    Next
                    ' If any context delete failed, each selected row is also removed from the
                    ' grid view directly, and errors on rows are ignored.
                    If ProblemaAlEliminar Then
                        For Each linea In tsgr.GetSelectedRowHandles
                            Try
                                tbv.DeleteRow(linea)
                            Catch ex As Exception
                            End Try
                        Next

                    End If
                    tsgr.UnselectAll()
                    tsgr.EndDataUpdate()
                Else
                    Try
                        ' When the current item cannot be deleted from the context, the focused
                        ' row is removed from the view instead.
                        bdEntidad.DeleteObject(tsgr.CurrentItem)
                        tbv.CancelRowEdit()
                    Catch ex As Exception
                        tbv.DeleteRow(tbv.FocusedRowHandle)
                    End Try
                End If
                tsgr.RefreshData()

                ' Raises the grid's own after-delete notification, not the form-level
                ' LanzaDespuesEliminar.
                tsgr.LanzaDespuesEliminar(tsgr)
            End If
        Catch ex As Exception
            If DelegadoErrorNoControlado IsNot Nothing Then DelegadoErrorNoControlado.Invoke(Me, ex)
            DXMessageBox.Show(ex.Message, "Error Eliminando")
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the record bound as DataContext after the user confirms. AntesEliminar handlers may
    ''' set Cancelar and fill problemas. Any critical validation error also cancels the delete. When
    ''' not cancelled, the entity is deleted and saved immediately.
    ''' </summary>
    Public Sub Eliminar(sender As Object, e As ItemClickEventArgs)
        Try
            If DXMessageBox.Show("¿Está seguro de querer eliminar el registro?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                Dim Cancelar = False
                Dim problemas As Hashtable = Nothing
                RaiseEvent AntesEliminar(sender, e, Cancelar, problemas)
                If ErroresValidacion.Count > 0 Then
                    If ErroresValidacion.Errores.Where(Function(ev) ev.Tipo = ErrorType.Critical).Count > 0 Then
                        Cancelar = True
                    End If
                End If
                ' Cancelar set to True means the delete is cancelled, either by the AntesEliminar
                ' handler or by a critical validation error found just above.
                If Not Cancelar Then
                    bdEntidad.DeleteObject(DataContext)
                    ' Contexts that implement ItsObjectContext save through GuardarCambios. Any
                    ' other context uses SaveChanges.
                    If bdEntidad.GetType.GetInterfaces.Contains(GetType(ItsObjectContext)) Then
                        DirectCast(bdEntidad, ItsObjectContext).GuardarCambios()
                    Else
                        bdEntidad.SaveChanges()
                    End If


                    LanzaDespuesEliminar(sender)
                    ' Other open applications are refreshed only in SoloDespuesGuardar mode, with
                    ' a context present, refreshing not disabled, and a document group present.
                    ' DocPanel.Tag is passed as a string.
                    If Configuracion.ModoEventosContextoSavingChanges = ModoContextoSavingChangesEnum.SoloDespuesGuardar AndAlso bdEntidad IsNot Nothing Then
                        If Not DeshabilitarRefrescarOtrasPestañas AndAlso GrupoDocumentos IsNot Nothing Then
                            Comun.RefrescaAplicaciones(GrupoDocumentos.Parent, Nothing, CStr(DocPanel.Tag))
                        End If
                    End If
                Else
                    If problemas IsNot Nothing AndAlso problemas.Count > 0 Then
                        ' Each problem becomes a critical error keyed "Almacenar-" plus its
                        ' Hashtable key, attached to ContenedorCL.
                        Dim idict As IDictionaryEnumerator = problemas.GetEnumerator
                        While idict.MoveNext
                            ErroresValidacion.AgregaError(New ErrorValidacion("Almacenar-" & idict.Key,
                                                                              Me.ContenedorCL, idict.Value,
                                                                              Nothing, ErrorType.Critical), Nothing)
                        End While
                    Else
                        ' A cancel without problems, including one caused by a validation error,
                        ' deletes nothing but still runs the after-delete steps and the refresh.
                        LanzaDespuesEliminar(sender)
                        If Configuracion.ModoEventosContextoSavingChanges = ModoContextoSavingChangesEnum.SoloDespuesGuardar AndAlso bdEntidad IsNot Nothing Then
                            If Not DeshabilitarRefrescarOtrasPestañas AndAlso GrupoDocumentos IsNot Nothing Then
                                Comun.RefrescaAplicaciones(GrupoDocumentos.Parent, Nothing, CStr(DocPanel.Tag))
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            If DelegadoErrorNoControlado IsNot Nothing Then DelegadoErrorNoControlado.Invoke(Me, ex)
            ' The message shown to the user includes the stack trace.
            DXMessageBox.Show(ex.Message & " " & ex.StackTrace, "Error Eliminando")
        End Try
    End Sub

    ''' <summary>
    ''' Raises DespuesEliminar, then either resets the form for a new record or, without permission
    ''' for new records, closes the active dock panel.
    ''' </summary>
    Private Sub LanzaDespuesEliminar(Sender As Object)
        RaiseEvent DespuesEliminar(Sender)
        ' Validation is off while the data context is cleared, so the resulting value changes do
        ' not record errors.
        ValidarControles = False
        If PermisosConcedidos.Nuevos Then
            EstableceDataContext(Nothing, False)
            If Me.IApCL.CampoIndice <> "" Then
                ' Estado becomes Nuevo only when the form has an index field configured.
                Me.Estado = EstadosCablin.Nuevo
            End If
            'Volvemos a cargar la validación de los controles
            uc.Dispatcher.BeginInvoke(New Action(Sub() ValidarControles = True), DispatcherPriority.ContextIdle)
        Else
            ' Without permission to create records, the form has nothing left to show, so its
            ' active dock panel is removed.
            dm.DockController.RemovePanel(Me.dm.ActiveDockItem)
        End If
    End Sub

    ''' <summary>
    ''' Escape on a modified new-item row deletes the pending object from the context and cancels
    ''' the row edit, so the unsaved line does not remain. It does nothing when there is no context.
    ''' </summary>
    Private Sub _tsgc_PreviewkeyDown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Escape Then
            Dim tsgc As tsGridControl = DirectCast(sender, tsGridControl)
            If tsgc.View.IsFocusedRowModified AndAlso tsgc.View.FocusedRowHandle = GridControl.NewItemRowHandle Then
                If bdEntidad IsNot Nothing Then
                    bdEntidad.DeleteObject(tsgc.CurrentItem)
                    tsgc.View.CancelRowEdit()
                    e.Handled = True
                End If
            End If
        End If
    End Sub

#End Region

End Class
