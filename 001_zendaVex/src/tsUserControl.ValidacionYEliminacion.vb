' Validates the control's DevExpress editors and grid rows, and deletes grid lines and whole
' records. Editor validation raises ValidarControl and records the outcome in ErroresValidacion,
' keyed by the NumeroObjeto of the editor's parent. Grid rows are checked against comma-separated
' CamposObligatorios and CamposUnicos lists. A failed row is stored under a
' "TSGC-<object>:<row>:VR" key, and Escape and line deletion clear it with the matching
' "TSGC-<object>:<row>:" prefix. Deletion works on either an ObjectContext or a DbContext held in
' Contexto. Eliminar turns ValidarControles off while it resets the screen, so _ValidarControl
' does nothing during the reset.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports DevExpress.Xpf.Editors
Imports DevExpress.Data
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Ribbon
Imports DevExpress.Xpf.WindowsUI
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Grid.LookUp
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.Xpf.Grid.Native
Imports DevExpress.Xpf.Docking

Partial Public MustInherit Class tsUserControl
    Inherits System.Windows.Controls.UserControl
    ''' <summary>
    ''' Passes a binding update on as CampoActualizado only while a record is being modified or
    ''' created; updates in any other state are dropped.
    ''' </summary>
    Private Sub _CampoActualizado(sender As Object, e As DataTransferEventArgs)
        If Me.Estado = EstadosAplicacion.ModificandoRegistro Or Me.Estado = EstadosAplicacion.Nuevo Then
            RaiseEvent CampoActualizado(sender, e)
        End If
    End Sub
    ''' <summary>
    ''' Sets FuerzaValidacion around a late-bound DoValidate call so that _ValidarControl checks the
    ''' value even if it did not change. The Finally resets the flag even when the call throws, and
    ''' the empty Catch ignores senders that lack DoValidate.
    ''' </summary>
    Public Sub FuerzaValidarControl(Sender As Object)
        Try
            Me.FuerzaValidacion = True
            Sender.DoValidate()
        Catch
        Finally
            Me.FuerzaValidacion = False
        End Try
    End Sub
    Private Sub _ValidarControl(sender As Object, e As ValidationEventArgs)
        Try
            ' Runs only while ValidarControles is on, outside the designer, and when the trigger
            ' is a value change, an owner closing or an owner end-edit.
            If ValidarControles AndAlso Not (Me Is Nothing) AndAlso (DesignerProperties.GetIsInDesignMode(Me) = False And (e.UpdateSource = DevExpress.Xpf.Editors.Validation.Native.UpdateEditorSource.ValueChanged Or e.UpdateSource = DevExpress.Xpf.Editors.Validation.Native.UpdateEditorSource.OwnerClosing Or e.UpdateSource = DevExpress.Xpf.Editors.Validation.Native.UpdateEditorSource.OwnerEndEdit)) Then
                ' Goes on when validation is forced, when the sender is a DateEdit or LookUpEdit,
                ' when exactly one of EditValue and e.Value is Nothing, or when the two differ.
                ' For example, a plain editor holding "A" that receives "A" again, unforced, is
                ' skipped.
                If Not (Me.FuerzaValidacion = False AndAlso Not (sender.GetType Is GetType(DateEdit)) AndAlso Not (sender.EditValue Is Nothing And e.Value IsNot Nothing) AndAlso Not (sender.EditValue IsNot Nothing And e.Value Is Nothing) AndAlso Not sender.GetType Is GetType(LookUpEdit)) OrElse sender.EditValue <> e.Value Then
                    Dim Err As ErrorValidacion = Nothing
                    Dim Valor As Object = Nothing
                    ' Err and Valor start as Nothing and are read back after the event, so they
                    ' carry a handler's error and replacement value.
                    RaiseEvent ValidarControl(sender, e, Err, Valor)
                    If Err Is Nothing Then
                        ' With no error, any earlier entry for this control is removed, so
                        ' correcting a value clears its message.
                        Me.ErroresValidacion.EliminaError(CType(sender.parent.propiedadests, PropiedadesTS).NumeroObjeto)
                    Else
                        ' An error without its own id gets the control's NumeroObjeto, so the next
                        ' clean pass for the same control removes it.
                        If Err.id Is Nothing Then Err.id = CType(sender.parent.propiedadests, PropiedadesTS).NumeroObjeto
                        Me.ErroresValidacion.AgregaError(Err, e)
                    End If
                    If e.IsValid Then
                        Dim Dato As Object
                        ' A replacement value from the handler takes precedence over e.Value. A
                        ' Nothing value is turned into an empty string before the uniqueness and
                        ' mandatory checks.
                        If Valor Is Nothing Then
                            Dato = e.Value
                            If Dato Is Nothing Then Dato = ""
                        Else
                            Dato = Valor
                        End If
                        ' CompruebaObligatorio is consulted only when CompruebaUnico returns True.
                        If CompruebaUnico(sender.parent, Dato) Then
                            If Not CompruebaObligatorio(sender.parent, Dato) Then
                                e.IsValid = True
                            End If
                        Else
                            e.IsValid = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Unexpected errors go to DelegadoErrorNoControlado when one is set and are always
            ' shown in a message box, so no exception leaves the handler.
            If DelegadoErrorNoControlado IsNot Nothing Then DelegadoErrorNoControlado.Invoke(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
    ''' <summary>
    ''' Records the editor that last received focus in ObjetoActual.
    ''' </summary>
    Private Sub _ObtieneFoco(sender As Object, e As RoutedEventArgs)
        ObjetoActual = sender
    End Sub
    Private Sub Seleccionar(Celda As EditGridCellData)
        ' Raises Enlazar with the cell and False, while the Return-key path in
        ' _tsgc_PreviewkeyDown raises it with Nothing and True.
        RaiseEvent Enlazar(Celda, False)
    End Sub
    Private Sub _tsgc_PreviewkeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        ' Escape on the new-item row throws that row away: its validation errors, its object in
        ' the ObjectContext and its pending edit.
        If e.Key = System.Windows.Input.Key.Escape Then
            Dim tsgc As tsGridControl = sender
            If tsgc.View.FocusedRowHandle = DataControlBase.NewItemRowHandle Then
                Dim oc As System.Data.Objects.ObjectContext = TryCast(Me.Contexto, System.Data.Objects.ObjectContext)
                ' The key built here is the start of the ":VR" key that _tv_ValidateRow uses for
                ' the same grid and row.
                If tsgc.View.HasValidationError Then ErroresValidacion.LimpiarErrores("TSGC-" & tsgc.PropiedadesTS.NumeroObjeto.ToString & ":" & tsgc.View.FocusedRowHandle.ToString & ":")
                If Not oc Is Nothing Then
                    Try
                        ' A failed delete is only written to the debug output, and the row edit is
                        ' still cancelled.
                        oc.DeleteObject(tsgc.CurrentItem)
                    Catch er As Exception
                        Debug.WriteLine("aqui")
                    End Try
                End If
                tsgc.View.CancelRowEdit()
                e.Handled = True
            End If
            ' Escape on a row with no changes is also marked handled, so the grid does not act on
            ' it further.
            If tsgc.View.IsFocusedRowModified = False Then
                e.Handled = True
            End If

        End If
        If e.Key = System.Windows.Input.Key.Return Then
            Try
                Dim tsgc As tsGridControl = sender
                ' On a read-only grid with template columns, Return raises Enlazar instead of the
                ' grid's own handling. Because And evaluates both sides, a Nothing CurrentColumn
                ' throws, and the empty Catch then leaves the key unhandled.
                If tsgc.Columns.Any(Function(x) Not x.CellTemplate Is Nothing) And tsgc.View.AllowEditing = False Then
                    If Not tsgc.CurrentItem Is Nothing And Not tsgc.CurrentColumn.CellTemplate Is Nothing Then
                        RaiseEvent Enlazar(Nothing, True)
                        e.Handled = True
                    End If
                End If
            Catch ex As Exception

            End Try

        End If


    End Sub
    ''' <summary>
    ''' Every rule failure below is thrown as an exception. The Catch turns it into a critical row
    ''' error and an ErroresValidacion entry.
    ''' </summary>
    Private Sub _tv_ValidateRow(ByVal sender As Object, ByVal e As DevExpress.Xpf.Grid.GridRowValidationEventArgs)
        Dim tv As TableView = CType(sender, TableView)
        Dim tsgc As tsGridControl = CType(tv.Grid, tsGridControl)
        Dim row As Object = Nothing
        Try
            row = tsgc.GetRow(e.RowHandle)
            If Not tsgc.PropiedadesTSGC.CamposObligatorios Is Nothing AndAlso tsgc.PropiedadesTSGC.CamposObligatorios.ToString <> "" Then
                ' Names are split on commas without trimming. So "Nombre, Precio" looks up a
                ' property called " Precio", finds none, and reports that field as nonexistent.
                Dim CamposObligatorios() As String = tsgc.PropiedadesTSGC.CamposObligatorios.Split(",")
                Dim LibreList As String = ""
                For Each CampoObligatorio As String In CamposObligatorios
                    Dim Valor As Object = Nothing
                    Try
                        ' GetProperty returns Nothing for an unknown name. The resulting
                        ' NullReferenceException is rethrown with a readable message.
                        Valor = row.GetType.GetProperty(CampoObligatorio).GetValue(row, Nothing)
                    Catch ex As NullReferenceException
                        Throw New Exception("El campo " & CampoObligatorio & " no existe y no puede ponerse como obligatorio.")
                    End Try
                    ' Nothing counts as missing, and so does zero in an Integer or Double field.
                    ' Values of other types, including an empty string, pass.
                    If Valor Is Nothing Then
                        ' The column header is used in the message when present, otherwise the
                        ' property name.
                        If tsgc.Columns(CampoObligatorio).Header IsNot Nothing Then
                            LibreList &= ", " & tsgc.Columns(CampoObligatorio).Header
                        Else
                            LibreList &= ", " & CampoObligatorio
                        End If
                    Else
                        If Valor.GetType Is GetType(Integer) Or Valor.GetType Is GetType(Int32) Then
                            If Valor = 0 Then
                                If tsgc.Columns(CampoObligatorio).Header IsNot Nothing Then
                                    LibreList &= ", " & tsgc.Columns(CampoObligatorio).Header
                                Else
                                    LibreList &= ", " & CampoObligatorio
                                End If

                            End If
                        ElseIf Valor.GetType Is GetType(Double) Then
                            If Valor = 0 Then
                                If tsgc.Columns(CampoObligatorio).Header IsNot Nothing Then
                                    LibreList &= ", " & tsgc.Columns(CampoObligatorio).Header
                                Else
                                    LibreList &= ", " & CampoObligatorio
                                End If
                            End If
                        End If
                    End If
                Next
                ' Each missing field adds ", name", so Substring(2) drops the leading separator.
                ' Missing A and B give ", A, B" and the message "Los Campos A, B son
                ' obligatorios.".
                If LibreList <> "" Then
                    Throw New Exception("Los Campos " & LibreList.Substring(2) & " son obligatorios.")
                End If
            End If
            ' Compares this row's value of each unique field against every other row in the list.
            If tsgc.PropiedadesTSGC.CamposUnicos Is Nothing = False AndAlso tsgc.PropiedadesTSGC.CamposUnicos.ToString <> "" Then
                Dim CamposUnicos() As String = tsgc.PropiedadesTSGC.CamposUnicos.Split(",")
                If CamposUnicos.Length > 0 Then
                    row = tsgc.GetRow(e.RowHandle)
                    If Not row Is Nothing Then
                        For Each CampoUnico As String In CamposUnicos
                            Dim i As Integer = 0
                            Dim Valor As Object = Nothing
                            If Not row Is Nothing Then
                                Valor = row.GetType.GetProperty(CampoUnico).GetValue(row, Nothing)
                                ' Walks list indexes from 0 and skips the row being validated. It
                                ' stops at the first index where GetRowByListIndex returns
                                ' Nothing.
                                Do
                                    If tsgc.GetRowHandleByListIndex(i) <> e.RowHandle Then
                                        Dim OtraFila As Object = tsgc.GetRowByListIndex(i)
                                        If Not OtraFila Is Nothing Then
                                            ' Only this row's string is trimmed; the other row's
                                            ' value is compared as stored. "ab " here matches "ab"
                                            ' elsewhere, but "ab" here does not match "ab "
                                            ' elsewhere.
                                            If Valor.GetType = GetType(String) Then Valor = Valor.ToString.Trim
                                            If Valor = OtraFila.GetType.GetProperty(CampoUnico).GetValue(OtraFila, Nothing) Then
                                                Throw New Exception("No se permite valores duplicados en la columna " & tsgc.Columns(CampoUnico).Header)
                                            End If
                                        Else
                                            Exit Do
                                        End If
                                    End If
                                    i += 1
                                Loop
                            End If
                        Next
                    End If
                End If
            End If
            ' On success the row's ":VR" entry is removed, and RellenaErrores runs only if other
            ' errors remain.
            ErroresValidacion.EliminaError("TSGC-" & tsgc.PropiedadesTS.NumeroObjeto.ToString & ":" & e.RowHandle.ToString & ":VR")
            If ErroresValidacion.Count > 0 Then
                ErroresValidacion.RellenaErrores()
            End If
        Catch ex As Exception
            ' This also catches the messages built above. The row is marked invalid and stored
            ' under the same key that Escape and line deletion clear.
            e.IsValid = False
            e.SetError(ex.Message, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
            ErroresValidacion.AgregaError(New ErrorValidacion("TSGC-" & tsgc.PropiedadesTS.NumeroObjeto.ToString & ":" & e.RowHandle.ToString & ":VR", sender, ex.Message, Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), Nothing)
            e.Handled = True
        End Try
    End Sub
    Private Sub _tv_InvvalidRowException(ByVal sender As Object, ByVal e As InvalidRowExceptionEventArgs)
        ' The grid takes no action of its own on an invalid row; the message comes from the error
        ' set in _tv_ValidateRow.
        e.ExceptionMode = ExceptionMode.NoAction
    End Sub
    Private Sub _EliminaLinea(sender As Object, e As RoutedEventArgs)
        ' Finds the grid through MenuItem, then ContextMenu, then PlacementTarget, so this handler
        ' serves menus placed on a tsGridControl.
        Dim mi As MenuItem = CType(sender, MenuItem)
        Dim cm As ContextMenu = CType(mi.Parent, ContextMenu)
        Dim tsgc As tsGridControl = CType(cm.PlacementTarget, tsGridControl)
        Dim tv As TableView = tsgc.View
        ' The ObjectContext path is taken only when the context's direct base type is
        ' ObjectContext. Every other context goes to the DbContext removal.
        If Me.Contexto.GetType.BaseType Is GetType(System.Data.Objects.ObjectContext) Then
            Dim oc As System.Data.Objects.ObjectContext = CType(Me.Contexto, System.Data.Objects.ObjectContext)
            Try
                ' A True result from LanzaAntesEliminar cancels the deletion.
                If tsgc.LanzaAntesEliminar(tsgc) = True Then
                    Exit Sub
                End If
                ' With multiple selection the pending edit is cancelled first, and the deletions
                ' are batched between BeginDataUpdate and EndDataUpdate.
                If tsgc.SelectionMode = MultiSelectMode.MultipleRow Then
                    tv.CancelRowEdit()
                    tsgc.BeginDataUpdate()
                    Dim ErrorNuevos As Boolean = False
                    ' Runs from the last index down, so earlier indexes still point at the same
                    ' items if SelectedItems shrinks as objects are deleted.
                    For i As Integer = tsgc.SelectedItems.Count - 1 To 0 Step -1
                        Try
                            oc.DeleteObject(tsgc.SelectedItems(i))
                        Catch ex As Exception
                            ErrorNuevos = True
                        End Try
                    Next
                    ' If any context delete failed, the selected row handles are also deleted from
                    ' the view; errors on single rows there are ignored.
                    If ErrorNuevos = True Then
                        For Each rlineh As Integer In tsgc.GetSelectedRowHandles
                            Try
                                tv.DeleteRow(rlineh)
                            Catch ex As Exception

                            End Try

                        Next
                    End If
                    tsgc.UnselectAll()
                    tsgc.EndDataUpdate()
                Else
                    Try
                        ' Clears the focused row's errors before deleting. If the context delete
                        ' throws, the row is removed from the view instead.
                        ErroresValidacion.LimpiarErrores("TSGC-" & tsgc.PropiedadesTS.NumeroObjeto.ToString & ":" & tv.FocusedRowHandle.ToString & ":")
                        oc.DeleteObject(tsgc.CurrentItem)
                        tv.CancelRowEdit()
                    Catch ex As Exception
                        tv.DeleteRow(tv.FocusedRowHandle)
                    End Try
                    If ErroresValidacion.Count > 0 Then
                        ErroresValidacion.RellenaErrores()
                    End If
                End If
                ' Refreshes the grid, then raises the after-delete notification through
                ' LanzaDespuesEliminar.
                tsgc.RefreshData()
                tsgc.LanzaDespuesEliminar(tsgc)
            Catch ex As Exception
                If DelegadoErrorNoControlado IsNot Nothing Then DelegadoErrorNoControlado.Invoke(Me, ex)
                DXMessageBox.Show(ex.Message, "Error Eliminando")
            End Try
        Else
            EliminaLineaDbContext(tsgc)
        End If

    End Sub
    Private Sub EliminaLineaDbContext(ByVal tsgc As tsGridControl)
        ' Picks the set by the item's BaseType, so an item whose type derives from Pedido is
        ' removed from the Pedido set. Only the current item is removed, and nothing is saved
        ' here.
        CType(Contexto, System.Data.Entity.DbContext).Set(tsgc.CurrentItem.GetType.BaseType).Remove(tsgc.CurrentItem)
    End Sub
    ''' <summary>
    ''' The delete command. AntesEliminar can cancel, return Valores or set QuitarCheck. With the
    ''' selection grid active and btSeleccionar checked, it deletes the selected items and saves;
    ''' otherwise it deletes the record being modified.
    ''' </summary>
    Public Sub Eliminar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        Try
            Dim Cancelar As Boolean
            Dim Valores As Hashtable = Nothing
            Dim QuitarCheck As Boolean = False
            RaiseEvent AntesEliminar(sender, e, Cancelar, Valores, QuitarCheck)
            ' Any critical validation error cancels the deletion.
            If Me.ErroresValidacion.Count > 0 AndAlso ErroresValidacion.Errores.Where(Function(ev) ev.Tipo = ErrorType.Critical).Count > 0 Then
                Cancelar = True
            End If
            If Cancelar = False And Me.GridSeleccion IsNot Nothing Then
                If Me.GridSeleccion.ElementosSeleccionados IsNot Nothing AndAlso _ContenedorAplicacion.btSeleccionar.IsChecked AndAlso Me.GridSeleccion.ElementosSeleccionados.Any Then
                    ' QuitarCheck skips the confirmation and also skips both delete branches, so
                    ' only RefrescaUC runs.
                    If QuitarCheck = True OrElse DXMessageBox.Show("¿Está seguro de querer eliminar los registros seleccionados?", "Atención", Windows.MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                        Try
                            If QuitarCheck = False AndAlso Me.Contexto.GetType.BaseType Is GetType(System.Data.Objects.ObjectContext) Then
                                Dim InterfaceOC As System.Data.Objects.ObjectContext = CType(Me.Contexto, System.Data.Objects.ObjectContext)
                                For Each Elemento In Me.GridSeleccion.ElementosSeleccionados
                                    CType(Me.Contexto, System.Data.Objects.ObjectContext).DeleteObject(Elemento)
                                Next
                                ' A context that implements ItsObjectContext saves through
                                ' GuardarCambios; otherwise through SaveChanges.
                                If InterfaceOC.GetType.GetInterfaces.Contains(GetType(ItsObjectContext)) Then
                                    CType(InterfaceOC, ItsObjectContext).GuardarCambios()
                                Else
                                    InterfaceOC.SaveChanges()
                                End If
                            ElseIf QuitarCheck = False Then
                                For Each Elemento In Me.GridSeleccion.ElementosSeleccionados
                                    ' On a DbContext each selected item is marked Deleted, then
                                    ' GuardadbContext saves them.
                                    CType(Me.Contexto, System.Data.Entity.DbContext).Entry(Elemento).State = System.Data.EntityState.Deleted
                                Next
                                GuardadbContext()
                            End If
                            Me.RefrescaUC(False, False)
                        Catch ex As Exception
                            If DelegadoErrorNoControlado IsNot Nothing Then DelegadoErrorNoControlado.Invoke(Me, ex)
                            DXMessageBox.Show(ex.Message, "Error Eliminando")
                        End Try
                    End If
                Else
                    DXMessageBox.Show("Primero seleccione los registros a eliminar", "Atención")
                End If
            Else
                ' A single record is deleted only in the ModificandoRegistro state, so a new
                ' unsaved record is never deleted here.
                If Cancelar = False AndAlso Me.Estado = EstadosAplicacion.ModificandoRegistro Then
                    If QuitarCheck = True OrElse DXMessageBox.Show("¿Está seguro de querer eliminar el registro?", "Atención", Windows.MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                        If QuitarCheck = False AndAlso Me.Contexto.GetType.BaseType Is GetType(System.Data.Objects.ObjectContext) Then
                            Dim InterfaceOC As System.Data.Objects.ObjectContext = CType(Me.Contexto, System.Data.Objects.ObjectContext)

                            InterfaceOC.DeleteObject(Me.DataContext)
                            If InterfaceOC.GetType.GetInterfaces.Contains(GetType(ItsObjectContext)) Then
                                CType(InterfaceOC, ItsObjectContext).GuardarCambios()
                            Else
                                InterfaceOC.SaveChanges()
                            End If
                        ElseIf QuitarCheck = False Then
                            CType(Me.Contexto, System.Data.Entity.DbContext).Entry(Me.DataContext).State = System.Data.EntityState.Deleted
                            GuardadbContext()
                        End If
                        RaiseEvent DespuesEliminar(sender)
                        ' Other applications in the document group are refreshed only in
                        ' SoloDespuesGuardar mode with an ObjectContext.
                        If Configuracion.ModoEventosContextoSavingChanges = ModoContextoSavingChangesEnum.SoloDespuesGuardar AndAlso Me.Contexto.GetType.BaseType Is GetType(System.Data.Objects.ObjectContext) Then
                            If Me.GrupoDocumentos IsNot Nothing Then Comun.RefrescaAplicaciones(Me.GrupoDocumentos.Parent, Nothing, Me.docpanel.Tag)
                        End If
                        ' Keeps _ValidarControl idle while the control is reset, and turns it back
                        ' on afterwards.
                        ValidarControles = False
                        ' If creating records is allowed, the control switches to a fresh record;
                        ' otherwise its dock panel is removed.
                        If Me.PermisosConcedidos.Nuevos = True Then
                            Dim EntityKey As String = ""
                            Try
                                ' The key is read late-bound, and any failure leaves it empty. A
                                ' non-empty key sets Estado to Nuevo, which the result of
                                ' EstableceDCPrincipal then replaces.
                                If Me.DataContext.entitykey IsNot Nothing Then EntityKey = Me.DataContext.entitykey.entitykeyvalues(0).key
                            Catch
                            End Try
                            If EntityKey <> "" Then
                                Me.Estado = EstadosAplicacion.Nuevo
                            End If
                            Me.Estado = EstableceDCPrincipal(False, True, False)
                            EstableceTitulo()
                            EstableceFocoPrimerControl()
                        Else
                            If docpanel IsNot Nothing AndAlso ApCabLin.dm IsNot Nothing Then
                                ApCabLin.dm.DockController.RemovePanel(docpanel)
                            End If
                        End If
                        ValidarControles = True
                    End If

                End If
            End If
            ' Each Valores entry becomes a critical error keyed "Almacenar-<key>". These are added
            ' whether or not anything was deleted.
            If Valores IsNot Nothing Then
                For Each valor As Object In Valores
                    Me.ErroresValidacion.AgregaError(New ErrorValidacion("Almacenar-" & valor.Key, Me.ContenedorAplicacion, valor.Value, Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), Nothing)
                Next
            End If
        Catch ex As Exception
            ' Validation, switched off while the screen reloads after a deletion, is on again.
            ValidarControles = True
            If DelegadoErrorNoControlado IsNot Nothing Then DelegadoErrorNoControlado.Invoke(Me, ex)
            ' The message box shows the stack trace along with the message.
            DXMessageBox.Show(ex.Message & " " & ex.StackTrace, "Error")
        End Try
    End Sub
End Class
