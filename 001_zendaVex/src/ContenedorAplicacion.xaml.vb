' Hosts a tsUserControl held in _Aplicacion and routes each toolbar button to it: new, save, save
' and search, delete, refresh, search, help, screen capture, Excel export, templates and actions.
' Before a new record starts, the handler pushes the focused editor's pending value and any open
' grid edits, then checks the Entity Framework context for unsaved changes. Grid layouts for the
' grids in Lineas are written as an XML DiseñoRejillas, encoded as UTF-16 bytes, and passed
' through DelegadoDiseño. An unnamed grid is named "tsRejilla-n" by its position, so saving,
' restoring and opening match layouts to the same grids. Function keys are caught in the preview
' phase and forwarded to the hosted control.
Imports System.Data.Objects
Imports System.Data.Objects.DataClasses
Imports DevExpress.Data
Imports DevExpress.Data.Filtering
Imports System.ComponentModel
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Core.Native
Imports DevExpress.Xpf.Editors
Imports System.Data.Entity
Imports System.IO
Imports DevExpress.Spreadsheet
Imports System.Windows.Xps.Packaging
Imports DevExpress.Xpf.Docking
Imports Microsoft.Win32
Imports norbeno
Imports DevExpress.Xpf.Grid.LookUp
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports DevExpress.Xpf.Editors.Validation
Imports tsKernel
Imports System.Text
Imports norbeno.Extensiones

''' <summary>
''' Contenedor de la aplicación que guarda la barra de botones, el menú de exportación, etc.
''' </summary>
Public Class ContenedorAplicacion
    Inherits UserControl
    ''' <summary>
    ''' The hosted control that every handler works on. It is set once in the constructor, and only
    ''' the Unloaded and selection handlers check it for Nothing.
    ''' </summary>
    Public _Aplicacion As tsUserControl
    ''' <summary>
    ''' Passed unchanged as the description argument of every DelegadoDiseño call.
    ''' </summary>
    Private _DescripcionDiseño As String
    ''' <summary>
    ''' Passed unchanged as the all-users flag of every DelegadoDiseño call.
    ''' </summary>
    Private _TodosUsuariosDiseño As Boolean

    ''' <summary>
    ''' Ap is stored after InitializeComponent, and the handlers assume it is not Nothing.
    ''' </summary>
    Public Sub New(Ap As tsUserControl)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Añada cualquier inicialización después de la llamada a InitializeComponent().
        Me._Aplicacion = Ap

    End Sub


