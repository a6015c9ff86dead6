' Hosts a line-editing user control inside a WPF container and wires its toolbar buttons and grid
' context menu to an ApLineas object. The constructor places the control, links apLinea and this
' container to each other, raises apLinea's loaded event, and adds export menu items when
' permission allows. Button handlers forward to apLinea, export the grid to a spreadsheet or a
' print-preview tab, invert row selection, or capture a screenshot. Grid layouts are collected
' from tsGridControl children, serialized as UTF-16 text, and handed to apLinea.DelegadoDiseño to
' save, save as, reopen or restore.
Imports System.Data.Objects.DataClasses
Imports System.IO
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Win32
Imports DevExpress.Data.Extensions
Imports DevExpress.Utils
Imports DevExpress.Utils.Serializing
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Printing
Imports DevExpress.Xpf.Ribbon
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UserDesigner
Imports norbeno

Partial Public Class ContenedorLineas

    ''' <summary>
    ''' Set by the second constructor, which also stores this container in apLinea.ContenedorL;
    ''' every handler reaches the grid, the context and the delegates through it.
    ''' </summary>
    Public apLinea As ApLineas
    ''' <summary>
    ''' Passed unchanged to DelegadoDiseño, together with _TodosUsuariosDiseño, on every layout
    ''' operation in this class.
    ''' </summary>
    Private _DescripcionDiseño As String
    Private _TodosUsuariosDiseño As Boolean
    Public Property t As Task

    Public Delegate Sub AntesDeGuardarEventHandler(sender As Object, e As ItemClickEventArgs)
    Public Event CargaAplicacion(sender As Object, e As RoutedEventArgs)
    Public Event AntesDeGuardar As AntesDeGuardarEventHandler
    Public Delegate Sub DespuesDeGuardarEventHandler(sender As Object, e As ItemClickEventArgs)
    Public Event DespuesDeGuardar As DespuesDeGuardarEventHandler

    ''' <summary>
    ''' Builds only the XAML tree; no control is hosted and apLinea is not assigned.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Public Sub New(apLinea As ApLineas, uc As UserControl)
        ' In design mode the constructor returns before InitializeComponent, so nothing is hosted
        ' or linked.
        If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
            Exit Sub
        End If
        Me.InitializeComponent()
        contenido.Children.Add(uc)
        Me.apLinea = apLinea
        ' The back-reference is set before LanzaEventoCargado so that handlers of that event can
        ' already reach this container.
        apLinea.ContenedorL = Me
        apLinea.LanzaEventoCargado()

        ' The two items find their grid through the menu's PlacementTarget, so the same handlers
        ' serve whichever grid this menu is attached to.
        If apLinea.PermisosConcedidos.Exportar Then
            ' Añadir menu contextual exportar
            Dim cm = New ContextMenu()
            Dim mienu = New MenuItem()
            mienu.Tag = "MI_EXPORTAR_EXCEL"
            mienu.Header = "Exportar a Excel"
            AddHandler mienu.Click, AddressOf _ExportarExcel
            cm.Items.Add(mienu)
            Dim miexp = New MenuItem()
            miexp.Tag = "MI_EXPORTAR"
            miexp.Header = "Exportar Otros Formatos"
            AddHandler miexp.Click, AddressOf _Exportar
            cm.Items.Add(miexp)
            Me.apLinea.Rejilla.ContextMenu = cm
        End If
    End Sub

