' Hosts one UserControl inside a toolbar container and routes the toolbar buttons (save, new,
' delete, print, actions, refresh, help) to the linked ApCabLin, which holds the state and does
' the work. The parameterized constructor links the two objects both ways through ContenedorCL.
' After Guardar returns, the save button is re-enabled from Aplicacion.Estado and the granted
' permissions. Line-grid layouts are packed into a DiseñoRejillas, serialized to text and stored
' as UTF-16 bytes through DelegadoDiseño. Restoring decodes them the same way and matches each
' grid by name. Export builds one workbook: the first sheet holds the header fields and each
' further sheet holds one line grid.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf.Bars
Imports norbeno

Public Class ContenedorCabLin

    ''' <summary>
    ''' Set only by the parameterized constructor. Only the Unloaded handler checks it for Nothing,
    ''' so the other handlers need a constructed link.
    ''' </summary>
    Public Aplicacion As ApCabLin
    Public dp As DevExpress.Xpf.Docking.DocumentPanel

    ''' <summary>
    ''' Raised from the Loaded handler before any splash screen is closed, so subscribers do their
    ''' loading while the splash is still shown.
    ''' </summary>
    Public Event CargaAplicacion(sender As Object, e As RoutedEventArgs)
    Public Event AntesDeGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
    Public Event DespuesDeGuardar(sender As Object, e As ItemClickEventArgs)


    Private Sub Cargado(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Clears any message left from a previous load before subscribers run.
        siMensaje.Content = ""
        RaiseEvent CargaAplicacion(sender, e)

        If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
            DevExpress.Xpf.Core.DXSplashScreen.Close()

        End If


    End Sub


    Private Sub Guardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles btGuardar.ItemClick

        ' Defaults to False. If Aplicacion.Guardar throws, the Finally block therefore re-enables
        ' the button before the exception propagates.
        Dim validar As Boolean
        Try
            ' Disabled while saving so a second click cannot start another save.
            btGuardar.IsEnabled = False

            validar = Not Aplicacion.Guardar(sender, e, False, False)

            ' In the AplicacionSinIndice state the button is turned back on straight away,
            ' whatever the result.
            If Aplicacion.Estado = EstadosCablin.AplicacionSinIndice Then
                btGuardar.IsEnabled = True

            End If

        Finally

            ' When Guardar returned False, enabling follows the current state: ModificandoRegistro
            ' uses the Modificar permission and Nuevo uses Nuevos. Any other state leaves the
            ' button as the Try block left it.
            If validar Then

                Select Case Aplicacion.Estado

                    Case EstadosCablin.ModificandoRegistro
                        btGuardar.IsEnabled = Aplicacion.PermisosConcedidos.Modificar
                    Case EstadosCablin.Nuevo
                        btGuardar.IsEnabled = Aplicacion.PermisosConcedidos.Nuevos
                End Select
            Else
                ' A True result from Guardar, or an exception from it, re-enables the button.
                btGuardar.IsEnabled = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Constructor que solo se usa en tiempo de diseño
    ''' </summary>
    Public Sub New()

        ' Llamada necesaria para diseñador.
        InitializeComponent()

        ' Inicializaciones agregadas después de la llamada a InitializeComponent().


    End Sub

    ''' <summary>
    ''' Outside design mode, builds the component, places uc in the content panel and gives the
    ''' application a reference back to this container through ContenedorCL. In design mode the
    ''' whole body is skipped, leaving Aplicacion Nothing.
    ''' </summary>
    Public Sub New(Aplicacion As ApCabLin, uc As UserControl, dp As DevExpress.Xpf.Docking.DocumentPanel)
        ' Llamada necesaria para diseñador.
        If Not System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
            InitializeComponent()
            contenido.Children.Add(uc)
            Me.Aplicacion = Aplicacion
            Me.dp = dp
            Aplicacion.ContenedorCL = Me

        End If
        ' Inicializaciones agregadas después de la llamada a InitializeComponent().


    End Sub

    ''' <summary>
    ''' Control validation is switched off while the state changes to Nuevo and back on afterwards.
    ''' The panel Tag becomes TypeName.Titulo.NUEVO; for example, type ApPedidos with title Pedidos
    ''' gives "ApPedidos.Pedidos.NUEVO".
    ''' </summary>
    Private Sub Nuevo(sender As Object, e As ItemClickEventArgs) Handles btNuevo.ItemClick

        Aplicacion.ValidarControles = False
        Aplicacion.DocPanel.Tag = Aplicacion.GetType.Name & "." & Aplicacion.Titulo & ".NUEVO"
        Aplicacion.Estado = EstadosCablin.Nuevo
        Aplicacion.ValidarControles = True

    End Sub

    Private Sub btEliminar_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btEliminar.ItemClick

        Aplicacion.Eliminar(sender, e)

    End Sub


    ''' <summary>
    ''' Shows Mensaje in the status item, colours the bar's tbMensaje text block and starts the
    ''' sbDesvanecer storyboard on it. Any failure, such as the text block not being found, is only
    ''' written to debug output.
    ''' </summary>
    Friend Sub IniciaAnimacion(Mensaje As String, Color As Color)

        Try

            siMensaje.Content = Mensaje

            Dim tbTexto As TextBlock = DevExpress.Xpf.Core.Native.LayoutHelper.FindElementByName(BarraBotones, "tbMensaje")
            tbTexto.Foreground = New SolidColorBrush(Color)

            Dim sb As Storyboard = DirectCast(Me.FindResource("sbDesvanecer"), Storyboard)

            ' The shared storyboard resource is retargeted at this text block on every call before
            ' it starts.
            Storyboard.SetTarget(sb, tbTexto)

            Me.BeginStoryboard(sb)

        Catch ex As Exception

            Debug.Write(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Before printing, the editor holding keyboard focus pushes its pending value into its binding
    ''' source and validates it, so text typed but not yet committed reaches the data.
    ''' </summary>
    Private Sub btImprimirPlantilla_ItemClick(sender As Object, e As ItemClickEventArgs)

        Dim editor As DevExpress.Xpf.Editors.BaseEdit = DevExpress.Xpf.Core.Native.LayoutHelper.FindParentObject(Of DevExpress.Xpf.Editors.BaseEdit)(System.Windows.Input.Keyboard.FocusedElement)
        If editor IsNot Nothing Then
            ' The match is on the exact runtime type, so subclasses of these editors are not
            ' committed. CheckEdit is listed only so that it does nothing.
            Select Case editor.GetType
                Case GetType(DevExpress.Xpf.Editors.TextEdit), GetType(DevExpress.Xpf.Editors.PasswordBoxEdit), GetType(DevExpress.Xpf.Editors.ButtonEdit), GetType(DevExpress.Xpf.Editors.DateEdit), GetType(DevExpress.Xpf.Editors.ComboBoxEdit), GetType(DevExpress.Xpf.Grid.LookUp.LookUpEdit)
                    Dim bexp As System.Windows.Data.BindingExpression = editor.GetBindingExpression(DevExpress.Xpf.Editors.BaseEdit.EditValueProperty)
                    If bexp IsNot Nothing Then bexp.UpdateSource()
                    editor.DoValidate()
                Case GetType(DevExpress.Xpf.Editors.CheckEdit)

            End Select
        End If

        ' A cleared selection (Nothing) converts to 0, which is passed on unchanged.
        Dim idPlantilla As Integer = bePlantilla.EditValue
        Aplicacion.LanzaImprimirPlantilla(sender, e, idPlantilla)

    End Sub

    ''' <summary>
    ''' Commits the focused editor in the same way as template printing, then runs the chosen action
    ''' by its id.
    ''' </summary>
    Private Sub btAcciones_ItemClick(sender As Object, e As ItemClickEventArgs)

        Dim editor As DevExpress.Xpf.Editors.BaseEdit = DevExpress.Xpf.Core.Native.LayoutHelper.FindParentObject(Of DevExpress.Xpf.Editors.BaseEdit)(System.Windows.Input.Keyboard.FocusedElement)
        If editor IsNot Nothing Then
            Select Case editor.GetType
                Case GetType(DevExpress.Xpf.Editors.TextEdit), GetType(DevExpress.Xpf.Editors.PasswordBoxEdit), GetType(DevExpress.Xpf.Editors.ButtonEdit), GetType(DevExpress.Xpf.Editors.DateEdit), GetType(DevExpress.Xpf.Editors.ComboBoxEdit), GetType(DevExpress.Xpf.Grid.LookUp.LookUpEdit)
                    Dim bexp As System.Windows.Data.BindingExpression = editor.GetBindingExpression(DevExpress.Xpf.Editors.BaseEdit.EditValueProperty)
                    If bexp IsNot Nothing Then bexp.UpdateSource()
                    editor.DoValidate()
                Case GetType(DevExpress.Xpf.Editors.CheckEdit)

            End Select
        End If

        Dim idAccion As Integer = beAcciones.EditValue

        Aplicacion.LanzaEjecutaAccion(sender, e, idAccion)

    End Sub

    Private Sub btActualizar_ItemClick(sender As Object, e As ItemClickEventArgs)

        Aplicacion.RefrescaUC(True, False)
    End Sub

    Private Sub beAcciones_EditValueChanged(sender As Object, e As RoutedEventArgs)

        Dim idAccion As Integer = beAcciones.EditValue
        Dim lst As List(Of Accion) = cbAcciones.ItemsSource
        ' A cleared selection (0) or an id not in the list leaves no hint.
        ' ItemsSource must be a List(Of Accion).
        Dim Acc = lst.Where(Function(a) a.idAccion = idAccion).FirstOrDefault
        btAcciones.Hint = Acc?.Descripcion

    End Sub

    Private Sub bePlantilla_EditValueChanged(sender As Object, e As RoutedEventArgs)

        Dim idPlantilla As Integer = bePlantilla.EditValue
        Dim lst As List(Of Plantilla) = cbPlantillaAImprimir.ItemsSource
        ' A cleared selection (0) or an id not in the list leaves no hint.
        Dim Pl = lst.Where(Function(p) p.idPlantilla = idPlantilla).FirstOrDefault
        btImprimirPlantilla.Hint = If(Pl Is Nothing, Nothing, "Imprimir " & Pl.Descripcion)

    End Sub

    ''' <summary>
    ''' Closes the entity's database connection when the view unloads.
    ''' </summary>
    Private Sub ContenedorCabLin_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded

        Try

            ' State is tested as a Boolean, so any nonzero state triggers Close. Errors while
            ' closing are swallowed.
            If Aplicacion IsNot Nothing AndAlso Aplicacion.bdEntidad.Connection.State Then
                Aplicacion.bdEntidad.Connection.Close()

            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub btAyuda_ItemClick(sender As Object, e As ItemClickEventArgs)
        ' The help delegate receives the hosted control's full type name as its key.
        Aplicacion.DelegadoAyuda.Invoke(Aplicacion.uc.GetType.ToString)

    End Sub

    ''' <summary>
    ''' Description and all-users flag passed to DelegadoDiseño with each design operation in this
    ''' class.
    ''' </summary>
    Dim _DescripcionDiseño As String
    Dim _TodosUsuariosDiseño As Boolean

    ''' <summary>
    ''' Saves the current grid layouts through the design delegate under the hosted control's type
    ''' name. Errors go to DelegadoErrorNoControlado when one is set.
    ''' </summary>
    Private Sub btDiseño_ItemClick(sender As Object, e As ItemClickEventArgs)

        Try

            Dim Diseño As Byte() = ObtieneDiseñoActual()
            Aplicacion.DelegadoDiseño.Invoke(Aplicacion.bdEntidad, OperacionDiseñoEnum.GUARDAR, Aplicacion.uc.GetType.ToString, _DescripcionDiseño, _TodosUsuariosDiseño, Diseño)

        Catch ex As Exception
            If Aplicacion.DelegadoErrorNoControlado IsNot Nothing Then Aplicacion.DelegadoErrorNoControlado.Invoke(Aplicacion, ex)

        End Try


    End Sub

    Friend Function ObtieneDiseñoActual() As Byte()

        Dim x As DiseñoRejillas = New DiseñoRejillas, i As Integer
        For Each rejilla As tsGridControl In Aplicacion.Lineas
            i = i + 1
            ' An unnamed grid is named from its 1-based position in Lineas, and named grids also
            ' advance the counter; for example, the third grid becomes "tsRejilla-3". The restore
            ' handlers apply the same rule, so the names match.
            If rejilla.Name = "" Then rejilla.Name = "tsRejilla-" & i.ToString
            Dim d As DiseñoRejilla = New DiseñoRejilla
            d.Nombre = rejilla.Name
            ' Each entry is tagged with version "1".
            d.Version = "1"
            Dim m As MemoryStream = New MemoryStream
            rejilla.SaveLayoutToStream(m)
            d.Diseño = m.ToArray
            x.Rejillas.Add(d)

        Next

        Dim xs As String = norbeno.Utilidades.Serializar(x)
        ' Encoded as UTF-16 (Encoding.Unicode). Both restore handlers decode with the same
        ' encoding.
        Dim Diseño As Byte() = System.Text.Encoding.Unicode.GetBytes(xs)
        Return Diseño
    End Function

    ''' <summary>
    ''' Reapplies the layout kept in Aplicacion.DiseñoOriginal, then hands it to the delegate as
    ''' RESTAURAR_ORIGINAL. Does nothing when no original was kept.
    ''' </summary>
    Private Sub btRestaurarDiseño_ItemClick(sender As Object, e As ItemClickEventArgs)

        If Aplicacion.DiseñoOriginal IsNot Nothing Then

            Try

                Dim x As New DiseñoRejillas
                x = DirectCast(norbeno.Utilidades.deserializar(System.Text.Encoding.Unicode.GetString(Aplicacion.DiseñoOriginal), x.GetType), DiseñoRejillas)
                Dim i As Integer
                For Each rejilla As tsGridControl In Aplicacion.Lineas
                    i = i + 1
                    If rejilla.Name = "" Then rejilla.Name = "tsRejilla-" & i.ToString
                    Try
                        ' A grid with no matching entry keeps its current layout. A failure on one
                        ' grid is reported and the loop moves on to the next grid.
                        If x.Rejillas.Any(Function(y) y.Nombre = rejilla.Name) Then
                            Dim d As DiseñoRejilla = x.Rejillas.Where(Function(y As DiseñoRejilla) As Boolean
                                                                          Return y.Nombre = rejilla.Name
                                                                      End Function).First
                            rejilla.RestoreLayoutFromStream(New MemoryStream(d.Diseño))
                        End If

                    Catch ex As Exception
                        If Aplicacion.DelegadoErrorNoControlado IsNot Nothing Then Aplicacion.DelegadoErrorNoControlado.Invoke(Aplicacion, ex)
                    End Try


                Next

                ' The bytes sent are the original layout re-serialized, not the grids' current
                ' state.
                Dim xs As String = norbeno.Utilidades.Serializar(x)
                Dim Diseño As Byte() = System.Text.Encoding.Unicode.GetBytes(xs)

                Aplicacion.DelegadoDiseño.Invoke(Aplicacion.bdEntidad, OperacionDiseñoEnum.RESTAURAR_ORIGINAL, Aplicacion.uc.GetType.ToString, _DescripcionDiseño, _TodosUsuariosDiseño, Diseño)

            Catch ex As Exception
                If Aplicacion.DelegadoErrorNoControlado IsNot Nothing Then Aplicacion.DelegadoErrorNoControlado.Invoke(Aplicacion, ex)

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Works like saving but uses GUARDAR_COMO, and a failure is also shown in a message box.
    ''' </summary>
    Private Sub btGuardarDiseñoComo_ItemClick(sender As Object, e As ItemClickEventArgs)

        Try
            Dim Diseño As Byte() = ObtieneDiseñoActual()
            Aplicacion.DelegadoDiseño.Invoke(Aplicacion.bdEntidad, OperacionDiseñoEnum.GUARDAR_COMO, Aplicacion.uc.GetType.ToString, _DescripcionDiseño, _TodosUsuariosDiseño, Diseño)
        Catch ex As Exception
            If Aplicacion.DelegadoErrorNoControlado IsNot Nothing Then Aplicacion.DelegadoErrorNoControlado.Invoke(Aplicacion, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error btDiseñoComo_Itemclick")
        End Try


    End Sub

    ''' <summary>
    ''' The delegate returns the chosen stored layout, or Nothing, in which case nothing changes.
    ''' This call is outside any Try, so its exceptions propagate.
    ''' </summary>
    Private Sub btAbrirDiseñoGuardado_ItemClick(sender As Object, e As ItemClickEventArgs)

        Dim Diseño() As Byte = Aplicacion.DelegadoDiseño(Aplicacion.bdEntidad, OperacionDiseñoEnum.ABRIR_DISEÑO_GUARDADO, Aplicacion.uc.GetType.ToString, _DescripcionDiseño, _TodosUsuariosDiseño, Nothing)

        If Diseño IsNot Nothing Then
            Dim x As New DiseñoRejillas
            x = DirectCast(norbeno.Utilidades.deserializar(System.Text.Encoding.Unicode.GetString(Diseño), x.GetType), DiseñoRejillas)
            Dim i As Integer
            Dim lst As List(Of tsGridControl) = Nothing
            ' Grids are collected by ObtieneHijosDeTipo starting at this container rather than
            ' from Aplicacion.Lineas, so default names are numbered by this list's order.
            modExtensiones.ObtieneHijosDeTipo(Me, lst)

            For Each rejilla As tsGridControl In lst
                i = i + 1
                If rejilla.Name = "" Then rejilla.Name = "tsRejilla-" & i.ToString
                Try
                    If x.Rejillas.Any(Function(y) y.Nombre = rejilla.Name) Then
                        Dim d As DiseñoRejilla = x.Rejillas.Where(Function(y As DiseñoRejilla) As Boolean
                                                                      Return y.Nombre = rejilla.Name
                                                                  End Function).First
                        rejilla.RestoreLayoutFromStream(New MemoryStream(d.Diseño))
                    End If

                Catch ex As Exception
                    If Aplicacion.DelegadoErrorNoControlado IsNot Nothing Then Aplicacion.DelegadoErrorNoControlado.Invoke(Aplicacion, ex)
                    DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error btDiseñoGuardado_Itemclick")
                End Try

            Next

        End If


    End Sub

    Private Sub BtCapturar_ItemClick(sender As Object, e As ItemClickEventArgs)

        ' Writes a JPEG capture of the hosted control to a randomly named file and opens it with
        ' the shell's default handler for that type.
        Dim fichero As String = norbeno.Utilidades.ObtieneFicheroAleatorio("jpg")
        IO.File.WriteAllBytes(fichero, modExtensiones.ObtieneImagen(Aplicacion.uc, 1D, 100))
        System.Diagnostics.Process.Start(fichero)

    End Sub

    Private Sub BtExportar_ItemClick(sender As Object, e As ItemClickEventArgs)

        Dim formato As DocumentFormat

        Dim sfd As New Microsoft.Win32.SaveFileDialog
        sfd.FileName = "Exportacion.xlsx"
        sfd.Filter = "Fichero Excel (*.xls, *.xlsx|*.xls;*.xlsx"
        sfd.DefaultExt = ".xlsx"

        Dim lstMS As New List(Of Stream)
        If sfd.ShowDialog Then
            Dim c As Integer = 0

            ' A temporary grid gets one column per header control: field NombreCampo, label
            ' without trailing colons (for example "Cliente:" becomes "Cliente") and the same
            ' width. It is exported as the first stream; controls that fail are skipped.
            Dim rejCabecera As tsGridControl = New tsGridControl

            For Each i As tsLayoutItem In Aplicacion.ControlesTS
                Try

                    Dim col As tsGridColumn = New tsGridColumn
                    col.FieldName = i.PropiedadesTS.NombreCampo
                    col.Header = i.Label.ToString.TrimEnd(":")
                    col.Width = i.Width
                    rejCabecera.Columns.Add(col)

                Catch
                End Try
            Next

            rejCabecera.ItemsSource = Aplicacion.DataContext

            Dim m As MemoryStream = New MemoryStream
            ' The header takes the format of the chosen file, as the lines below do.
            formato = If(Path.GetExtension(sfd.FileName).ToLower = ".xls", DocumentFormat.Xls, DocumentFormat.Xlsx)
            If formato = DocumentFormat.Xls Then rejCabecera.View.ExportToXls(m) Else rejCabecera.View.ExportToXlsx(m)
            lstMS.Add(m)

            For Each rs As tsGridControl In Aplicacion.Lineas
                Try

                    ' The stream is added before exporting, so a grid whose export fails still
                    ' holds its slot and stream c stays paired with Lineas(c - 1).
                    m = New MemoryStream
                    lstMS.Add(m)
                    Dim tv As DevExpress.Xpf.Grid.TableView = rs.View
                    Dim ext As String = Path.GetExtension(sfd.FileName).ToLower

                    ' Any other extension writes nothing into the stream and leaves formato as it
                    ' was chosen for the header.
                    Select Case ext
                        Case ".xls"
                            tv.ExportToXls(m)
                            formato = DocumentFormat.Xls
                        Case ".xlsx"
                            tv.ExportToXlsx(m)
                            formato = DocumentFormat.Xlsx
                    End Select

                    c += 1
                Catch
                End Try


            Next

            ' The new workbook starts with one sheet, and each stream's first sheet is copied into
            ' the sheet with the same index.
            Dim nwb As Workbook = New Workbook

            For c = 0 To lstMS.Count - 1

                Try

                    Dim wb As Workbook = New Workbook()
                    lstMS(c).Position = 0
                    wb.LoadDocument(lstMS(c), formato)
                    nwb.Worksheets(c).CopyFrom(wb.Worksheets(0))
                    ' Sheet 0 takes the title. Each other sheet takes its grid's NombreTablaBase
                    ' unless a sheet already has that name, in which case it takes the zero-based
                    ' grid index; for example, two grids on table "Lineas" give sheets "Lineas"
                    ' and "1".
                    If c = 0 Then
                        nwb.Worksheets(c).Name = Aplicacion.Titulo
                    Else
                        If nwb.Worksheets.Any(Function(x As Worksheet) As Boolean
                                                  Return x.Name = Aplicacion.Lineas(c - 1).NombreTablaBase
                                              End Function) Then
                            nwb.Worksheets(c).Name = (c - 1).ToString
                        Else
                            nwb.Worksheets(c).Name = Aplicacion.Lineas(c - 1).NombreTablaBase
                        End If
                    End If


                Catch

                Finally
                    ' A sheet is added even after a failed stream, so later sheets keep their
                    ' index.
                    If c < lstMS.Count - 1 Then
                        nwb.Worksheets.Add()
                    End If
                End Try


            Next

            ' Writes header values into row index 1, the row under the column headers, one column
            ' per control in ControlesTS order. CheckEdit writes "SI" or "NO", and ComboBoxEdit
            ' writes its display text. Unlisted types (matched by exact type) leave the cell as
            ' exported but still advance the column; a failure does not advance it.
            Dim l As Integer = 0

            For Each ctr As tsLayoutItem In Aplicacion.ControlesTS
                Try

                    Select Case ctr.Content.GetType

                        Case GetType(DevExpress.Xpf.Editors.CheckEdit)
                            Dim css As DevExpress.Xpf.Editors.CheckEdit = ctr.Content
                            nwb.Worksheets(0).Cells(1, l).SetValue(If(css.IsChecked.GetValueOrDefault, "SI", "NO"))

                        Case GetType(DevExpress.Xpf.Editors.ButtonEdit)
                            Dim be As DevExpress.Xpf.Editors.ButtonEdit = ctr.Content
                            nwb.Worksheets(0).Cells(1, l).SetValue(be.EditValue)

                        Case GetType(DevExpress.Xpf.Editors.TextEdit)
                            Dim te As DevExpress.Xpf.Editors.TextEdit = ctr.Content
                            nwb.Worksheets(0).Cells(1, l).SetValue(te.EditValue)

                        Case GetType(DevExpress.Xpf.Editors.DateEdit)
                            Dim de As DevExpress.Xpf.Editors.DateEdit = ctr.Content
                            nwb.Worksheets(0).Cells(1, l).SetValue(de.EditValue)

                        Case GetType(DevExpress.Xpf.Editors.ComboBoxEdit)
                            Dim cbe As DevExpress.Xpf.Editors.ComboBoxEdit = ctr.Content
                            nwb.Worksheets(0).Cells(1, l).SetValue(cbe.DisplayText)

                        Case GetType(DevExpress.Xpf.Grid.LookUp.LookUpEdit)
                            Dim cbe As DevExpress.Xpf.Grid.LookUp.LookUpEdit = ctr.Content
                            nwb.Worksheets(0).Cells(1, l).SetValue(cbe.EditValue)

                    End Select

                    l += 1

                Catch
                End Try
            Next

            ' The file is saved in the format of the chosen file's extension.
            nwb.SaveDocument(sfd.FileName, formato)
            ' Opens the saved workbook with the default handler for its file type.
            System.Diagnostics.Process.Start(sfd.FileName)


        End If


    End Sub
End Class
