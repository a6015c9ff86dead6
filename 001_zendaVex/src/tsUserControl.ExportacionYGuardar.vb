' Handles the grid context menu, the two grid export paths and the save flow of the user control.
' When the grid's context menu opens, its items are enabled according to the current row, the
' grid's export and delete permissions and the application state. One export handler writes the
' grid view to an Excel or CSV file chosen by the user. The other builds a print preview of the
' view inside a new document panel. Guardar commits the grid edits, validates the bound editor and
' the required and unique fields, and raises AntesGuardar. It then persists through either an
' ObjectContext or a DbContext, and returns True when the save was cancelled or failed.
Imports DevExpress.Xpf.Data
Imports DevExpress.XtraReports.UI
Imports System.Windows.Threading
Imports DevExpress.Xpf.Printing
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Xpf.Grid
Imports norbeno.Extensiones

Partial Public MustInherit Class tsUserControl
    Inherits UserControl

    ''' <summary>
    ''' Assumes the menu's PlacementTarget is a tsGridControl. Any exception is swallowed, so a
    ''' different target leaves the items as they were.
    ''' </summary>
    Private Sub _tsgc_Opened(sender As Object, e As RoutedEventArgs)
        Try
            Dim cm As ContextMenu = sender
            Dim tsgc As tsGridControl = cm.PlacementTarget


            Dim fila As Object = tsgc.CurrentItem
            ' With no current row, the item tagged MI_ELIMINA is disabled. Every other item
            ' follows PermitirExportar when it has a value, or else the grid's default export
            ' permission.
            If fila Is Nothing Then
                For Each mi In cm.Items
                    Dim tag = mi.tag
                    If tag = "MI_ELIMINA" Then
                        mi.isenabled = False
                    Else
                        If tsgc.PropiedadesTSGC.PermitirExportar.HasValue Then
                            mi.isenabled = tsgc.PropiedadesTSGC.PermitirExportar.Value
                        Else
                            mi.isenabled = tsgc.PropiedadesTSGC.PermisosDefecto.Exportar
                        End If
                    End If
                Next
            Else
                ' With a row selected, only the MI_ELIMINA item is recalculated; the other items
                ' keep whatever enabled state they already had.
                For Each mi In cm.Items
                    Dim tag = mi.tag
                    If tag = "MI_ELIMINA" Then
                        ' Delete needs PermitirEliminar, plus a Modificable setting that matches
                        ' the state: ModificableEnExistentes needs ModificandoRegistro,
                        ' ModificableEnNuevos needs Nuevo, and Modificable allows any state. For
                        ' example, ModificableEnNuevos while ModificandoRegistro gives False even
                        ' when PermitirEliminar is True.
                        mi.isenabled = (If(Estado = EstadosAplicacion.AplicacionSinIndice, tsgc.PropiedadesTSGC.PermitirEliminar, True) And tsgc.PropiedadesTSGC.PermitirEliminar And
                                ((tsgc.PropiedadesTS.Modificable = TiposModificacion.ModificableEnExistentes And Estado = EstadosAplicacion.ModificandoRegistro) Or
                                ((tsgc.PropiedadesTS.Modificable = TiposModificacion.ModificableEnNuevos And Estado = EstadosAplicacion.Nuevo) Or tsgc.PropiedadesTS.Modificable = TiposModificacion.Modificable)))
                    End If
                Next

            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Spreadsheet export of the grid's current view. It undoes the AllowPrinting = False that
    ''' _Exportar leaves on non-printable columns, so the file includes them.
    ''' </summary>
    Private Sub _ExportarExcel(sender As Object, e As RoutedEventArgs)
        Try
            Dim mi As MenuItem = CType(sender, MenuItem)
            Dim cm As ContextMenu = mi.Parent
            Dim tsgc As tsGridControl = cm.PlacementTarget
            'Volvemos a darles permiso a las columnas para que se puedan exportar
            For Each c As DevExpress.Xpf.Grid.GridColumn In tsgc.Columns
                ' The check is on the exact type, so columns of a class derived from tsGridColumn
                ' are not touched.
                If c.GetType Is GetType(tsGridColumn) Then
                    If Not CType(c, tsGridColumn).Imprimible Then c.AllowPrinting = True
                End If
            Next

            Dim tw As TableView = tsgc.View
            Dim saveFileDialog1 As New Microsoft.Win32.SaveFileDialog()
            saveFileDialog1.FileName = System.IO.Path.GetDirectoryName("Exportacion") + (tsgc.NombreTablaBase.NothingAVacio + " Exportacion.xlsx").Trim
            saveFileDialog1.Filter = "Fichero Excel (*.xls, *.xlsx, *.csv)|*.xls;*.xlsx;*.csv"
            saveFileDialog1.DefaultExt = ".xlsx"
            ' ShowDialog returns a nullable Boolean; only an explicit confirmation continues.
            If saveFileDialog1.ShowDialog Then

                ' The extension the user typed picks the exporter, compared in lower case, so
                ' "DATOS.XLSX" goes to ExportToXlsx.
                Select Case System.IO.Path.GetExtension(saveFileDialog1.FileName).ToLower
                    Case ".xls"
                        tw.ExportToXls(saveFileDialog1.FileName)
                    Case ".xlsx"
                        tw.ExportToXlsx(saveFileDialog1.FileName)
                    Case ".csv"
                        tw.ExportToCsv(saveFileDialog1.FileName)
                End Select
                ' Opens the written file with the program the shell associates with its extension.
                System.Diagnostics.Process.Start(saveFileDialog1.FileName)
            End If
        Catch ex As Exception
            ' The error is passed to the host's delegate when one is set, and is always shown to
            ' the user as well.
            If DelegadoErrorNoControlado IsNot Nothing Then DelegadoErrorNoControlado.Invoke(Me, ex)


            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")

        End Try

    End Sub

    ''' <summary>
    ''' Print-preview export of the grid view. Unlike _ExportarExcel, exceptions before the Try,
    ''' such as a wrong menu target, are not caught here.
    ''' </summary>
    Private Sub _Exportar(sender As Object, e As Windows.RoutedEventArgs)
        Dim mi As MenuItem = CType(sender, MenuItem)
        Dim cm As ContextMenu = mi.Parent
        Dim tsgc As tsGridControl = cm.PlacementTarget

        ' Columns marked as not Imprimible are excluded from printing, and they stay excluded
        ' after this method returns.
        For Each c As DevExpress.Xpf.Grid.GridColumn In tsgc.Columns
            If c.GetType Is GetType(tsGridColumn) Then
                If Not CType(c, tsGridColumn).Imprimible Then c.AllowPrinting = False
            End If
        Next

        ' A True result from LanzaAntesExportar cancels the export without creating any document.
        Dim cancelar As Boolean = tsgc.LanzaAntesExportar(tsgc)
        If cancelar = False Then
            Dim tw As TableView = tsgc.View
            Try

                ' The link prints the TableView on A4 landscape with all four margins at zero.
                Dim p_link As New PrintableControlLink(tw)
                p_link.PaperKind = System.Drawing.Printing.PaperKind.A4
                p_link.Landscape = True
                p_link.Margins.Left = 0
                p_link.Margins.Right = 0
                p_link.Margins.Bottom = 0
                p_link.Margins.Top = 0


                ' The viewer control supplies the header and footer templates from its own
                ' resources and later hosts the preview. The header binds to the grid's
                ' PropiedadesTSGC.
                Dim Vv As New ucVisualizadorInformes
                p_link.PageHeaderTemplate = DirectCast(Vv.Resources("pageHeaderTemplate"), DataTemplate)
                p_link.PageFooterTemplate = DirectCast(Vv.Resources("pageFooterTemplate"), DataTemplate)
                p_link.PageHeaderData = tsgc.PropiedadesTSGC
                ' Keeps the column widths as they are instead of fitting them to the page width.
                tw.PrintAutoWidth = False

                ' The document has to be generated before it is handed to the viewer as its
                ' DocumentSource.
                p_link.CreateDocument()

                Vv.Visualizador.DocumentSource = p_link

                Dim nuevopanel As New DevExpress.Xpf.Docking.DocumentPanel()
                Dim _cabecera As New zendaVex.Controles.TabHeaderPrintInfoControl()
                _cabecera.TabName = "Exportación " & tsgc.PropiedadesTSGC.Descripcion

                nuevopanel.Caption = _cabecera
                nuevopanel.Content = Vv
                ' Closing the panel removes it instead of hiding it, so each export opens a
                ' separate tab that is discarded on close.
                nuevopanel.ClosingBehavior = DevExpress.Xpf.Docking.ClosingBehavior.ImmediatelyRemove

                ' The panel joins the control's document group and is activated through the
                ' DockController of ApCabLin.dm.
                GrupoDocumentos.Add(nuevopanel)
                ApCabLin.dm.DockController.Activate(nuevopanel)


            Catch ex As Exception
                If DelegadoErrorNoControlado IsNot Nothing Then DelegadoErrorNoControlado.Invoke(Me, ex)
                DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error Exportando")
            End Try


        End If
    End Sub

    ''' <summary>
    ''' Pushes a pending edit in the editor that holds ObjetoActual to its binding source, so that
    ''' the save sees the value typed last.
    ''' </summary>
    Public Sub ValidaControlObjetoActual()
        Dim bindobj = ObjetoActual
        Dim be As DevExpress.Xpf.Editors.BaseEdit = Nothing
        ' Walks up from ObjetoActual to the nearest BaseEdit. If that search fails, be stays
        ' Nothing and the method does nothing.
        Try
            be = DevExpress.Xpf.Core.Native.LayoutHelper.FindParentObject(Of DevExpress.Xpf.Editors.BaseEdit)(bindobj)
        Catch ex As Exception

        End Try

        If be IsNot Nothing Then
            Dim t = be.GetType()
            ' Only these exact editor types are handled; CheckEdit and derived editor classes are
            ' left as they are.
            If t = GetType(DevExpress.Xpf.Editors.TextEdit) OrElse t = GetType(DevExpress.Xpf.Editors.PasswordBoxEdit) OrElse t = GetType(DevExpress.Xpf.Editors.ButtonEdit) _
                    OrElse t = GetType(DevExpress.Xpf.Editors.DateEdit) OrElse t = GetType(DevExpress.Xpf.Editors.ComboBoxEdit) OrElse t = GetType(DevExpress.Xpf.Grid.LookUp.LookUpEdit) Then
                Dim bexp = be.GetBindingExpression(DevExpress.Xpf.Editors.BaseEdit.EditValueProperty)
                ' In WaitForValidValue mode, the source is updated only when the editor validates
                ' and the binding is dirty. In any other mode, the source is updated first and
                ' validated afterwards, so an invalid value reaches the source.
                If Configuracion.ComportamientoValidacion = DevExpress.Xpf.Editors.Validation.InvalidValueBehavior.WaitForValidValue Then
                    If be.DoValidate() AndAlso bexp IsNot Nothing AndAlso bexp.IsDirty = True Then
                        bexp.UpdateSource()
                    End If
                Else
                    If bexp IsNot Nothing AndAlso bexp.IsDirty = True Then
                        bexp.UpdateSource()
                    End If
                    be.DoValidate()
                End If

            ElseIf t = GetType(DevExpress.Xpf.Editors.CheckEdit) Then
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the save was cancelled or failed, and False when the data was stored.
    ''' </summary>
    Public Function Guardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, Optional OcultarStoryBoard As Boolean = False, Optional FuerzaCambioEstado As Boolean = True, Optional OpcionGuardado As Integer = 0) As Boolean
        Dim cancelar As Boolean
        Try
            Try
                ' Clears only errors whose key starts with "Almacenar-", which is the prefix this
                ' method uses for the errors it adds.
                Me.ErroresValidacion.LimpiarErrores("Almacenar-")
                ValidaControlObjetoActual()
                If Not cancelar Then
                    ' Every line grid commits its editing first; a validation error in any of them
                    ' cancels the save.
                    For Each tsgc As tsGridControl In Lineas
                        tsgc.View.CommitEditing()
                        If tsgc.View.HasValidationError Then cancelar = True
                    Next
                    ' A False result from the required and unique checks leads to cancelar = True
                    ' in the Else branch below.
                    If Not cancelar AndAlso CompruebaObligatoriosOUnicos() Then
                        Dim errores As Hashtable = Nothing
                        Dim entrada As DictionaryEntry
                        ' errores is read only when the save ends up cancelled; each of its
                        ' entries then becomes a critical error keyed "Almacenar-" plus its key.
                        RaiseEvent AntesGuardar(sender, e, cancelar, errores, OpcionGuardado)
                        If Me.ErroresValidacion.Count > 0 Then
                            ' Any critical error already in ErroresValidacion cancels, including
                            ' errors added by the checks run earlier.
                            If Me.ErroresValidacion.Errores.Where(Function(ev) ev.Tipo = DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical).Count > 0 Then cancelar = True
                        End If
                        If Not cancelar Then
                            ' A new record has to be attached before saving. ObjectContext adds it
                            ' to the set named NombreTablaBase, and DbContext marks its entry as
                            ' Added.
                            If Estado = EstadosAplicacion.Nuevo Then
                                ' Only the direct base type is compared. A context that derives
                                ' from ObjectContext through an intermediate class goes down the
                                ' DbContext path.
                                If Contexto.GetType().BaseType Is GetType(System.Data.Objects.ObjectContext) Then
                                    ContextoOc.AddObject(NombreTablaBase, Me.DataContext)
                                Else
                                    CambiaStatedbContext()
                                End If
                            End If
                            If Contexto.GetType().BaseType Is GetType(System.Data.Objects.ObjectContext) Then
                                Dim oc As System.Data.Objects.ObjectContext = CType(Contexto, System.Data.Objects.ObjectContext)
                                Try
                                    ' Contexts that implement ItsObjectContext save through
                                    ' GuardarCambios instead of calling SaveChanges directly.
                                    If oc.GetType().GetInterfaces().Contains(GetType(ItsObjectContext)) Then
                                        CType(oc, ItsObjectContext).GuardarCambios()
                                    Else
                                        oc.SaveChanges()
                                    End If
                                Catch ex As Exception
                                    ' Handlers of ErrorGuardando are notified before the exception
                                    ' is rethrown. The outer Catch then records it and sets
                                    ' cancelar.
                                    RaiseEvent ErrorGuardando(sender, ex, OpcionGuardado)
                                    Throw New Exception(ex.Message, ex)
                                End Try
                            Else
                                GuardadbContext()
                            End If
                            RaiseEvent DespuesGuardar(sender, e, OpcionGuardado)
                            ' OpcionGuardado = 1 saves without any change of state, lock or
                            ' animation.
                            If FuerzaCambioEstado And Not (OpcionGuardado = 1) Then
                                If Not OcultarStoryBoard Then _ContenedorAplicacion.Dispatcher.BeginInvoke(New Action(Sub() _ContenedorAplicacion.IniciaAnimacion("Datos Guardadados", System.Windows.Media.Colors.Black)), DispatcherPriority.Normal)
                                If ModoSuperUsuario Then _ContenedorAplicacion.Dispatcher.BeginInvoke(New Action(Sub() ContenedorAplicacion.IniciaAnimacionBlink("Modo Super Usuario", System.Windows.Media.Colors.Red)), DispatcherPriority.Normal)
                                ' A new record becomes ModificandoRegistro, and the lock delegate,
                                ' when present, is asked for a lock.
                                If Estado = EstadosAplicacion.Nuevo Then
                                    Estado = EstadosAplicacion.ModificandoRegistro
                                    If _DelegadoBloqueo IsNot Nothing Then BloqueoActivo = _DelegadoBloqueo(Me, True)
                                Else
                                    ' A warning is shown only when CambiarEstado succeeds and the
                                    ' lock exists but was not obtained, with the
                                    ' BLOQUEAR_EN_CAMBIOESTADO type. The warning names the user
                                    ' holding the record.
                                    If CambiarEstado(CType(Estado, EstadosCablin), EstadosCablin.ModificandoRegistro, True) Then
                                        RaiseEvent EstadoCambiado(Estado, EstadosAplicacion.ModificandoRegistro)
                                        If BloqueoActivo IsNot Nothing AndAlso Not BloqueoActivo.HaBloqueado AndAlso BloqueoActivo.Tipobloqueo = tsBloqueo.TipoBloqueoEnum.BLOQUEAR_EN_CAMBIOESTADO Then
                                            Me.EstableceSoloLectura(False)
                                            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
                                            DevExpress.Xpf.Core.DXMessageBox.Show("El registro está abierto por el usuario " & BloqueoActivo.Usuario & " por lo que no podrá modificarlo", "Atención")
                                        End If
                                    End If
                                End If
                                ' The other applications are refreshed with docpanel.Tag as it is
                                ' at this point, before it is updated with the current record id
                                ' below.
                                If Configuracion.ModoEventosContextoSavingChanges = ModoContextoSavingChangesEnum.SoloDespuesGuardar AndAlso Contexto.GetType().BaseType Is GetType(System.Data.Objects.ObjectContext) Then
                                    If GrupoDocumentos IsNot Nothing Then Comun.RefrescaAplicaciones(GrupoDocumentos.Parent, Nothing, CStr(docpanel.Tag))
                                End If
                            End If
                        Else
                            If errores IsNot Nothing Then
                                For Each entrada In errores
                                    Me.ErroresValidacion.AgregaError(New ErrorValidacion(CStr("Almacenar-" & entrada.Key), _ContenedorAplicacion, entrada.Value, Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), Nothing)
                                Next
                            End If
                        End If
                    Else
                        cancelar = True
                    End If
                End If
                ' The title and docpanel.Tag are refreshed on both success and cancellation.
                EstableceTitulo()
                If docpanel IsNot Nothing Then docpanel.Tag = idRegistroAplicacionActual
            Catch ex As Exception
                ' Each inner exception is joined into one message: "A" wrapping "B" wrapping "C"
                ' gives "A -- B -- C".
                If DelegadoErrorNoControlado IsNot Nothing Then DelegadoErrorNoControlado.Invoke(Me, ex)
                cancelar = True
                Dim mensaje As String = ex.Message
                Dim interna As Exception = ex.InnerException
                While interna IsNot Nothing
                    mensaje = mensaje & " -- " & interna.Message
                    interna = interna.InnerException
                End While
                Me.ErroresValidacion.AgregaError(New ErrorValidacion("Almacenar-Excepcion", _ContenedorAplicacion, mensaje, Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), Nothing)
            End Try
        Finally
            ' After a successful save, the buttons follow the permission for the resulting state.
            ' After a cancellation, both buttons are re-enabled and DespuesCancelarGuardar is
            ' raised.
            If Not cancelar Then
                Select Case Estado
                    Case EstadosAplicacion.ModificandoRegistro
                        _ContenedorAplicacion.btGuardar.IsEnabled = PermisosConcedidos.Modificar
                        _ContenedorAplicacion.btGuardarYBuscar.IsEnabled = PermisosConcedidos.Modificar
                    Case EstadosAplicacion.Nuevo
                        _ContenedorAplicacion.btGuardar.IsEnabled = PermisosConcedidos.Nuevos
                        _ContenedorAplicacion.btGuardarYBuscar.IsEnabled = PermisosConcedidos.Nuevos
                End Select
            Else
                _ContenedorAplicacion.btGuardar.IsEnabled = True
                _ContenedorAplicacion.btGuardarYBuscar.IsEnabled = True
                RaiseEvent DespuesCancelarGuardar(sender, e, OpcionGuardado)
            End If
        End Try
        ' The failure animation runs only when the save was cancelled, at least one error is
        ' listed and animations are not hidden.
        If cancelar And Me.ErroresValidacion.Errores.Count > 0 And Not OcultarStoryBoard Then
            _ContenedorAplicacion.Dispatcher.BeginInvoke(New Action(Sub() _ContenedorAplicacion.IniciaAnimacion("Datos no guardadados. Revise los mensajes.", System.Windows.Media.Colors.Red)), DispatcherPriority.Normal)
            If ModoSuperUsuario Then
                If ModoSuperUsuario Then _ContenedorAplicacion.Dispatcher.BeginInvoke(New Action(Sub() ContenedorAplicacion.IniciaAnimacionBlink("Modo Super Usuario", System.Windows.Media.Colors.Red)), DispatcherPriority.Normal)
            End If
        End If
        Return cancelar
    End Function

    ''' <summary>
    ''' Marks the bound object as Added so that the next DbContext save inserts it.
    ''' </summary>
    Private Sub CambiaStatedbContext()
        CType(Contexto, DbContext).Entry(Me.DataContext).State = System.Data.EntityState.Added
    End Sub

    Private Sub GuardadbContext()
        CType(Contexto, DbContext).SaveChanges()
    End Sub

    ''' <summary>
    ''' Runs both checks on every layout item. The non-short-circuit And keeps going after a
    ''' failure, so the error for each field is recorded.
    ''' </summary>
    Private Function CompruebaObligatoriosOUnicos() As Boolean
        Dim correcto As Boolean
        Try
            correcto = True
            For Each c As tsLayoutItem In ControlesTS
                correcto = correcto And CompruebaObligatorio(c, Nothing)
                correcto = correcto And CompruebaUnico(c, Nothing)
            Next
        Catch ex As Exception
            ' Rethrows wrapped with the same message, so Guardar's outer Catch reports it as a
            ' save error.
            Throw New Exception(ex.Message, ex)
        End Try
        Return correcto
    End Function

    ''' <summary>
    ''' Checks only items marked Obligatorio. It uses valor when it is passed and otherwise reads
    ''' the editor's EditValue. Failures are recorded as critical errors keyed by NumeroObjeto.
    ''' </summary>
    Private Function CompruebaObligatorio(c As tsLayoutItem, Optional valor As Object = Nothing) As Boolean
        Dim correcto As Boolean
        Try
            correcto = True
            If c.PropiedadesTS.Obligatorio Then
                Dim t As Type = c.Content.GetType()
                ' A CheckEdit never fails the check, and editor types not listed here pass as
                ' well.
                If t = GetType(DevExpress.Xpf.Editors.CheckEdit) Then
                ElseIf t = GetType(DevExpress.Xpf.Editors.ButtonEdit) Then
                    Dim be As DevExpress.Xpf.Editors.ButtonEdit = CType(c.Content, DevExpress.Xpf.Editors.ButtonEdit)
                    If valor Is Nothing Then valor = be.EditValue
                    If valor Is Nothing OrElse valor.ToString() = "" Then
                        correcto = False
                        Me.ErroresValidacion.AgregaError(New ErrorValidacion(CStr(c.PropiedadesTS.NumeroObjeto), be, "El campo " & c.Label.ToString() & " es obligatorio.", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), Nothing)
                    End If
                ElseIf t = GetType(DevExpress.Xpf.Editors.TextEdit) Then
                    Dim te As DevExpress.Xpf.Editors.TextEdit = CType(c.Content, DevExpress.Xpf.Editors.TextEdit)
                    If valor Is Nothing Then valor = te.EditValue
                    If valor Is Nothing OrElse valor.ToString() = "" Then
                        correcto = False
                        Me.ErroresValidacion.AgregaError(New ErrorValidacion(CStr(c.PropiedadesTS.NumeroObjeto), te, "El campo " & c.Label.ToString() & " es obligatorio.", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), Nothing)
                    End If
                ElseIf t = GetType(DevExpress.Xpf.Editors.DateEdit) Then
                    Dim de As DevExpress.Xpf.Editors.DateEdit = CType(c.Content, DevExpress.Xpf.Editors.DateEdit)
                    If valor Is Nothing Then valor = de.EditValue
                    ' A date counts as missing only when it is Nothing. The other editors also
                    ' treat a value whose text is empty as missing.
                    If valor Is Nothing Then
                        correcto = False
                        Me.ErroresValidacion.AgregaError(New ErrorValidacion(CStr(c.PropiedadesTS.NumeroObjeto), de, "El campo " & c.Label.ToString() & " es obligatorio.", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), Nothing)
                    End If
                ElseIf t = GetType(DevExpress.Xpf.Editors.ComboBoxEdit) Then
                    Dim cbe As DevExpress.Xpf.Editors.ComboBoxEdit = CType(c.Content, DevExpress.Xpf.Editors.ComboBoxEdit)
                    If valor Is Nothing Then valor = cbe.EditValue
                    If valor Is Nothing OrElse valor.ToString() = "" Then
                        correcto = False
                        Me.ErroresValidacion.AgregaError(New ErrorValidacion(CStr(c.PropiedadesTS.NumeroObjeto), cbe, "El campo " & c.Label.ToString() & " es obligatorio.", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), Nothing)
                    End If
                ElseIf t = GetType(DevExpress.Xpf.Grid.LookUp.LookUpEdit) Then
                    Dim lue As DevExpress.Xpf.Grid.LookUp.LookUpEdit = CType(c.Content, DevExpress.Xpf.Grid.LookUp.LookUpEdit)
                    If valor Is Nothing Then valor = lue.EditValue
                    If valor Is Nothing OrElse valor.ToString() = "" Then
                        correcto = False
                        Me.ErroresValidacion.AgregaError(New ErrorValidacion(CStr(c.PropiedadesTS.NumeroObjeto), lue, "El campo " & c.Label.ToString() & " es obligatorio.", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), Nothing)
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
        Return correcto
    End Function


End Class