#Region " Eventos predefinidos para los botones "
    ''' <summary>
    ''' Only the value Cancel stops the flow, and it comes from the user's answer or a failed save.
    ''' The result starts as No, so when the state is AplicacionSinIndice, when a grid has a
    ''' validation error, or when nothing changed, the method still reaches LanzaBotonNuevoPulsado
    ''' at the end.
    ''' </summary>
    Public Sub Nuevo(sender As System.Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles btNuevo.ItemClick
        Dim BotonSeleccionado As MsgBoxResult = MsgBoxResult.No

        If _Aplicacion.Estado <> EstadosAplicacion.AplicacionSinIndice Then
            'Forzamos que se produzca la validación y recogida del valor antes de obtener los registros
            'Busco el valor del último control editable utilizado por si hubiese que hacer Commit y seguir los pasos para que se produzca el Commit
            Dim EditorGanaFoco As BaseEdit = Nothing
            Try
                ' Walks up from the keyboard-focused element to its enclosing DevExpress editor.
                ' Any exception is swallowed and leaves Nothing, which skips the flush.
                EditorGanaFoco = LayoutHelper.FindParentObject(Of DevExpress.Xpf.Editors.BaseEdit)(Keyboard.FocusedElement)
            Catch ex As Exception
            End Try
            If Not (EditorGanaFoco Is Nothing) Then
                Dim TipoEditor As Type = EditorGanaFoco.GetType
                ' The test compares exact types, so a subclass of these editors is not flushed. A
                ' CheckEdit matches the next branch, which does nothing.
                If TipoEditor = GetType(DevExpress.Xpf.Editors.TextEdit) OrElse TipoEditor = GetType(DevExpress.Xpf.Editors.PasswordBoxEdit) OrElse TipoEditor = GetType(DevExpress.Xpf.Editors.ButtonEdit) OrElse TipoEditor = GetType(DevExpress.Xpf.Editors.DateEdit) OrElse TipoEditor = GetType(DevExpress.Xpf.Editors.ComboBoxEdit) OrElse TipoEditor = GetType(DevExpress.Xpf.Grid.LookUp.LookUpEdit) Then
                    'Recuperar bindingExpresion para forzar la asignación
                    Dim Exp As BindingExpression = EditorGanaFoco.GetBindingExpression(BaseEdit.EditValueProperty)
                    ' The order depends on the configured behaviour. With WaitForValidValue the
                    ' editor validates first and only a valid value is written to the source.
                    ' Otherwise the pending value is written first and validated afterwards.
                    If Configuracion.ComportamientoValidacion = InvalidValueBehavior.WaitForValidValue Then
                        ' UpdateSource runs only when a binding exists and holds a value that has
                        ' not been written yet.
                        If EditorGanaFoco.DoValidate() AndAlso Not (Exp Is Nothing OrElse Exp.IsDirty = False) Then
                            Exp.UpdateSource()
                        End If
                    Else
                        If Not (Exp Is Nothing OrElse Exp.IsDirty = False) Then
                            Exp.UpdateSource()
                        End If
                        ' Validation runs even when nothing was written to the source.
                        EditorGanaFoco.DoValidate()
                    End If
                ElseIf TipoEditor = GetType(DevExpress.Xpf.Editors.CheckEdit) Then
                End If
            End If

            'Forzamos que se hagan los commits en las grid si hubiese alguna en edición
            Dim ErrorEnValidacion As Boolean = False
            ' Every grid in Lineas is committed, even after one has failed, so each grid can show
            ' its own validation errors.
            For Each tGrid As tsGridControl In _Aplicacion.Lineas
                tGrid.View.CommitEditing()
                If tGrid.View.HasValidationError Then
                    ErrorEnValidacion = True
                End If
            Next
            ' A grid validation error leaves the result at No. No new record is created, but
            ' LanzaBotonNuevoPulsado still fires.
            If ErrorEnValidacion = False Then
                Dim hayCambios As Boolean = False
                ' A context whose direct base type is ObjectContext is checked through its state
                ' manager; any other context is a DbContext, checked through its change tracker.
                If _Aplicacion.Contexto.GetType.BaseType Is GetType(ObjectContext) Then
                    Dim Contexto As ObjectContext = DirectCast(_Aplicacion.Contexto, ObjectContext)
                    ' The flags are OR-ed, so an entry in any of the three states counts.
                    ' Unchanged and detached entries are ignored.
                    Dim dirties = Contexto.ObjectStateManager.GetObjectStateEntries(System.Data.EntityState.Added Or System.Data.EntityState.Deleted Or System.Data.EntityState.Modified)
                    hayCambios = (dirties.Count > 0)
                Else
                    ' Tests the same three states as the ObjectContext branch, entry by entry,
                    ' through the DbContext change tracker.
                    hayCambios = DirectCast(_Aplicacion.Contexto, System.Data.Entity.DbContext).ChangeTracker.Entries.Any(Function(en) en.State = System.Data.EntityState.Added Or en.State = System.Data.EntityState.Deleted Or en.State = System.Data.EntityState.Modified)
                End If

                If hayCambios Then
                    ' When NuevosRapido is set and the control is already on a new record, the
                    ' changes are saved without asking.
                    If Configuracion.NuevosRapido = True And _Aplicacion.Estado = EstadosAplicacion.Nuevo Then
                        BotonSeleccionado = MsgBoxResult.Yes
                    Else
                        BotonSeleccionado = DXMessageBox.Show("Atención el registro actual ha sido modificado. ¿Desea guardar los cambios antes de añadir uno nuevo?", "Atención", MessageBoxButton.YesNoCancel)
                    End If
                    ' Yes saves first. No carries on to the new record without saving.
                    If BotonSeleccionado = MsgBoxResult.Yes Then
                        ' A True result from Guardar is treated as a failure here, as in
                        ' btGuardar_ItemClick and btGuardarYBuscar_ItemClick, so it cancels the
                        ' new record.
                        If _Aplicacion.Guardar(sender, e, False, True, 1) Then
                            BotonSeleccionado = MsgBoxResult.Cancel
                        End If
                    End If
                End If
                If BotonSeleccionado <> MsgBoxResult.Cancel Then
                    ' Control validation is switched off while the new record is loaded and
                    ' focused, and switched back on at the end.
                    _Aplicacion.ValidarControles = False
                    ' The value returned by DCPrincipal becomes the control's new state.
                    _Aplicacion.Estado = _Aplicacion.DCPrincipal(False, True, False)
                    'Estableecemos el Tag del contenedor al Id del registro para que se pueda compara desde fuera el comportamiento
                    If _Aplicacion.docpanel IsNot Nothing Then
                        ' Read after DCPrincipal, so the tag holds the id of the record that was
                        ' just created.
                        _Aplicacion.docpanel.Tag = _Aplicacion.idRegistroAplicacionActual
                    End If
                    _Aplicacion.EstableceTitulo()
                    _Aplicacion.EstableceFocoPrimerControl()
                    _Aplicacion.ValidarControles = True
                End If
            End If
        End If

        ' Also reached in the AplicacionSinIndice state and after grid validation errors, because
        ' only Cancel stops it.
        If BotonSeleccionado <> MsgBoxResult.Cancel Then
            _Aplicacion.LanzaBotonNuevoPulsado()
        End If

    End Sub

    ''' <summary>
    ''' Deletion is handed entirely to the hosted control.
    ''' </summary>
    Private Sub btEliminar_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles btEliminar.ItemClick
        _Aplicacion.Eliminar(sender, e)
    End Sub
#End Region


#Region " Cambio de mensajes informativos "
    ''' <summary>
    ''' Shows Mensaje in the status item and colors tbMensaje, which is looked up by name inside
    ''' BarraBotones, then plays the sbDesvanecer storyboard on it. If tbMensaje is not found, only
    ''' the text changes. Errors are written to debug output only.
    ''' </summary>
    Friend Sub IniciaAnimacion(Mensaje As String, Color As Color)

        Try
            siMensaje.Content = Mensaje
            Dim tbMensaje As TextBlock = CType(LayoutHelper.FindElementByName(BarraBotones, "tbMensaje"), TextBlock)
            If Not (tbMensaje Is Nothing) Then
                tbMensaje.Foreground = New SolidColorBrush(Color)
                Dim sbDesvanecer As Storyboard = CType(Me.FindResource("sbDesvanecer"), Storyboard)
                Storyboard.SetTarget(sbDesvanecer, tbMensaje)
                Me.BeginStoryboard(sbDesvanecer)
            End If
        Catch ex As Exception
            System.Diagnostics.Debug.Write(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same as IniciaAnimacion but plays the tsBlink storyboard. With no null check, a missing
    ''' tbMensaje throws after the text is set, and the exception is only logged.
    ''' </summary>
    Friend Sub IniciaAnimacionBlink(Mensaje As String, Color As Color)

        Try
            siMensaje.Content = Mensaje
            Dim tbMensaje As TextBlock = CType(LayoutHelper.FindElementByName(BarraBotones, "tbMensaje"), TextBlock)
            tbMensaje.Foreground = New SolidColorBrush(Color)
            Dim sbBlinking As Storyboard = CType(Me.FindResource("tsBlink"), Storyboard)
            Storyboard.SetTarget(sbBlinking, tbMensaje)
            Me.BeginStoryboard(sbBlinking)
        Catch ex As Exception
            System.Diagnostics.Debug.Write(ex.Message)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' The current object's controls are validated before the template id is read. An empty
    ''' EditValue converts to 0.
    ''' </summary>
    Friend Sub btImprimirPlantilla_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)

        _Aplicacion.ValidaControlObjetoActual()
        Dim idPlantilla As Integer = bePlantilla.EditValue
        _Aplicacion.LanzaImprimirPlantilla(sender, e, idPlantilla)

    End Sub

    ''' <summary>
    ''' Validates the current object, then runs the chosen action id. As with templates, an empty
    ''' selection becomes 0.
    ''' </summary>
    Private Sub btAcciones_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)

        _Aplicacion.ValidaControlObjetoActual()

        Dim idAccion As Integer = beAcciones.EditValue

        _Aplicacion.LanzaEjecutaAccion(sender, e, idAccion)

    End Sub

    ''' <summary>
    ''' Uses the selected action's description from the cbAcciones list as the hint on btAcciones.
    ''' </summary>
    Private Sub beAcciones_EditValueChanged(sender As Object, e As RoutedEventArgs)
        Dim idAccion As Integer = beAcciones.EditValue
        Dim lstAcciones As List(Of Accion) = CType(cbAcciones.ItemsSource, List(Of Accion))
        ' A cleared value read as 0, or an id not in the list, leaves no hint.
        Dim accionSeleccionada As Accion = (From A In lstAcciones Where A.idAccion = idAccion).FirstOrDefault
        btAcciones.Hint = accionSeleccionada?.Descripcion
    End Sub

    Private Sub bePlantilla_EditValueChanged(sender As Object, e As RoutedEventArgs)
        Dim idPlantilla As Integer = bePlantilla.EditValue
        Dim lstPlantillas As List(Of Plantilla) = CType(cbPlantillaAImprimir.ItemsSource, List(Of Plantilla))
        ' The first template whose id matches the edit value is used. With no match, the hint is
        ' cleared.
        Dim plantillaSeleccionada As Plantilla = (From P In lstPlantillas Where P.idPlantilla = idPlantilla).FirstOrDefault
        ' The hint adds " (F7) " after the template description.
        btImprimirPlantilla.Hint = If(plantillaSeleccionada Is Nothing, Nothing, plantillaSeleccionada.Descripcion & " (F7) ")
    End Sub


    ''' <summary>
    ''' Closes the context's database connection when the container unloads.
    ''' </summary>
    Private Sub ContenedorCabLin_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        Try
            If Not (_Aplicacion Is Nothing) Then
                If Not (_Aplicacion.Contexto Is Nothing) Then
                    ' Any ObjectContext, generated subclasses included, has its connection closed.
                    ' Errors during unload are ignored.
                    If TypeOf _Aplicacion.Contexto Is ObjectContext Then
                        Dim Contexto As ObjectContext = DirectCast(_Aplicacion.Contexto, ObjectContext)
                        ' Close is called only when the connection is not already closed.
                        If Contexto.Connection.State <> ConnectionState.Closed Then
                            Contexto.Connection.Close()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The help delegate receives the hosted control's full type name as its key. There is no check
    ''' for Nothing.
    ''' </summary>
    Private Sub btAyuda_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)

        _Aplicacion.DelegadoAyuda.Invoke(_Aplicacion.GetType.ToString)

    End Sub


