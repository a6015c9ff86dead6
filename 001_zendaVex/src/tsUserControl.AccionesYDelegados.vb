' Validates pending input before raising a form's action and print-template events, checks a
' field's uniqueness against the database, and switches its editors and grids to read-only. Before
' either event fires, the focused editor is validated and its binding pushed to the source, then
' every line grid commits its pending edit, and the event fires only if no grid reports a
' validation error. The uniqueness check runs from the private overload, which chooses the value
' by editor type and records the error, to the public overload, which runs a store query whose
' placeholder syntax depends on the connection string. Read-only handling goes from the form-wide
' overload through the list overload to the shared per-control overload. The delegate types used
' by the control's events and hooks are also declared here.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public MustInherit Class tsUserControl
Inherits UserControl

    ''' <summary>
    ''' Returns True when no row in the base table already holds valor in the item's field. In Nuevo
    ''' state any match counts as a clash. In other states the current entity's own row is excluded
    ''' by its entity key, so saving an edited record whose value did not change still passes. The
    ''' value is sent as a query parameter, while the table, field and key names are joined into the
    ''' SQL text. DataContext is late-bound and must expose an EntityKey with at least one key
    ''' value.
    ''' </summary>
    Public Function CompruebaUnico(ByVal c As tsLayoutItem, ByVal oc As System.Data.Objects.ObjectContext, ByVal valor As Object) As Boolean
        If Estado = EstadosAplicacion.Nuevo Then
            Dim parametros(0) As Object
            parametros(0) = valor
            ' This is a case-sensitive substring test on that exact text. Oracle managed
            ' connections use :0 and :1 placeholders, and every other connection uses {0} and {1}.
            If oc.Connection.ConnectionString.Contains("provider=Oracle.ManagedDataAccess.Client") Then
                ' For table CLIENTES and field NIF this builds "select CLIENTES.NIF from CLIENTES
                ' where CLIENTES.NIF = :0". Any() is True as soon as one row comes back.
                Dim existe As Boolean = oc.ExecuteStoreQuery(Of Object)("select " & NombreTablaBase & "." & c.PropiedadesTS.NombreCampo & " from " & NombreTablaBase & " where " & NombreTablaBase & "." & c.PropiedadesTS.NombreCampo & " = :0", parametros).Any()
                Return Not existe
            Else
                Dim existe As Boolean = oc.ExecuteStoreQuery(Of Object)("select " & NombreTablaBase & "." & c.PropiedadesTS.NombreCampo & " from " & NombreTablaBase & " where " & NombreTablaBase & "." & c.PropiedadesTS.NombreCampo & " = {0}", parametros).Any()
                Return Not existe
            End If
        Else
            If oc.Connection.ConnectionString.Contains("provider=Oracle.ManagedDataAccess.Client") Then
                Dim parametros(1) As Object
                parametros(0) = valor
                ' Only the first key member takes part in the exclusion. With a composite key,
                ' only that member's column is compared with <>.
                parametros(1) = Me.DataContext.entitykey.entitykeyvalues(0).value
                Dim clave As String = CStr(Me.DataContext.entitykey.entitykeyvalues(0).key)
                Dim existe As Boolean = oc.ExecuteStoreQuery(Of Object)("select " & NombreTablaBase & "." & c.PropiedadesTS.NombreCampo & " from " & NombreTablaBase & " where " & NombreTablaBase & "." & c.PropiedadesTS.NombreCampo & " = :0 and " & NombreTablaBase & "." & clave & " <> :1", parametros).Any()
                Return Not existe
            Else
                Dim parametros(1) As Object
                parametros(0) = valor
                parametros(1) = Me.DataContext.entitykey.entitykeyvalues(0).value
                Dim clave As String = CStr(Me.DataContext.entitykey.entitykeyvalues(0).key)
                Dim existe As Boolean = oc.ExecuteStoreQuery(Of Object)("select " & NombreTablaBase & "." & c.PropiedadesTS.NombreCampo & " from " & NombreTablaBase & " where " & NombreTablaBase & "." & c.PropiedadesTS.NombreCampo & " = {0} and " & NombreTablaBase & "." & clave & " <> {1}", parametros).Any()
                Return Not existe
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns True unless the item is flagged Unico and the query finds a clash. On a clash it
    ''' also adds a critical validation error tied to the editor and the item's object number. If
    ''' valor is omitted, the editor's EditValue is used. A Nothing or empty-string value skips the
    ''' query and counts as unique.
    ''' </summary>
    Private Function CompruebaUnico(ByVal c As tsLayoutItem, Optional ByVal valor As Object = Nothing) As Boolean
        Dim Resultado As Boolean
        Dim oc As System.Data.Objects.ObjectContext
        Try
            Resultado = True
            If c.PropiedadesTS.Unico Then
                ' Only the immediate base type is compared, so the context class must derive
                ' directly from ObjectContext. A deeper hierarchy, or any other kind of context,
                ' throws.
                Dim tipoContexto As Type = Contexto.GetType().BaseType
                If tipoContexto = GetType(System.Data.Objects.ObjectContext) Then
                    oc = CType(Contexto, System.Data.Objects.ObjectContext)
                Else
                    Throw New Exception("Tipo de contexto no soportado para campos únicos")
                End If
                ' Editor types are matched exactly. A CheckEdit, or a subclass of any listed
                ' editor, matches no query branch and is reported as unique.
                Dim tipo As Type = c.Content.GetType()
                If tipo = GetType(DevExpress.Xpf.Editors.CheckEdit) Then

                ElseIf tipo = GetType(DevExpress.Xpf.Editors.ButtonEdit) Then
                    Dim editor As DevExpress.Xpf.Editors.ButtonEdit = CType(c.Content, DevExpress.Xpf.Editors.ButtonEdit)
                    If valor Is Nothing Then valor = editor.EditValue
                    If valor IsNot Nothing AndAlso valor.ToString() <> "" Then Resultado = CompruebaUnico(c, oc, valor)
                    ' If valor was Nothing or empty, Resultado is still True at this point, so no
                    ' error is added.
                    If Not Resultado Then Me.ErroresValidacion.AgregaError(New ErrorValidacion(CStr(c.PropiedadesTS.NumeroObjeto), editor, "Ya existe un registro con el valor " & valor, Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), Nothing)
                ElseIf tipo = GetType(DevExpress.Xpf.Editors.TextEdit) Then
                    Dim editor As DevExpress.Xpf.Editors.TextEdit = CType(c.Content, DevExpress.Xpf.Editors.TextEdit)
                    If valor Is Nothing Then valor = editor.EditValue
                    If valor IsNot Nothing AndAlso valor.ToString() <> "" Then Resultado = CompruebaUnico(c, oc, valor)
                    If Not Resultado Then Me.ErroresValidacion.AgregaError(New ErrorValidacion(CStr(c.PropiedadesTS.NumeroObjeto), editor, "Ya existe un registro con el valor " & valor, Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), Nothing)
                ElseIf tipo = GetType(DevExpress.Xpf.Editors.DateEdit) Then
                    Dim editor As DevExpress.Xpf.Editors.DateEdit = CType(c.Content, DevExpress.Xpf.Editors.DateEdit)
                    If valor Is Nothing Then valor = editor.EditValue
                    If valor IsNot Nothing AndAlso valor.ToString() <> "" Then Resultado = CompruebaUnico(c, oc, valor)
                    ' The message formats the value with DirectCast to Date, so the value reaching
                    ' this line must be a boxed Date.
                    If Not Resultado Then Me.ErroresValidacion.AgregaError(New ErrorValidacion(CStr(c.PropiedadesTS.NumeroObjeto), editor, "Ya existe un registro con el valor " & DirectCast(valor, Date).ToShortDateString(), Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), Nothing)
                ElseIf tipo = GetType(DevExpress.Xpf.Editors.ComboBoxEdit) Then
                    Dim editor As DevExpress.Xpf.Editors.ComboBoxEdit = CType(c.Content, DevExpress.Xpf.Editors.ComboBoxEdit)
                    If valor Is Nothing Then valor = editor.EditValue
                    If valor IsNot Nothing AndAlso valor.ToString() <> "" Then Resultado = CompruebaUnico(c, oc, valor)
                    If Not Resultado Then Me.ErroresValidacion.AgregaError(New ErrorValidacion(CStr(c.PropiedadesTS.NumeroObjeto), editor, "Ya existe un registro con el valor " & valor.ToString(), Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), Nothing)
                ElseIf tipo = GetType(DevExpress.Xpf.Grid.LookUp.LookUpEdit) Then
                    Dim editor As DevExpress.Xpf.Grid.LookUp.LookUpEdit = CType(c.Content, DevExpress.Xpf.Grid.LookUp.LookUpEdit)
                    If valor Is Nothing Then valor = editor.EditValue
                    If valor IsNot Nothing AndAlso valor.ToString() <> "" Then Resultado = CompruebaUnico(c, oc, valor)
                    If Not Resultado Then Me.ErroresValidacion.AgregaError(New ErrorValidacion(CStr(c.PropiedadesTS.NumeroObjeto), editor, "Ya existe un registro con el valor " & valor.ToString(), Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), Nothing)
                End If
            End If
        Catch ex As Exception
            ' Every failure, including the unsupported-context one, is rethrown as a new Exception
            ' with the same message and the original as its inner exception.
            Throw New Exception(ex.Message, ex)
        End Try
        Return Resultado
    End Function

    ''' <summary>
    ''' Wraps the collection in a BindingList and subscribes bl_ListChanged to it. The collection
    ''' must also implement IList(Of T), or CType throws InvalidCastException. BindingList wraps the
    ''' list it is given, so items added through it land in the underlying collection.
    ''' </summary>
    Public Function Obtienebl(Of T)(ByVal Coleccion As ICollection(Of T)) As System.ComponentModel.BindingList(Of T)
        Dim bl As New System.ComponentModel.BindingList(Of T)(CType(Coleccion, IList(Of T)))
        AddHandler bl.ListChanged, AddressOf bl_ListChanged
        Return bl
    End Function

    ''' <summary>
    ''' Only ItemAdded notifications are acted on. sender.Item is late-bound, so sender must expose
    ''' an indexed Item, as BindingList does.
    ''' </summary>
    Private Sub bl_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs)
        If e.ListChangedType = System.ComponentModel.ListChangedType.ItemAdded Then
            Dim entidad As Object = Me.DataContext
            Dim propiedad As System.Reflection.PropertyInfo = entidad.GetType().GetProperty("direcciones")
            Dim parametros(0) As Object
            parametros(0) = sender.Item(e.NewIndex)
        End If
    End Sub

    ''' <summary>
    ''' Toolbar handler that raises EjecutarAccion with idAccion once pending input is flushed and
    ''' validated. Any exception goes to DelegadoErrorNoControlado when one is set and is then shown
    ''' in a message box, so it never reaches the bar item.
    ''' </summary>
    Public Sub LanzaEjecutaAccion(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByVal idAccion As Integer)
        Try
            Dim c As DevExpress.Xpf.Editors.BaseEdit
            c = Nothing
            ' FindParentObject walks up from the keyboard-focused element to the nearest BaseEdit.
            ' Any failure is swallowed and leaves c as Nothing, which skips the whole editor step.
            Try
                'El control con el foco
                c = DevExpress.Xpf.Core.Native.LayoutHelper.FindParentObject(Of DevExpress.Xpf.Editors.BaseEdit)(Keyboard.FocusedElement)
            Catch ex As Exception
            End Try
            Me.ErroresValidacion.LimpiarErrores(True)
            If (Not c Is Nothing) Then
                Dim tipo As Type
                tipo = c.GetType
                ' The type list is matched exactly, so a subclass of these editors gets neither
                ' validation nor a source update here.
                If tipo = GetType(DevExpress.Xpf.Editors.TextEdit) OrElse tipo = GetType(DevExpress.Xpf.Editors.PasswordBoxEdit) OrElse tipo = GetType(DevExpress.Xpf.Editors.ButtonEdit) OrElse tipo = GetType(DevExpress.Xpf.Editors.DateEdit) OrElse tipo = GetType(DevExpress.Xpf.Editors.ComboBoxEdit) OrElse tipo = GetType(DevExpress.Xpf.Grid.LookUp.LookUpEdit) Then
                    Dim be As System.Windows.Data.BindingExpression
                    be = CType(c, FrameworkElement).GetBindingExpression(DevExpress.Xpf.Editors.BaseEdit.EditValueProperty)
                    ' With ComportamientoValidacion 0, the editor validates before its value is
                    ' pushed. With any other value, the bound property is updated first and then
                    ' the editor validates.
                    If Configuracion.ComportamientoValidacion = 0 Then
                        'Validamos en el componente
                        c.DoValidate()
                        'Si hay error saldra pasando losc ontetroles
                        'Actuaalizamos el origen ya que no se hace automaticamente, para que los botones de guardar y actuaizar se pulsen bien
                        If Not be Is Nothing AndAlso be.IsDirty Then
                            ' Only a dirty binding is pushed. An editor whose EditValue has no
                            ' binding gives be = Nothing and is skipped.
                            be.UpdateSource()
                        End If

                    Else
                        If Not be Is Nothing AndAlso be.IsDirty Then
                            be.UpdateSource()
                        End If
                        'Validamos en el componente
                        c.DoValidate()

                    End If

                ElseIf tipo = GetType(DevExpress.Xpf.Editors.CheckEdit) Then
                    'Esto debe ser notify propertu changedestonces no hay qe hacer nada

                End If
            End If

            'Si el control con el foco es un grid y no esta en modo edicion permitimos las acciones.
            Dim ConErroresValidacion As Boolean
            ConErroresValidacion = False

            ' Every grid in Lineas commits its pending edit, even after an earlier grid has
            ' failed, so each grid shows its own error. One error in any grid blocks the event.
            For Each g As tsGridControl In Me.Lineas
                g.View.CommitEditing()
                If g.View.HasValidationError Then
                    ConErroresValidacion = True
                End If
            Next
            If Not ConErroresValidacion Then
                ' Only grid validation errors gate the event. The result of the focused editor's
                ' DoValidate is not checked here.
                RaiseEvent EjecutarAccion(sender, e, idAccion)
            End If
        Catch ex As Exception
            If Not DelegadoErrorNoControlado Is Nothing Then
                DelegadoErrorNoControlado.Invoke(Me, ex)
            End If
            DevExpress.Xpf.Core.DXMessageBox.Show("Error en LanzaEjecutaAccion " & ex.Message, "Error")


        End Try
    End Sub

    ''' <summary>
    ''' Follows LanzaEjecutaAccion step for step, including the ComportamientoValidacion ordering
    ''' and the grid commit loop, but raises ImprimirPlantilla with idPlantilla. Any change to one
    ''' method's sequence leaves the other behaving differently.
    ''' </summary>
    Public Sub LanzaImprimirPlantilla(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByVal idPlantilla As Integer)
        Try
            Dim c As DevExpress.Xpf.Editors.BaseEdit
            c = Nothing
            Try
                'El control con el foco
                c = DevExpress.Xpf.Core.Native.LayoutHelper.FindParentObject(Of DevExpress.Xpf.Editors.BaseEdit)(Keyboard.FocusedElement)
            Catch ex As Exception
            End Try
            Me.ErroresValidacion.LimpiarErrores(True)
            If (Not c Is Nothing) Then
                Dim tipo As Type
                tipo = c.GetType
                If tipo = GetType(DevExpress.Xpf.Editors.TextEdit) OrElse tipo = GetType(DevExpress.Xpf.Editors.PasswordBoxEdit) OrElse tipo = GetType(DevExpress.Xpf.Editors.ButtonEdit) OrElse tipo = GetType(DevExpress.Xpf.Editors.DateEdit) OrElse tipo = GetType(DevExpress.Xpf.Editors.ComboBoxEdit) OrElse tipo = GetType(DevExpress.Xpf.Grid.LookUp.LookUpEdit) Then
                    Dim be As System.Windows.Data.BindingExpression
                    be = CType(c, FrameworkElement).GetBindingExpression(DevExpress.Xpf.Editors.BaseEdit.EditValueProperty)
                    If Configuracion.ComportamientoValidacion = 0 Then
                        'Validamos en el componente
                        c.DoValidate()
                        'Si hay error saldra pasando losc ontetroles
                        'Actuaalizamos el origen ya que no se hace automaticamente, para que los botones de guardar y actuaizar se pulsen bien
                        If Not be Is Nothing AndAlso be.IsDirty Then
                            be.UpdateSource()
                        End If

                    Else
                        If Not be Is Nothing AndAlso be.IsDirty Then
                            be.UpdateSource()
                        End If
                        'Validamos en el componente
                        c.DoValidate()

                    End If

                ElseIf tipo = GetType(DevExpress.Xpf.Editors.CheckEdit) Then
                    'Esto debe ser notify propertu changedestonces no hay qe hacer nada

                End If
            End If

            'Si el control con el foco es un grid y no esta en modo edicion permitimos las acciones.
            Dim ConErroresValidacion As Boolean
            ConErroresValidacion = False

            For Each g As tsGridControl In Me.Lineas
                g.View.CommitEditing()
                If g.View.HasValidationError Then
                    ConErroresValidacion = True
                End If
            Next
            If Not ConErroresValidacion Then
                RaiseEvent ImprimirPlantilla(sender, e, idPlantilla)
            End If

        Catch ex As Exception
            ' As in LanzaEjecutaAccion, errors go to the unhandled-error delegate when one is set,
            ' and a message box is always shown.
            If Not DelegadoErrorNoControlado Is Nothing Then
                DelegadoErrorNoControlado.Invoke(Me, ex)
            End If
            DevExpress.Xpf.Core.DXMessageBox.Show("Error en LanzaImprimirPlantilla " & ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the bytes of a zip archive holding one entry named NombreFicheroInterno, containing
    ''' Cadena as UTF-8. For example, "abc" gives an entry whose content is the three bytes 61 62
    ''' 63. BinaryWriter.Write on a byte array writes the raw bytes with no length prefix.
    ''' </summary>
    Public Shared Function ComprimirCadena(ByVal Cadena As String, ByVal NombreFicheroInterno As String) As Byte()
        Dim ms As New System.IO.MemoryStream()
        ' leaveOpen is True, so disposing the archive writes its central directory without closing
        ' the MemoryStream. ToArray must therefore come after zip.Dispose, or the bytes would be
        ' an incomplete archive.
        Dim zip As New System.IO.Compression.ZipArchive(ms, System.IO.Compression.ZipArchiveMode.Create, True)
        Dim entrada As System.IO.Compression.ZipArchiveEntry = zip.CreateEntry(NombreFicheroInterno)
        Dim flujo As System.IO.Stream = entrada.Open()
        Dim escritor As New System.IO.BinaryWriter(flujo)
        escritor.Write(System.Text.Encoding.UTF8.GetBytes(Cadena))
        escritor.Close()
        flujo.Close()
        zip.Dispose()
        ms.Seek(0, System.IO.SeekOrigin.Begin)
        Return ms.ToArray()
    End Function

    ''' <summary>
    ''' Applies the shared overload to each item's Content. An exception on one control is swallowed
    ''' so that the remaining items are still processed. For example, content without an IsReadOnly
    ''' member throws when it is late-bound.
    ''' </summary>
    Public Sub EstableceSoloLectura(ByVal ListaControles As List(Of tsLayoutItem), Optional ByVal SoloLectura As Boolean = True)
        Dim control As Object
        For Each item As tsLayoutItem In ListaControles
            control = item.Content
            Try
                EstableceSoloLectura(control, SoloLectura)
            Catch ex As Exception
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Border content is left alone. A tsGridControl uses its own parameterless
    ''' EstableceSoloLectura and ignores SoloLectura. All other controls get IsReadOnly through late
    ''' binding, so the control must have that member. The type tests below are exact, so subclasses
    ''' of these editors only get IsReadOnly.
    ''' </summary>
    Public Shared Sub EstableceSoloLectura(ByVal Control As Object, ByVal SoloLectura As Boolean)
        If Not (Control.GetType() Is GetType(Border)) Then
            If Control.GetType() Is GetType(tsGridControl) Then
                CType(Control, tsGridControl).EstableceSoloLectura()
            Else
                Control.isreadonly = SoloLectura
                If Control.GetType() Is GetType(DevExpress.Xpf.Editors.ComboBoxEdit) Then
                    Dim combo As DevExpress.Xpf.Editors.ComboBoxEdit = CType(Control, DevExpress.Xpf.Editors.ComboBoxEdit)
                    ' Buttons take the inverse of SoloLectura, so calling with False enables them
                    ' again.
                    For Each boton As DevExpress.Xpf.Editors.ButtonInfoBase In combo.Buttons
                        boton.IsEnabled = Not SoloLectura
                    Next
                End If
                If Control.GetType() Is GetType(DevExpress.Xpf.Editors.ButtonEdit) Then
                    Dim editor As DevExpress.Xpf.Editors.ButtonEdit = CType(Control, DevExpress.Xpf.Editors.ButtonEdit)
                    For Each boton As DevExpress.Xpf.Editors.ButtonInfoBase In editor.Buttons
                        boton.IsEnabled = Not SoloLectura
                    Next
                End If
                If Control.GetType() Is GetType(DevExpress.Xpf.Editors.DateEdit) Then
                    Dim fecha As DevExpress.Xpf.Editors.DateEdit = CType(Control, DevExpress.Xpf.Editors.DateEdit)
                    ' Turning AllowDefaultButton off removes the date editor's default drop-down
                    ' button while it is read-only.
                    fecha.AllowDefaultButton = Not SoloLectura
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Switches the whole form to read-only: the ControlesTS editors, editing in every line grid,
    ''' the first context-menu item of each grid, and, unless PermitirGuardar is True, the save,
    ''' save-and-search and delete buttons. This path only switches things off and restores none of
    ''' them.
    ''' </summary>
    Public Sub EstableceSoloLectura(Optional ByVal PermitirGuardar As Boolean = False)
        Me.EstableceSoloLectura(ControlesTS, True)
        For Each g As tsGridControl In Lineas
            g.View.AllowEditing = False
            If g.ContextMenu IsNot Nothing AndAlso g.ContextMenu.HasItems Then
                ' Only the first context-menu item is disabled, and it must be a MenuItem or CType
                ' throws. Any other items stay enabled.
                Dim opcion As MenuItem = CType(g.ContextMenu.Items(0), MenuItem)
                opcion.IsEnabled = False
            End If
        Next
        If Not PermitirGuardar Then
            ContenedorAplicacion.btGuardar.IsEnabled = False
            ContenedorAplicacion.btGuardarYBuscar.IsEnabled = False
            ContenedorAplicacion.btEliminar.IsEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' The ByRef Cancelar, MensajesError and OmitirPreguntaContinuar parameters let a handler veto
    ''' the delete and pass messages and choices back to the caller.
    ''' </summary>
    Public Delegate Sub AntesEliminarEventHandler(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, ByRef OmitirPreguntaContinuar As Boolean)
    Public Delegate Sub AntesGuardarEventHandler(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, ByVal EliminacionManual As Integer)
    Public Delegate Sub Ayuda(ByVal Codigo As String)
    Public Delegate Sub BotonNuevoPulsadoEventHandler()
    Public Delegate Sub CampoActualizadoEventHandler(ByVal sender As Object, ByVal e As System.Windows.Data.DataTransferEventArgs)
    Public Delegate Sub ContenedorAplicacionEstablecidoEventHandler()
    ''' <summary>
    ''' The handler receives the form and whether to lock or unlock, and returns a tsBloqueo.
    ''' </summary>
    Public Delegate Function DelegadoBloqueo(ByVal Aplicacion As tsUserControl, ByVal Bloquear As Boolean) As tsBloqueo
    Public Delegate Sub DespuesCancelarGuardarEventHandler(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByVal OpcionGuardado As Integer)
    Public Delegate Sub DespuesEliminarEventHandler(ByVal sender As Object)
    Public Delegate Sub DespuesGuardarEventHandler(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByVal OpcionGuardado As Integer)
    Public Delegate Function Diseño(ByVal bd As Object, ByVal Operacion As OperacionDiseñoEnum, ByVal CodigoAplicacion As String, ByRef Descripcion As String, ByRef TodosUsuarios As Boolean, ByVal DiseñoRejillas As Byte()) As Byte()
    Public Delegate Sub EjecutarAccionEventHandler(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByVal idAccion As Integer)
    Public Delegate Sub EnlazarEventHandler(ByVal Celda As DevExpress.Xpf.Grid.EditGridCellData, ByVal Defecto As Boolean)
    Public Delegate Sub ErrorGuardandoEventHandler(ByVal sender As Object, ByVal ex As Exception, ByVal OpcionGuardado As Integer)
    ''' <summary>
    ''' DelegadoErrorNoControlado, invoked in both Lanza handlers' catch blocks, is of this type and
    ''' receives the form and the exception.
    ''' </summary>
    Public Delegate Sub ErrorNoControlado(ByVal Aplicacion As tsUserControl, ByVal ex As Exception)
    Public Delegate Sub EstadoCambiadoEventHandler(ByVal EstadoAnterior As EstadosAplicacion, ByVal EstadoNuevo As EstadosAplicacion)
    ''' <summary>
    ''' This signature matches the RaiseEvent ImprimirPlantilla call in LanzaImprimirPlantilla,
    ''' which passes the bar item's sender, its event args and the template id.
    ''' </summary>
    Public Delegate Sub ImprimirPlantillaEventHandler(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByVal idPlantilla As Integer)
    Public Delegate Sub OtrosParametrosEstablecidoEventHandler()
    Public Delegate Sub TeclaFuncionPulsadaEventHandler(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
    ''' <summary>
    ''' The ByRef ErrorValidacion and ValorOriginalCambiado parameters let a handler pass a
    ''' validation error and a replacement value back to the caller.
    ''' </summary>
    Public Delegate Sub ValidarControlEventHandler(ByVal sender As Object, ByVal e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ErrorValidacion As ErrorValidacion, ByRef ValorOriginalCambiado As Object)

End Class