#Region "**** BOTONES DE LA BARRA ***"

    ''' <summary>
    ''' Walks sender to its parent ContextMenu, then to PlacementTarget, to reach the grid that was
    ''' right-clicked; the casts assume the menu built in the constructor.
    ''' </summary>
    Private Sub _ExportarExcel(sender As Object, e As RoutedEventArgs)
        Dim menuItem As MenuItem = CType(sender, MenuItem)
        Dim cm As ContextMenu = menuItem.Parent
        Dim grid As tsGridControl = cm.PlacementTarget
        Dim treeList As TableView = grid.View

        Dim saveFileDialog As New SaveFileDialog()
        ' Suggested name: when NombreTablaBase is "Clientes", the result is "Clientes
        ' Exportacion.xlsx"; Trim drops the leading space when the table name gives no text.
        saveFileDialog.FileName = Path.GetDirectoryName("Exportacion") + (grid.NombreTablaBase.NothingAVacio + " Exportacion.xlsx").Trim
        saveFileDialog.Filter = "Fichero Excel (*.xls, *.xlsx, *.csv)|*.xls;*.xlsx;*.csv"
        saveFileDialog.DefaultExt = ".xlsx"
        If saveFileDialog.ShowDialog() Then
            ' The extension chosen in the dialog selects the writer, ignoring case, so "Datos.CSV"
            ' gives ".csv" and goes to ExportToCsv.
            Select Case Path.GetExtension(saveFileDialog.FileName).ToLower()
                Case ".xls" : treeList.ExportToXls(saveFileDialog.FileName)
                Case ".xlsx" : treeList.ExportToXlsx(saveFileDialog.FileName)
                Case ".csv" : treeList.ExportToCsv(saveFileDialog.FileName)
                Case Else : Exit Sub ' Nothing was written, so there is no file to open.
            End Select
            ' Opens the written file with the application the shell associates with its extension.
            Process.Start(saveFileDialog.FileName)
        End If
    End Sub
    ''' <summary>
    ''' Writes no file; instead it builds a print preview of the right-clicked grid in a new docked
    ''' tab.
    ''' </summary>
    Private Sub _Exportar(ByVal sender As Object, ByVal e As RoutedEventArgs)

        ' Obtener rejilla
        Dim menuItem As MenuItem = CType(sender, MenuItem)
        Dim cm As ContextMenu = menuItem.Parent
        Dim grid As tsGridControl = cm.PlacementTarget
        Dim rejilla As TableView = grid.View

        Try
            'Crear ventana de documento
            Dim documentPreview As DocumentPreview = New DocumentPreview()
            Dim linkPreviewModel1 As LinkPreviewModel = CreateLinkPreviewModel(rejilla)
            ' Landscape A4, so wide grids keep more columns on each page.
            linkPreviewModel1.Link.PaperKind = System.Drawing.Printing.PaperKind.A4Rotated
            documentPreview.Model = linkPreviewModel1

            Dim tabHeader As New Controles.TabHeaderPrintInfoControl With {.TabName = "Exportación " & grid.PropiedadesTSGC.Descripcion, .LinkPreviewModel = linkPreviewModel1}
            ' ImmediatelyRemove discards the panel and its preview when the tab is closed.
            Dim documento = New DevExpress.Xpf.Docking.DocumentPanel With {.Caption = tabHeader, .Content = documentPreview, .ClosingBehavior = DevExpress.Xpf.Docking.ClosingBehavior.ImmediatelyRemove}
            apLinea.GrupoDocumentos.Add(documento)
            ' The tab goes into apLinea's document group and is activated through the shared
            ' ApCabLin.dm dock manager.
            ApCabLin.dm.DockController.Activate(documento)

            ' Pages are generated in the background after the tab is already visible.
            linkPreviewModel1.Link.CreateDocument(True)

        Catch ex As Exception
            ' The error delegate is optional, but the message box is shown in either case.
            If apLinea.DelegadoErrorNoControlado IsNot Nothing Then apLinea.DelegadoErrorNoControlado.Invoke(apLinea, ex)
            DXMessageBox.Show(ex.Message, "Error Exportando")
        End Try

    End Sub
    Private Sub BotonNuevo(sender As Object, e As ItemClickEventArgs) Handles btNuevo.ItemClick
        apLinea.IApLin.Nuevo()
    End Sub

    Private Sub BotonEliminar(sender As Object, e As ItemClickEventArgs) Handles btEliminar.ItemClick
        apLinea.Eliminar()
    End Sub

    Private Sub btSeleccionar_CheckedChanged(sender As Object, e As ItemClickEventArgs)
        ' Passes the button's new checked state so apLinea can enable or disable selection.
        apLinea.SeleccionarHabilitadoCambiado(btSeleccionar.IsChecked)
    End Sub

    ''' <summary>
    ''' Inverts the selection of every data row. Each row is read by the property named in
    ''' CampoIndice, flipped against ElementosSeleccionados, and written to the
    ''' "zendavex_seleccionar" column. ItemsSource is tried as an IQueryable of EntityObject, then
    ''' as a List, and finally through late binding.
    ''' </summary>
    Public Sub btInvertir_ItemClick(sender As Object, e As ItemClickEventArgs)

        ' Optimizar https://www.devexpress.com/Support/Center/Question/Details/Q576292
        Dim id As Integer
        Try

            Dim ln As IQueryable(Of EntityObject)

            Dim li As List(Of EntityObject) = Nothing

            ' First attempt: treat ItemsSource as an entity query and materialize it; an
            ' InvalidCastException moves on to the List cast, and if that also fails the
            ' late-bound loop does the whole job and leaves li Nothing, so the later loop is
            ' skipped.
            Try
                ln = apLinea.Rejilla.ItemsSource
                li = ln.ToList()
            Catch ex As InvalidCastException

                Try
                    li = apLinea.Rejilla.ItemsSource
                Catch ex2 As Exception

                    Dim ll As Object = apLinea.Rejilla.ItemsSource
                    For i = 0 To ll.Count - 1
                        ' Late binding: the key is read by reflection from the property named in
                        ' CampoIndice on each item.
                        id = ll(i).GetType.GetProperty(apLinea.CampoIndice).GetValue(ll(i))

                        Dim bseleccionado As Boolean = Not (apLinea.ElementosSeleccionados.GetIsSelected(id))

                        ' Quitar / poner selecciones que hubiese
                        Dim r As Integer = apLinea.Rejilla.GetRowHandleByListIndex(i)
                        ' Or evaluates both calls; the cell is written only when the row level is
                        ' 0 or IsGroupRowExpanded is true for that handle, and other rows keep
                        ' their value.
                        If apLinea.Rejilla.IsGroupRowExpanded(r) Or apLinea.Rejilla.GetRowLevelByRowHandle(r) = 0 Then
                            apLinea.Rejilla.SetCellValue(r, "zendavex_seleccionar", bseleccionado)
                        End If

                    Next

                End Try


            End Try

            If Not IsNothing(li) Then
                For i = 0 To li.Count - 1
                    id = li.Item(i).GetType.GetProperty(apLinea.CampoIndice).GetValue(li.Item(i))

                    Dim bseleccionado As Boolean = Not (apLinea.ElementosSeleccionados.GetIsSelected(id))

                    ' Quitar / poner selecciones que hubiese
                    Dim r As Integer = apLinea.Rejilla.GetRowHandleByListIndex(i)
                    If apLinea.Rejilla.IsGroupRowExpanded(r) Or apLinea.Rejilla.GetRowLevelByRowHandle(r) = 0 Then
                        apLinea.Rejilla.SetCellValue(r, "zendavex_seleccionar", bseleccionado)
                    End If


                Next
            End If

            ' Refreshes once after all the cell writes, not once per row.
            apLinea.Rejilla.RefreshData()
        Catch ex As Exception
            ' A failed inversion is reported and raises no invert event.
            If apLinea.DelegadoErrorNoControlado IsNot Nothing Then apLinea.DelegadoErrorNoControlado.Invoke(apLinea, ex)
            DXMessageBox.Show(ex.Message, "Error Invirtiendo")
            Exit Sub
        End Try
        ' Listeners run after the grid has been refreshed with the inverted values.
        apLinea.LanzaEventoInvertirSeleccion()

    End Sub

    ''' <summary>
    ''' Same preview flow as _Exportar, but for apLinea's main grid, titled with apLinea.Titulo and
    ''' without error handling.
    ''' </summary>
    Private Sub btImprimirListado_ItemClick(sender As Object, e As ItemClickEventArgs)

        ' Create a preview for the report.

        Dim preview As DocumentPreview = New DocumentPreview()

        Dim linkPreviewModel1 As LinkPreviewModel = CreateLinkPreviewModel(apLinea.Rejilla.View)
        preview.Model = linkPreviewModel1

        Dim tabHeader As New Controles.TabHeaderPrintInfoControl With {.TabName = "Listado de " + apLinea.Titulo, .LinkPreviewModel = linkPreviewModel1}
        Dim documento = New DevExpress.Xpf.Docking.DocumentPanel With {.Caption = tabHeader, .Content = preview, .ClosingBehavior = DevExpress.Xpf.Docking.ClosingBehavior.ImmediatelyRemove}

        apLinea.GrupoDocumentos.Add(documento)

        ApCabLin.dm.DockController.Activate(documento)


        ' We need to generate the report's pages before binding to collection for thumbnails.
        ' However, we optimize this operation by using CreateDocument method to execute it in a background thread.
        linkPreviewModel1.Link.CreateDocument(True)

    End Sub

    ''' <summary>
    ''' Shared helper used by both preview paths: wraps any printable control in a
    ''' PrintableControlLink and a preview model.
    ''' </summary>
    Public Shared Function CreateLinkPreviewModel(printableControl As IPrintableControl) As LinkPreviewModel
        Dim printableControlLink As PrintableControlLink = New PrintableControlLink(printableControl)
        Return New LinkPreviewModel(printableControlLink)
    End Function

    Private Sub btImprimirPlantilla_ItemClick(sender As Object, e As ItemClickEventArgs)
        ' The selected template id; an empty EditValue converts to 0 through CType.
        Dim i As Integer = CType(bePlantilla.EditValue, Integer)
        apLinea.LanzaImprimirPlantilla(sender, e, i)
    End Sub

    Private Sub btAcciones_ItemClick(sender As Object, e As ItemClickEventArgs)
        Dim i As Integer = CType(beAcciones.EditValue, Integer)
        apLinea.LanzaEjecutarAccion(sender, e, i)
    End Sub

    Private Sub btActualizar_ItemClick(sender As Object, e As ItemClickEventArgs)
        apLinea.RefrescaUC(False, True)
    End Sub

    Private Sub ContenedorLineas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Closes any splash screen still open once the container has loaded.
        If DXSplashScreen.IsActive Then
            DXSplashScreen.Close()
        End If
    End Sub

    Private Sub ContenedorLineas_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        ' Closes the context's connection when the view unloads; any failure is swallowed so
        ' unloading carries on.
        Try
            If Not apLinea.Contexto Is Nothing Then
                If apLinea.Contexto.Connection.State <> ConnectionState.Closed Then
                    apLinea.Contexto.Connection.Close()
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub btAyuda_ItemClick(sender As Object, e As ItemClickEventArgs)
        ' The help delegate is keyed by the full type name of the hosted control.
        apLinea.DelegadoAyuda.Invoke(apLinea.uc.GetType.ToString)
    End Sub

    Private Sub btDiseño_ItemClick(sender As Object, e As ItemClickEventArgs)
        Try
            ' Takes a snapshot of the current layouts and sends it with the GUARDAR operation.
            Dim buffer = ObtieneDiseñoActual()
            apLinea.DelegadoDiseño.Invoke(apLinea.Contexto, OperacionDiseñoEnum.GUARDAR, apLinea.uc.GetType.ToString, _DescripcionDiseño, _TodosUsuariosDiseño, buffer)
        Catch ex As Exception
            If apLinea.DelegadoErrorNoControlado IsNot Nothing Then
                apLinea.DelegadoErrorNoControlado.Invoke(apLinea, ex)
            End If

            DXMessageBox.Show(ex.Message, "Error btDiseño_Itemclick")
        End Try
    End Sub
    ''' <summary>
    ''' Collects the layouts of the tsGridControl children into one DiseñoRejillas, one entry per
    ''' grid keyed by its name, and returns it as UTF-16 bytes of the serialized text.
    ''' </summary>
    Friend Function ObtieneDiseñoActual() As Byte()
        Dim diseños As New DiseñoRejillas()
        Dim i As Integer

        Dim lcr As List(Of tsGridControl) = Nothing
        ' lcr starts as Nothing and is filled by ObtieneHijosDeTipo with the grids found.
        modExtensiones.ObtieneHijosDeTipo(Me.ApLineas, lcr)

        For Each rejilla In lcr
            ' The counter counts every grid, named or not, so an unnamed third grid becomes
            ' "tsRejilla-3"; restoring matches by name, so it relies on the same discovery order.
            i += 1
            If rejilla.Name = "" Then
                rejilla.Name = "tsRejilla-" & i.ToString()
            End If
            ' Every entry is written with the fixed version "1".
            Dim diseño As New DiseñoRejilla With {.Nombre = rejilla.Name, .Version = "1"}
            Dim m = New MemoryStream
            rejilla.SaveLayoutToStream(m)
            diseño.Diseño = m.ToArray
            diseños.Rejillas.Add(diseño)
        Next

        Dim buffer = Encoding.Unicode.GetBytes(norbeno.Utilidades.Serializar(diseños))
        Return buffer
    End Function

    Private Sub btRestaurarDiseño_ItemClick(sender As Object, e As ItemClickEventArgs)

        ' Without an original layout there is nothing to restore.
        If apLinea.DiseñoOriginal Is Nothing Then Exit Sub

        Try
            Dim diseños As New DiseñoRejillas()
            ' Decodes with the same UTF-16 encoding that ObtieneDiseñoActual uses.
            diseños = norbeno.Utilidades.deserializar(Encoding.Unicode.GetString(apLinea.DiseñoOriginal), diseños.GetType)

            Dim i As Integer

            Dim lcr As List(Of tsGridControl) = Nothing
            modExtensiones.ObtieneHijosDeTipo(Me.ApLineas, lcr)

            For Each rejilla In lcr
                i += 1
                If rejilla.Name = "" Then
                    rejilla.Name = "tsRejilla-" & i.ToString()
                End If
                Try
                    ' Grids without a matching entry keep their current layout; a failure on one
                    ' grid only goes to debug output, so the rest are still restored.
                    If diseños.Rejillas.Any(Function(x) x.Nombre = rejilla.Name) Then
                        Dim diseñoR = diseños.Rejillas.Where(Function(x) x.Nombre = rejilla.Name).First()
                        rejilla.RestoreLayoutFromStream(New MemoryStream(diseñoR.Diseño))
                    End If
                Catch ex As Exception
                    Debug.Write("Error DelegadoDiseño Rejilla")
                End Try


            Next

            ' The restored set is serialized again and reported with RESTAURAR_ORIGINAL.
            Dim buffer = System.Text.Encoding.Unicode.GetBytes(norbeno.Utilidades.Serializar(diseños))
            apLinea.DelegadoDiseño.Invoke(apLinea.Contexto, OperacionDiseñoEnum.RESTAURAR_ORIGINAL, apLinea.uc.GetType.ToString, _DescripcionDiseño, _TodosUsuariosDiseño, buffer)
        Catch ex As Exception
            If apLinea.DelegadoErrorNoControlado IsNot Nothing Then
                apLinea.DelegadoErrorNoControlado.Invoke(apLinea, ex)
            End If
        End Try
    End Sub

    Private Sub btGuardarDiseñoComo_ItemClick(sender As Object, e As ItemClickEventArgs)
        Try
            Dim buffer = ObtieneDiseñoActual()
            ' Same snapshot as the plain save, sent with GUARDAR_COMO.
            apLinea.DelegadoDiseño.Invoke(apLinea.Contexto, OperacionDiseñoEnum.GUARDAR_COMO, apLinea.uc.GetType.ToString, _DescripcionDiseño, _TodosUsuariosDiseño, buffer)
        Catch ex As Exception
            If apLinea.DelegadoErrorNoControlado IsNot Nothing Then
                apLinea.DelegadoErrorNoControlado.Invoke(apLinea, ex)
            End If

            DXMessageBox.Show(ex.Message, "Error btDiseño_Itemclick")
        End Try
    End Sub

    Private Sub btAbrirDiseñoGuardado_ItemClick(sender As Object, e As ItemClickEventArgs)
        ' No buffer is sent; the delegate returns the stored bytes, and a Nothing result leaves
        ' every layout untouched.
        Dim buffer = apLinea.DelegadoDiseño.Invoke(apLinea.Contexto, OperacionDiseñoEnum.ABRIR_DISEÑO_GUARDADO, apLinea.uc.GetType.ToString, _DescripcionDiseño, _TodosUsuariosDiseño, Nothing)
        If Not buffer Is Nothing Then

            Dim diseños As New DiseñoRejillas()
            diseños = norbeno.Utilidades.deserializar(Encoding.Unicode.GetString(buffer), diseños.GetType)

            Dim i As Integer
            Dim lcr As List(Of tsGridControl) = Nothing
            ' Unlike the other layout handlers, this one searches for grids under Me.
            modExtensiones.ObtieneHijosDeTipo(Me, lcr)

            For Each rejilla In lcr
                i += 1
                If rejilla.Name = "" Then
                    rejilla.Name = "tsRejilla-" & i.ToString()
                End If
                Try
                    If diseños.Rejillas.Any(Function(x) x.Nombre = rejilla.Name) Then
                        Dim diseñoR = diseños.Rejillas.Where(Function(x) x.Nombre = rejilla.Name).First()
                        rejilla.RestoreLayoutFromStream(New MemoryStream(diseñoR.Diseño))
                    End If
                Catch ex As Exception
                    ' A grid that fails to restore is reported and shown, and the loop goes on to
                    ' the next grid.
                    If apLinea.DelegadoErrorNoControlado IsNot Nothing Then
                        apLinea.DelegadoErrorNoControlado.Invoke(apLinea, ex)
                    End If

                    DXMessageBox.Show(ex.Message, "Error btDiseño_Itemclick")
                End Try
            Next

        End If
    End Sub

    Private Sub BtExportar_ItemClick(sender As Object, e As ItemClickEventArgs)
        ' Toolbar version of the Excel export, acting on apLinea's main grid instead of the grid a
        ' context menu was opened on.
        Dim gridView As TableView = CType(apLinea.Rejilla.View, TableView)
        Dim saveFileDialog As New SaveFileDialog()
        saveFileDialog.FileName = Path.GetDirectoryName("Exportacion") + (apLinea.Rejilla.NombreTablaBase.NothingAVacio + " Exportacion.xlsx").Trim
        saveFileDialog.Filter = "Fichero Excel (*.xls, *.xlsx, *.csv)|*.xls;*.xlsx;*.csv"
        saveFileDialog.DefaultExt = ".xlsx"
        If saveFileDialog.ShowDialog() Then
            Select Case Path.GetExtension(saveFileDialog.FileName).ToLower()
                Case ".xls" : gridView.ExportToXls(saveFileDialog.FileName)
                Case ".xlsx" : gridView.ExportToXlsx(saveFileDialog.FileName)
                Case ".csv" : gridView.ExportToCsv(saveFileDialog.FileName)
            End Select
            Process.Start(saveFileDialog.FileName)
        End If
    End Sub

    ' Botón capturar de Ayuda.
    Private Sub BtCapturar_ItemClick(sender As Object, e As ItemClickEventArgs)
        ' Saves the hosted control's image to a randomly named .jpg in the temp folder and opens
        ' it with the associated viewer.
        Dim f1 = norbeno.Utilidades.ObtieneFicheroAleatorio(Path.GetTempPath(), "jpg")
        File.WriteAllBytes(f1, apLinea.uc.ObtieneImagen(1, 100))
        Process.Start(f1)
    End Sub

#End Region

End Class