#Region " Gestión del diseño de la ventana "
    ''' <summary>
    ''' Sends the current layout with the GUARDAR operation. Errors go to DelegadoErrorNoControlado
    ''' when it is set and are otherwise swallowed.
    ''' </summary>
    Private Sub btDiseño_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)

        Try
            Dim Diseño As Byte() = Me.ObtieneDiseñoActual()

            _Aplicacion.DelegadoDiseño.Invoke(_Aplicacion.Contexto, OperacionDiseñoEnum.GUARDAR,
                                                 _Aplicacion.GetType.ToString, _DescripcionDiseño, _TodosUsuariosDiseño, Diseño)

        Catch ex As Exception
            If Not (_Aplicacion.DelegadoErrorNoControlado Is Nothing) Then
                _Aplicacion.DelegadoErrorNoControlado.Invoke(_Aplicacion, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds one DiseñoRejilla for each grid in Lineas, holding its name, a fixed version "1" and
    ''' the bytes from SaveLayoutToStream, then serializes the set to XML. For example, grids named
    ''' "", "lineas" and "" become tsRejilla-1, lineas and tsRejilla-3, because cont counts every
    ''' grid and not only unnamed ones.
    ''' </summary>
    Friend Function ObtieneDiseñoActual() As Byte()
        Dim Diseño As New DiseñoRejillas
        Dim cont As Integer
        'Diseño por grid
        '   -Nombre del control
        '   -Versión
        '   -Definición del diseño
        For Each tGrid As tsGridControl In _Aplicacion.Lineas

            cont = cont + 1

            'Una de las aplicaciones interactua con otra a nivel de diseño por lo que es necesario que se llamen iguales
            'Los diseño tienen que pedir su aplicación y el contenedor que no tiene nombre les pone tsRejilla-indice
            If tGrid.Name = "" Then
                ' The name is assigned to the grid itself and kept, so later restores find it
                ' under the same key.
                tGrid.Name = "tsRejilla-" + cont.ToString()
            End If

            Dim dgGrid As New DiseñoRejilla
            dgGrid.Nombre = tGrid.Name
            dgGrid.Version = "1"
            Dim stream As New System.IO.MemoryStream()
            CType(tGrid, DevExpress.Xpf.Grid.DataControlBase).SaveLayoutToStream(stream)
            dgGrid.Diseño = stream.ToArray
            Diseño.Rejillas.Add(dgGrid)
        Next

        Dim xmlDiseño As String = norbeno.Utilidades.Serializar(Diseño)
        ' Encoding.Unicode gives UTF-16 bytes, and every reader in this class decodes with the
        ' same encoding.
        Dim byteDiseño As Byte() = System.Text.Encoding.Unicode.GetBytes(xmlDiseño)

        Return byteDiseño
    End Function

    ''' <summary>
    ''' Does nothing unless DiseñoOriginal is set. Each grid whose name appears in the stored set
    ''' gets its layout back, and other grids keep their current layout. The same set is then
    ''' re-serialized and sent with the RESTAURAR_ORIGINAL operation.
    ''' </summary>
    Private Sub btRestaurarDiseño_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)

        If Not (_Aplicacion.DiseñoOriginal Is Nothing) Then
            Dim xmlDiseño As String
            Dim byteDiseño As Byte()
            Dim cont As Integer
            Try
                Dim Diseño As New DiseñoRejillas
                Diseño = norbeno.Utilidades.deserializar(System.Text.Encoding.Unicode.GetString(_Aplicacion.DiseñoOriginal), Diseño.GetType)

                For Each tGrid As tsGridControl In _Aplicacion.Lineas
                    cont = cont + 1

                    ' Same positional naming as ObtieneDiseñoActual, so unnamed grids match the
                    ' keys they were saved under.
                    If tGrid.Name = "" Then
                        tGrid.Name = "tsRejilla-" + cont.ToString()
                    End If
                    ' The inner Try reports a failed grid and moves on to the next, so one bad
                    ' layout does not block the others.
                    Try
                        If Diseño.Rejillas.Any(Function(x) x.Nombre = tGrid.Name) Then
                            ' If several entries share the name, the first one is used.
                            Dim dgGrid As DiseñoRejilla = Diseño.Rejillas.Where(Function(x) x.Nombre = tGrid.Name).First
                            CType(tGrid, DevExpress.Xpf.Grid.DataControlBase).RestoreLayoutFromStream(New MemoryStream(dgGrid.Diseño))
                        End If
                    Catch ex As Exception
                        If Not (_Aplicacion.DelegadoErrorNoControlado Is Nothing) Then
                            _Aplicacion.DelegadoErrorNoControlado.Invoke(_Aplicacion, ex)
                        End If
                    End Try
                Next

                xmlDiseño = norbeno.Utilidades.Serializar(Diseño)
                byteDiseño = System.Text.Encoding.Unicode.GetBytes(xmlDiseño)
                _Aplicacion.DelegadoDiseño.Invoke(_Aplicacion.Contexto, OperacionDiseñoEnum.RESTAURAR_ORIGINAL, _Aplicacion.GetType.ToString, _DescripcionDiseño, _TodosUsuariosDiseño, byteDiseño)

            Catch ex As Exception
                If Not (_Aplicacion.DelegadoErrorNoControlado Is Nothing) Then
                    _Aplicacion.DelegadoErrorNoControlado.Invoke(_Aplicacion, ex)
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Like btDiseño_ItemClick but uses GUARDAR_COMO, and also shows the error message to the user.
    ''' </summary>
    Private Sub btGuardarDiseñoComo_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        Try

            Dim Diseño As Byte() = Me.ObtieneDiseñoActual()

            _Aplicacion.DelegadoDiseño.Invoke(_Aplicacion.Contexto, OperacionDiseñoEnum.GUARDAR_COMO,
                                                 _Aplicacion.GetType.ToString, _DescripcionDiseño, _TodosUsuariosDiseño, Diseño)

        Catch ex As Exception
            If Not (_Aplicacion.DelegadoErrorNoControlado Is Nothing) Then
                _Aplicacion.DelegadoErrorNoControlado.Invoke(_Aplicacion, ex)
            End If
            DXMessageBox.Show(ex.Message, "Error btDiseñoComo_Itemclick")
        End Try
    End Sub

    ''' <summary>
    ''' Asks the delegate for a stored layout, passing Nothing as the design bytes. A Nothing result
    ''' means there is nothing to load.
    ''' </summary>
    Private Sub btAbrirDiseñoGuardado_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        Dim Diseño As Byte() = _Aplicacion.DelegadoDiseño.Invoke(_Aplicacion.Contexto, OperacionDiseñoEnum.ABRIR_DISEÑO_GUARDADO,
                                                 _Aplicacion.GetType.ToString, _DescripcionDiseño, _TodosUsuariosDiseño, Nothing)

        If Not (Diseño Is Nothing) Then
            Dim Dec As New DiseñoRejillas

            ' This deserialization is outside any Try, so a failure here propagates out of the
            ' click handler.
            Dec = norbeno.Utilidades.deserializar(System.Text.Encoding.Unicode.GetString(Diseño), Dec.GetType)

            Dim lstGrids As List(Of tsGridControl) = Nothing
            ' The grids are Lineas, as when saving and restoring, so an unnamed grid gets the same
            ' tsRejilla-n that its layout was saved under.
            lstGrids = _Aplicacion.Lineas

            Dim cont As Integer
            For Each tGrid As tsGridControl In lstGrids
                cont = cont + 1


                If tGrid.Name = "" Then
                    tGrid.Name = "tsRejilla-" + cont.ToString()
                End If
                ' Each grid has its own Try. A failure is reported and shown, and the loop
                ' continues with the next grid.
                Try
                    If Dec.Rejillas.Any(Function(x) x.Nombre = tGrid.Name) Then
                        Dim dgGrid As DiseñoRejilla = Dec.Rejillas.Where(Function(x) x.Nombre = tGrid.Name).First
                        CType(tGrid, DevExpress.Xpf.Grid.DataControlBase).RestoreLayoutFromStream(New MemoryStream(dgGrid.Diseño))
                    End If
                Catch ex As Exception
                    If Not (_Aplicacion.DelegadoErrorNoControlado Is Nothing) Then
                        _Aplicacion.DelegadoErrorNoControlado.Invoke(_Aplicacion, ex)
                    End If
                    DXMessageBox.Show(ex.Message, "Error btDiseñoGuardado_Itemclick")
                End Try
            Next


        End If
    End Sub


#Region " Gestión de las plantillas "

#End Region


#End Region


#Region " Grabación "
    ''' <summary>
    ''' Both save buttons are disabled before the save runs. Only btGuardar is re-enabled here, and
    ''' only when the save reported no error and the state is AplicacionSinIndice or SinDatos. In
    ''' every other case both buttons stay disabled here.
    ''' </summary>
    Sub btGuardar_ItemClick(sender As System.Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles btGuardar.ItemClick
        btGuardar.IsEnabled = False
        btGuardarYBuscar.IsEnabled = False
        Dim ErrorAlGuardar As Boolean = _Aplicacion.Guardar(sender, e, False, True, 2)
        If ErrorAlGuardar = False And (_Aplicacion.Estado = EstadosAplicacion.AplicacionSinIndice Or _Aplicacion.Estado = EstadosAplicacion.SinDatos) Then
            btGuardar.IsEnabled = True
        End If
    End Sub
#End Region

#Region " Captura de la pantalla "
    ''' <summary>
    ''' Writes the image from ObtieneImagen to a randomly named .jpg file and opens it with the
    ''' shell's default handler.
    ''' </summary>
    Private Sub BtCapturar_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)

        Dim NombreFichero As String = norbeno.Utilidades.ObtieneFicheroAleatorio("jpg")
        Dim Contenido As Byte() = modExtensiones.ObtieneImagen(_Aplicacion, 1, 100)
        IO.File.WriteAllBytes(NombreFichero, Contenido)
        Process.Start(NombreFichero)

    End Sub
#End Region

#Region " Exportación y Envío de email de la aplicación "

    ''' <summary>
    ''' Exports to one workbook with one sheet per exported stream. When a record is loaded, a grid
    ''' of the header fields comes first, followed by one sheet per grid in Lineas. The header sheet
    ''' then gets the current editor values, and the file is saved and opened.
    ''' </summary>
    Private Sub BtExportar_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)

        Try
            Dim d As New Microsoft.Win32.SaveFileDialog
            d.FileName = "Exportacion.xlsx"
            d.Filter = "Fichero Excel (*.xls, *.xlsx|*.xls;*.xlsx"
            d.DefaultExt = ".xlsx"
            Dim excelDocumentFormat As DocumentFormat
            Dim memoryStreams As New List(Of IO.Stream)

            ' ShowDialog returns a nullable Boolean, and a Nothing result counts as False, so the
            ' export is skipped.
            If d.ShowDialog Then
                ' The format follows the name chosen in the dialog.
                Select Case IO.Path.GetExtension(d.FileName).ToLower
                    Case ".xls"
                        excelDocumentFormat = DocumentFormat.Xls
                    Case ".xlsx"
                        excelDocumentFormat = DocumentFormat.Xlsx
                End Select
                Dim mStream As New MemoryStream
                Dim i As Integer = 0

                If Not (_Aplicacion.Estado = EstadosAplicacion.AplicacionSinIndice) Then
                    'Exportamos los datos principales
                    Dim gridPrincipal As New tsGridControl
                    For Each lin As tsLayoutItem In _Aplicacion.ControlesTS
                        Dim tsGridCol As New tsGridColumn
                        tsGridCol.FieldName = lin.PropiedadesTS.NombreCampo
                        tsGridCol.Header = lin.Label.ToString.TrimEnd(New Char() {":"c})
                        tsGridCol.Width = lin.Width
                        gridPrincipal.Columns.Add(tsGridCol)
                    Next
                    gridPrincipal.ItemsSource = _Aplicacion.Contexto
                    If excelDocumentFormat = DocumentFormat.Xls Then gridPrincipal.View.ExportToXls(mStream) Else gridPrincipal.View.ExportToXlsx(mStream)
                    memoryStreams.Add(mStream)
                End If
                ' Export the data into the MemoryStream.
                For Each grid As tsGridControl In _Aplicacion.Lineas
                    mStream = New MemoryStream
                    memoryStreams.Add(mStream)
                    Dim tv As TableView = CType(grid.View, TableView)
                    Select Case excelDocumentFormat
                        Case DocumentFormat.Xls
                            tv.ExportToXls(mStream)
                        Case DocumentFormat.Xlsx
                            tv.ExportToXlsx(mStream)
                    End Select

                    i = i + 1
                Next

                ' A new Workbook has one worksheet. Another is added after each copied sheet
                ' except the last, so sheet i always exists when stream i is copied.
                Dim wb As New Workbook

                ' Sheet 0 holds the main data when it was exported (not in AplicacionSinIndice);
                ' the last streams, one per grid, follow Lineas order.
                For i = 0 To memoryStreams.Count - 1
                    Dim tWB As New Workbook
                    ' The stream is rewound because exporting left its position at the end.
                    memoryStreams(i).Position = 0
                    tWB.LoadDocument(memoryStreams(i), excelDocumentFormat)

                    ' Only the first sheet of each single-grid export is copied.
                    wb.Worksheets(i).CopyFrom(tWB.Worksheets(0))
                    Dim nombrePestaña As String
                    If i = 0 And Not (_Aplicacion.Estado = EstadosAplicacion.AplicacionSinIndice) Then
                        nombrePestaña = _Aplicacion.DescripcionRegistro
                    Else
                        ' The offset is the number of leading non-grid streams. With 3 streams and
                        ' 2 grids the offset is 1, so sheet 1 uses Lineas(0) and sheet 2 uses
                        ' Lineas(1). In the AplicacionSinIndice state, with 2 streams and 2 grids,
                        ' the offset is 0.
                        nombrePestaña = _Aplicacion.Lineas.Item(i - (memoryStreams.Count - _Aplicacion.Lineas.Count)).NombreTablaBase
                    End If

                    Dim contNombre As Integer = 0
                    Dim nombrePestanaCorregido As String = nombrePestaña
                    ' The match ignores case. If "Lineas" is taken, the name becomes "Lineas-1",
                    ' then "Lineas-2", and so on.
                    While (wb.Worksheets.Any(Function(x) x.Name.ToLower = nombrePestanaCorregido.ToLower))
                        contNombre = contNombre + 1
                        nombrePestanaCorregido = nombrePestaña + "-" + contNombre.ToString
                    End While

                    ' Slashes become spaces and the name goes through Acortar with 30, since Excel
                    ' limits sheet names to 31 characters.
                    Dim nombrePestanaAcortado As String = nombrePestanaCorregido.Replace("/", " ").Acortar(30)
                    Dim contPrefijo As Integer
                    ' On an exact, case-sensitive clash, contPrefijo and " - " are put in front
                    ' and the name is shortened again.
                    While (wb.Worksheets.Any(Function(x) x.Name = nombrePestanaAcortado))
                        nombrePestanaAcortado = (contPrefijo.ToString & " - " + nombrePestanaAcortado).Acortar(30)
                    End While

                    wb.Worksheets(i).Name = nombrePestanaAcortado
                    If i < memoryStreams.Count - 1 Then
                        wb.Worksheets.Add()
                    End If
                Next
                ' Fills row index 1 of the first sheet with the live editor values. cont advances
                ' for every item, including unsupported editor types, so each value stays in the
                ' column that gridPrincipal created for that item.
                If Not (_Aplicacion.Estado = EstadosAplicacion.AplicacionSinIndice) Then
                    'Vamos a añadir los valores actules de edición superior (si te lo podemos dar se lo damos porque hay muchos)
                    Dim cont As Integer = 0
                    For Each Lin As tsLayoutItem In _Aplicacion.ControlesTS
                        Dim TipoControl As Type = Lin.Content.GetType
                        If TipoControl = GetType(DevExpress.Xpf.Editors.CheckEdit) Then
                            Dim CEdit As DevExpress.Xpf.Editors.CheckEdit = CType(Lin.Content, DevExpress.Xpf.Editors.CheckEdit)
                            ' A CheckEdit is written as "SI" or "NO", and an unset state counts as
                            ' "NO".
                            wb.Worksheets.Item(0).Cells(1, cont).SetValue(If(CEdit.IsChecked.GetValueOrDefault = True, "SI", "NO"))
                        ElseIf TipoControl = GetType(DevExpress.Xpf.Editors.ButtonEdit) Then
                            Dim Editor As DevExpress.Xpf.Editors.ButtonEdit = CType(Lin.Content, DevExpress.Xpf.Editors.ButtonEdit)
                            wb.Worksheets.Item(0).Cells(1, cont).SetValue(Editor.EditValue)
                        ElseIf TipoControl = GetType(DevExpress.Xpf.Editors.TextEdit) Then
                            Dim Editor As DevExpress.Xpf.Editors.TextEdit = CType(Lin.Content, DevExpress.Xpf.Editors.TextEdit)
                            wb.Worksheets.Item(0).Cells(1, cont).SetValue(Editor.EditValue)
                        ElseIf TipoControl = GetType(DevExpress.Xpf.Editors.DateEdit) Then
                            Dim Editor As DevExpress.Xpf.Editors.DateEdit = CType(Lin.Content, DevExpress.Xpf.Editors.DateEdit)
                            wb.Worksheets.Item(0).Cells(1, cont).SetValue(Editor.EditValue)
                        ElseIf TipoControl = GetType(DevExpress.Xpf.Editors.ComboBoxEdit) Then
                            Dim Editor As DevExpress.Xpf.Editors.ComboBoxEdit = CType(Lin.Content, DevExpress.Xpf.Editors.ComboBoxEdit)
                            ' A ComboBoxEdit contributes its display text rather than its raw
                            ' value.
                            wb.Worksheets.Item(0).Cells(1, cont).SetValue(Editor.DisplayText)
                        ElseIf TipoControl = GetType(DevExpress.Xpf.Grid.LookUp.LookUpEdit) Then
                            Dim Editor As DevExpress.Xpf.Grid.LookUp.LookUpEdit = CType(Lin.Content, DevExpress.Xpf.Grid.LookUp.LookUpEdit)
                            wb.Worksheets.Item(0).Cells(1, cont).SetValue(Editor.EditValue)
                        End If
                        cont = cont + 1
                    Next
                End If
                ' Saved to the chosen path in the chosen format, then opened by the shell. Any
                ' failure during the export is shown in a message box.
                wb.SaveDocument(d.FileName, excelDocumentFormat)
                Process.Start(d.FileName)

            End If


        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try


    End Sub

