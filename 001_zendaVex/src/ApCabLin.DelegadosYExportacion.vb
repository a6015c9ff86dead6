' Extends ApCabLin with the delegate types its events use, the handlers that react when document
' panels are activated or closed, and the grid context-menu actions. When a document panel is
' activated and a refresh is pending, RefrescaUC runs on the owning application; it builds a new
' entity context and reloads the current record by its index property. Template printing and
' custom actions are raised as events, with the connection opened around them when
' AperturaAutomatica is set. Grid context menus enable their delete and export items from the
' current row, the record state and the granted permissions, then export to a chosen file or to a
' print preview in a new tab.
Imports zendaVex.Controles
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.LayoutControl
Imports System.Windows
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports DevExpress.Xpf.Docking
Imports System.Reflection
Imports System.Windows.Controls
Imports System.Windows.Input
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Core.Commands
Imports norbeno.Extensiones.StringExtensions
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Printing
Imports zaldeZo
Imports norbeno.Objetos
Imports norbeno.Datos
Imports DevExpress.Xpf.Editors

Partial Public Class ApCabLin

    Public Delegate Sub ErrorNoControlado(ByVal Aplicacion As ApCabLin, ByVal ex As Exception)
    Public Delegate Sub EnlazarEventHandler(Celda As EditGridCellData, Defecto As Boolean)
    Public Delegate Sub ImprimirPlantillaEventHandler(sender As Object, e As ItemClickEventArgs, idPlantilla As Integer)
    Public Delegate Sub EjecutarAccionEventHandler(sender As Object, e As ItemClickEventArgs, idAccion As Integer)
    Public Delegate Sub Ayuda(Codigo As String)
    ''' <summary>
    ''' Handlers return the layout bytes, and can also pass back a description and an all-users flag
    ''' through the ByRef parameters.
    ''' </summary>
    Public Delegate Function Diseño(bd As Object, Operacion As OperacionDiseñoEnum, CodigoAplicacion As String, ByRef Descripcion As String, ByRef TodosUsuarios As Boolean, DiseñoRejillas As Byte()) As Byte()
    ''' <summary>
    ''' Because Cancelar and MensajesError are ByRef, a handler can stop the save and hand error
    ''' messages back to whoever raised the event.
    ''' </summary>
    Public Delegate Sub AntesGuardarEventHandler(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable)
    Public Delegate Sub AntesEliminarEventHandler(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable)
    Public Delegate Sub DespuesEliminarEventHandler(sender As Object)
    Public Delegate Sub DespuesGuardarEventHandler(sender As Object, e As ItemClickEventArgs, Cancelado As Boolean)
    Public Delegate Sub CampoActualizadoEventHandler(sender As Object, e As System.Windows.Data.DataTransferEventArgs)
    ''' <summary>
    ''' A handler can pass back both a validation error and a replacement value through the ByRef
    ''' parameters.
    ''' </summary>
    Public Delegate Sub ValidarControlEventHandler(sender As Object, e As ValidationEventArgs, ByRef ErrorValidacion As ErrorValidacion, ByRef ValorOriginalCambiado As Object)
    Public Delegate Sub EstadoCambiadoEventHandler(EstadoAnterior As EstadosCablin, EstadoNuevo As EstadosCablin)
    Public Delegate Sub DespuesObtenerControlesTSEventHandler()
    Public Delegate Sub CargadoEventHandler()

    ''' <summary>
    ''' This handler is shared by every instance and finds its ApCabLin through the panel content.
    ''' The type checks are exact, so subclasses of ContenedorCabLin or ContenedorLineas are not refreshed.
    ''' </summary>
    Private Shared Sub dm_DockItemActivated(sender As Object, ea As DevExpress.Xpf.Docking.Base.DockItemActivatedEventArgs) Handles dm.DockItemActivated
        If Not ea.Item Is Nothing AndAlso ea.Item.GetType() Is GetType(DocumentPanel) Then
            Dim dp As DocumentPanel = ea.Item

            Dim content As Object = dp.Content
            If content.GetType Is GetType(ContenedorCabLin) Then
                Dim apNew As ApCabLin = CType(content, ContenedorCabLin).Aplicacion
                ' A pending refresh is skipped while DeshabilitarRefresco is set; RefrescaUC
                ' clears Refrescar itself in its Finally block.
                If apNew.Refrescar And Not apNew.DeshabilitarRefresco Then

                    apNew.RefrescaUC()

                End If
            ElseIf content.GetType Is GetType(ContenedorLineas) Then
                Dim apNew As ApLineas = CType(content, ContenedorLineas).apLinea
                If apNew.Refrescar Then
                    apNew.RefrescaUC()
                End If
                ' The line application does not clear its own flag, so it is reset here on every
                ' activation, whether or not a refresh ran.
                apNew.Refrescar = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Replaces this grid's validation errors with the entries of MensajesError, each key prefixed
    ''' by the grid's object number.
    ''' </summary>
    Public Sub AgregaErroresTSGC(tsgc As tsGridControl,
                                MensajesError As Hashtable,
                                e As DevExpress.Xpf.Editors.ValidationEventArgs)

        Dim er = ErroresValidacion

        ' With NumeroObjeto 3 the prefix is "TSGC-3:". Every key added below starts with this
        ' prefix, for example "TSGC-3:Importe", which lets the previous batch for this grid be
        ' cleared first.
        er.LimpiarErrores("TSGC-" & tsgc.PropiedadesTS.NumeroObjeto.ToString & ":")

        ' Enumerating a Hashtable yields DictionaryEntry items; Key and Value are resolved by late
        ' binding on the Object variable.
        For Each m As Object In MensajesError
            er.AgregaError(New ErrorValidacion("TSGC-" & tsgc.PropiedadesTS.NumeroObjeto.ToString & ":" & m.Key, tsgc, m.Value, Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), e)
        Next


    End Sub
    Private Sub Seleccionar(Celda As EditGridCellData)
        RaiseEvent Enlazar(Celda, False)
    End Sub

    Public Sub LanzaImprimirPlantilla(sender As Object, e As ItemClickEventArgs, idPlantilla As Integer)
        ' The connection is opened only if it is closed, so an already open connection is reused
        ' as it is.
        If AperturaAutomatica AndAlso bdEntidad.Connection.State = ConnectionState.Closed Then
            bdEntidad.Connection.Open()
        End If
        Try

            RaiseEvent ImprimirPlantilla(sender, e, idPlantilla)

        Catch ex As Exception
            Throw
        Finally
            ' Errors while closing are swallowed, so any exception from the event handlers is the
            ' one that reaches the caller.
            Try
                If AperturaAutomatica Then
                    bdEntidad.Connection.Close()
                End If
            Catch ex As Exception
            End Try
        End Try


    End Sub

    Public Sub LanzaEjecutaAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer)
        If AperturaAutomatica AndAlso bdEntidad.Connection.State = ConnectionState.Closed Then
            bdEntidad.Connection.Open()
        End If
        Try

            RaiseEvent EjecutarAccion(sender, e, idAccion)

        Catch ex As Exception
            Throw
        Finally
            Try
                If AperturaAutomatica AndAlso bdEntidad.Connection.State <> ConnectionState.Closed Then
                    bdEntidad.Connection.Close()
                End If
            Catch ex As Exception
            End Try
        End Try


    End Sub

    ''' <summary>
    ''' Reloads the application's data according to Estado; other states do nothing. Whatever
    ''' happens, both refresh flags are cleared at the end.
    ''' </summary>
    Public Sub RefrescaUC(Optional ByVal ForzarCambioEstado As Boolean = False, Optional ByVal BackGround As Boolean = False)
        Try
            Select Case Estado
                Case EstadosCablin.ModificandoRegistro

                    Dim campoIndice As Object = Nothing
                    Dim DC As Object = ContenedorCL.Aplicacion.DataContext

                    Try
                        ' Looks up the index property, named by IApCL.CampoIndice, on the current
                        ' data context. Any failure, such as a missing data context, leaves
                        ' campoIndice as Nothing.
                        campoIndice = DC.GetType.GetProperty(IApCL.CampoIndice)
                    Catch
                    End Try
                    ' A fresh entity context replaces the old one, so the record is reloaded from
                    ' the database rather than from cached entities. The SavingChanges handler is
                    ' attached again only when the configuration uses that event mode.
                    ContenedorCL.Aplicacion.bdEntidad = IApCL.ObtieneContexto(dcn)
                    If Configuracion.ModoEventosContextoSavingChanges = ModoContextoSavingChangesEnum.EventoSavingChanges AndAlso ContenedorCL.Aplicacion.bdEntidad IsNot Nothing Then AddHandler ContenedorCL.Aplicacion.bdEntidad.SavingChanges, AddressOf ContenedorCL.Aplicacion.Contexto_SavingChanges

                    If campoIndice Is Nothing Then
                        EstableceDataContext(Nothing, BackGround)
                    Else
                        ' The key is read from the data context captured before the reload, so the
                        ' same record is loaded again through the new context.
                        EstableceDataContext(campoIndice.GetValue(DC), BackGround)
                    End If


                    If ForzarCambioEstado Then
                        CambiarEstado(EstadosCablin.ModificandoRegistro, EstadosCablin.ModificandoRegistro, True)
                    End If
                    EstableceOrigenDatosAuxiliares(BackGround)
                Case EstadosCablin.Nuevo
                    ' A new record has nothing stored to reload, so only the auxiliary data
                    ' sources are refreshed.
                    EstableceOrigenDatosAuxiliares(BackGround)
                Case EstadosCablin.AplicacionSinIndice
                    EstableceDataContext(Nothing, BackGround)
            End Select

        Catch ex As Exception
            If DelegadoErrorNoControlado IsNot Nothing Then DelegadoErrorNoControlado.Invoke(Me, ex)
            DXMessageBox.Show(ex.Message, "Error Refrescando")
        Finally
            ' Cleared in Finally, so a failed refresh is not repeated on the next activation
            ' unless it is requested again.
            RefrescoSolicitado = False
            Refrescar = False
        End Try

    End Sub

    ''' <summary>
    ''' The menu item's ContextMenu has the grid as its PlacementTarget, and the grid's TableView is
    ''' what gets exported.
    ''' </summary>
    Private Sub _ExportarExcel(sender As Object, e As RoutedEventArgs)
        Dim mi As MenuItem = CType(sender, MenuItem)
        Dim cm As ContextMenu = mi.Parent
        Dim tsgc As tsGridControl = cm.PlacementTarget
        Dim view As TableView = tsgc.View

        Dim sd As New Microsoft.Win32.SaveFileDialog
        ' Trim removes the leading space when the table name adds no text.
        sd.FileName = System.IO.Path.GetDirectoryName("Exportacion") & (tsgc.NombreTablaBase.NothingAVacio & " Exportacion.xlsx").Trim
        sd.Filter = "Fichero Excel (*.xls, *.xlsx, *.csv)|*.xls;*.xlsx;*.csv"
        sd.DefaultExt = ".xlsx"

        If sd.ShowDialog() Then
            ' The extension is lowercased, so "Datos.XLSX" still takes the xlsx branch.
            Select Case System.IO.Path.GetExtension(sd.FileName).ToLower
                Case ".xls"
                    view.ExportToXls(sd.FileName)

                Case ".xlsx"
                    view.ExportToXlsx(sd.FileName)

                Case ".csv"
                    view.ExportToCsv(sd.FileName)

                Case Else
                    ' Nothing was written, so there is no file to open.
                    Exit Sub
            End Select

            ' Opens the written file with the application Windows associates with its extension.
            Process.Start(sd.FileName)
        End If

    End Sub

    ''' <summary>
    ''' Shows the grid as a printable preview in a new document tab instead of writing a file.
    ''' </summary>
    Private Sub _Exportar(sender As Object, e As RoutedEventArgs)
        Dim mi As MenuItem = CType(sender, MenuItem)
        Dim cm As ContextMenu = mi.Parent
        Dim tsgc As tsGridControl = cm.PlacementTarget
        Dim view As TableView = tsgc.View

        Try
            Dim DocumentPreview As New DocumentPreview
            Dim preview As LinkPreviewModel = CreateLinkPreviewModel(view)
            ' The grid is printed on A4 landscape paper.
            preview.Link.PaperKind = System.Drawing.Printing.PaperKind.A4Rotated
            DocumentPreview.Model = preview

            Dim infoControl As New zendaVex.Controles.TabHeaderPrintInfoControl() With {.TabName = "Exportación " & tsgc.PropiedadesTSGC.Descripcion, .LinkPreviewModel = preview}
            Dim document As New DevExpress.Xpf.Docking.DocumentPanel
            document.Caption = infoControl
            document.Content = DocumentPreview
            ' The panel is removed from the layout as soon as it is closed.
            document.ClosingBehavior = DevExpress.Xpf.Docking.ClosingBehavior.ImmediatelyRemove

            GrupoDocumentos.Add(document)
            ' Activa la pestaña del documento.
            dm.DockController.Activate(document)
            ' The pages are built after the tab is activated, with true requesting background
            ' building.
            preview.Link.CreateDocument(True)

        Catch ex As Exception
            If DelegadoErrorNoControlado IsNot Nothing Then DelegadoErrorNoControlado.Invoke(Me, ex)
            DXMessageBox.Show(ex.Message, "Error Exportando")
        End Try

    End Sub

    Public Shared Function CreateLinkPreviewModel(ByVal printableControl As IPrintableControl) As LinkPreviewModel
        Dim link As New PrintableControlLink(printableControl)
        Return New LinkPreviewModel(link)
    End Function

    ''' <summary>
    ''' Sets the enabled state of context-menu items by their Tag before the menu shows. Any
    ''' exception is swallowed and the items keep their previous state.
    ''' </summary>
    Private Sub _tsgc_Opened(sender As Object, e As RoutedEventArgs)
        Try
            Dim item = CType(CType(sender, ContextMenu).PlacementTarget, tsGridControl).CurrentItem
            If item Is Nothing Then
                For Each m As Object In CType(sender, ContextMenu).Items
                    Select Case ObjetoNothingAVacio(m.tag)
                        Case "MI_ELIMINA"
                            ' With no current row there is nothing to delete, but export still
                            ' follows the permission.
                            m.isenabled = False
                        Case "MI_EXPORTAR", "MI_EXPORTAR_EXCEL"
                            m.isenabled = PermisosConcedidos.Exportar
                    End Select
                Next
            Else

                For Each m As Object In CType(sender, ContextMenu).Items
                    If Not m.tag Is Nothing Then
                        Select Case ObjetoNothingAVacio(m.tag)
                            Case "MI_ELIMINA"
                                Dim tsgc1 As tsGridControl = CType(CType(sender, ContextMenu).PlacementTarget, tsGridControl)
                                ' Deleting needs PermitirEliminar, and the grid's modification
                                ' mode must match the record state. For example, a grid set to
                                ' ModificableEnNuevos while Estado is ModificandoRegistro gets a
                                ' disabled delete item; Modificable allows it in any state.
                                m.isenabled = tsgc1.PropiedadesTSGC.PermitirEliminar And
                                            ((tsgc1.PropiedadesTS.Modificable = TiposModificacion.ModificableEnExistentes And Estado = EstadosCablin.ModificandoRegistro) Or
                                            (tsgc1.PropiedadesTS.Modificable = TiposModificacion.ModificableEnNuevos And Estado = EstadosCablin.Nuevo) Or
                                            tsgc1.PropiedadesTS.Modificable = TiposModificacion.Modificable)


                            Case "MI_EXPORTAR", "MI_EXPORTAR_EXCEL"
                                m.isenabled = PermisosConcedidos.Exportar
                        End Select
                    End If

                Next

            End If

        Catch er As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Se ejecuta cuando se cierra la ventana
    ''' </summary>
    Private Shared Sub dm_DockItemClosed(sender As Object, e As DevExpress.Xpf.Docking.Base.DockItemClosedEventArgs) Handles dm.DockItemClosed
        ' Only report-viewer panels, identified by their Tag, have their report and preview model
        ' disposed here; any error during disposal is ignored.
        If e.Item.Tag = "visualizadorinformes" Then
            Try


                Dim uc = CType(CType(e.Item, DocumentPanel).Content, ucVisualizadorInformes)
                Dim pm = CType(uc.Visualizador.Model, tsXtraReportPreviewModel)

                pm.Report.Dispose()
                pm.Dispose()
            Catch ex As Exception

            End Try
        End If


    End Sub

End Class