#End Region

#Region " Guardar y Buscar, Actualizar"
    Sub btBuscar_ItemClick(sender As System.Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles btBuscar.ItemClick
        ' Searches without saving first. The save-and-search path passes True instead.
        _Aplicacion.LanzaBuscarNuevoRegistro(False)
    End Sub

    ''' <summary>
    ''' Disables both save buttons, then searches only when Guardar returns False. The buttons are
    ''' not re-enabled here.
    ''' </summary>
    Sub btGuardarYBuscar_ItemClick(sender As System.Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles btGuardarYBuscar.ItemClick
        btGuardar.IsEnabled = False
        btGuardarYBuscar.IsEnabled = False
        If Not _Aplicacion.Guardar(sender, e, False, True, 1) Then
            _Aplicacion.LanzaBuscarNuevoRegistro(True)
        End If
    End Sub

    Friend Sub btActualizar_ItemClick(sender As System.Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles btActualizar.ItemClick
        ' Refreshes the hosted control with both flags set to False.
        _Aplicacion.RefrescaUC(False, False)
    End Sub

#End Region


#Region " Gestión de lineas añadidas "
    ''' <summary>
    ''' Checking the button switches the selection grid to multiple-row mode, clears the selection
    ''' and shows the checkbox column. Unchecking only hides the column and keeps the selection mode
    ''' and the selected rows.
    ''' </summary>
    Private Sub btSeleccionar_CheckedChanged(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        If Not (_Aplicacion Is Nothing) AndAlso Not (_Aplicacion.GridSeleccion Is Nothing) Then
            Dim view As TableView = CType(_Aplicacion.GridSeleccion.View, TableView)
            If Not (view Is Nothing) Then
                If btSeleccionar.IsChecked Then
                    _Aplicacion.GridSeleccion.SelectionMode = MultiSelectMode.MultipleRow
                    _Aplicacion.GridSeleccion.UnselectAll()
                    view.ShowCheckBoxSelectorColumn = True
                Else
                    view.ShowCheckBoxSelectorColumn = False
                End If
            End If

        End If
    End Sub
#End Region

    ''' <summary>
    ''' Runs in the preview phase, so F1 to F12 and Key.System, which WPF reports for Alt
    ''' combinations, reach the hosted control before any child editor handles them.
    ''' </summary>
    Private Sub ContenedorAplicacion_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown

        If (e.Key = Key.F1 Or e.Key = Key.F2 Or e.Key = Key.F3 Or e.Key = Key.F4 Or e.Key = Key.F5 Or e.Key = Key.F6 Or e.Key = Key.F7 Or e.Key = Key.F8 _
                    Or e.Key = Key.F9 Or e.Key = Key.F10 Or e.Key = Key.F11 Or e.Key = Key.F12 Or e.Key = Key.System) Then
            _Aplicacion.LanzaTeclaFuncionPulsada(sender, e)
        End If
    End Sub

    Private Sub ContenedorAplicacion_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        'esto no se usa
    End Sub

End Class
