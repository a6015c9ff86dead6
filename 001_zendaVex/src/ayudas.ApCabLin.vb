' Checks data typed into an ApCabLin screen and opens such a screen in its own window. Grid rows
' are checked as they are validated, against the required and unique columns listed in the grid's
' properties. A failure becomes a critical row error and is recorded in ErroresValidacion, and a
' pass clears that grid's entry. Layout items marked Unico are checked against the database: the
' private CompruebaUnico opens a connection of the configured kind and reads the editor's value,
' then the public overload runs a select on the base table and reports uniqueness when no row
' comes back. AbrirUcCLVentana builds the ApCabLin and its container, checks permissions, loads
' data and sets the state the uniqueness query later depends on.
Imports System.Data.Common
Imports System.Data.Entity
Imports System.Data.Entity.Core.Metadata.Edm
Imports System.Data.Objects
Imports System.Data.Objects.DataClasses
Imports System.Linq
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Export
Imports DevExpress.Utils
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Validation
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Printing
Imports DevExpress.XtraEditors.DXErrorProvider
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports PKICOAS
Imports norbeno
Imports norbeno.bbdd
Imports norbeno.Datos
Imports norbeno.Enumeraciones
Imports System.Data.Objects.DataClasses.EntityObject

Partial Public Class ApCabLin

#Region "Funciones auxiliares del ApCabLin"

#Region "Eventos válidácion y Errores En Los GridControl"
    ''' <summary>
    ''' Any exception raised below ends in the Catch, whether a check throws it or a reflection
    ''' lookup fails. The Catch marks the row invalid and records the message, so the error text
    ''' shown is always the exception's message.
    ''' </summary>
    Private Sub _tv_ValidateRow(sender As Object, e As GridRowValidationEventArgs)
        Dim _tv = CType(sender, TableView)
        ' This cast runs before the Try, so a view whose grid is not a tsGridControl throws out of
        ' the handler instead of marking the row invalid.
        Dim gc As tsGridControl = CType(_tv.Grid, tsGridControl)
        Dim EO As EntityObject = Nothing
        Try
            ' When no row object comes back, every check is skipped and the grid's error entry is
            ' cleared as if the row were valid.
            EO = gc.GetRow(e.RowHandle)
            If EO IsNot Nothing Then

                'Comprobaciones relativas a campos obligatorios
                If gc.PropiedadesTSGC.CamposObligatorios IsNot Nothing Then
                    ' CamposObligatorios holds property names separated by commas. For example,
                    ' "Codigo,Nombre" gives two names. Split does not trim, so a space after a
                    ' comma becomes part of the name and the lookup fails.
                    If gc.PropiedadesTSGC.CamposObligatorios.ToString <> "" Then
                        Dim camposAcomprobar As String() = gc.PropiedadesTSGC.CamposObligatorios.Split(","c)
                        For Each campo As String In camposAcomprobar
                            Dim valor As Object = Nothing
                            Try
                                ' GetProperty returns Nothing for an unknown name, so GetValue
                                ' throws NullReferenceException. That exception is turned into the
                                ' message about a field that cannot be required.
                                valor = EO.GetType().GetProperty(campo).GetValue(EO)
                            Catch ex As NullReferenceException
                                Throw New Exception("El campo " & campo & " no existe y no puede ponerse como obligatorio.")
                            End Try
                            ' The message uses the column header, so each listed field also needs
                            ' a grid column of that name.
                            If valor Is Nothing Then Throw New Exception("El campo " & gc.Columns(campo).Header & " es obligatorio.")
                            ' An integer 0 counts as missing, the same as Nothing, so a key column
                            ' left at 0 fails. Other types, such as an empty string, pass this
                            ' check.
                            If valor.GetType() Is GetType(Integer) Or valor.GetType() Is GetType(Int32) Then
                                If CInt(valor) = 0 Then Throw New Exception("El campo " & gc.Columns(campo).Header & " es obligatorio.")
                            End If
                        Next
                    End If
                End If

                'Comprobaciones relativas a campos únicos
                If gc.PropiedadesTSGC.CamposUnicos IsNot Nothing Then
                    If gc.PropiedadesTSGC.CamposUnicos.ToString <> "" Then
                        ' The unique list uses the same comma-separated format as the required
                        ' list.
                        Dim camposAcomprobar As String() = gc.PropiedadesTSGC.CamposUnicos.Split(","c)
                        If camposAcomprobar.Length > 0 Then
                            EO = gc.GetRow(e.RowHandle)
                            If EO IsNot Nothing Then
                                For Each campo As String In camposAcomprobar
                                    Dim i = 0
                                    Dim valor As Object = Nothing
                                    If EO IsNot Nothing Then
                                        ' An unknown property name throws here without a dedicated
                                        ' message. The outer Catch reports the runtime's message.
                                        valor = EO.GetType().GetProperty(campo).GetValue(EO)
                                        ' Only this row's string is trimmed, not the other rows'
                                        ' values. A current value of "A " matches another row's
                                        ' "A", but a current "A" does not match another row's "A
                                        ' ".
                                        If valor IsNot Nothing AndAlso valor.GetType Is GetType(String) Then
                                            valor = valor.ToString.Trim
                                        End If
                                        ' Rows are scanned by list index from 0, and the row being
                                        ' validated is skipped by its handle. The loop stops at
                                        ' the first index that yields no row. For example, with
                                        ' three rows and the current one at index 1, indexes 0 and
                                        ' 2 are compared and index 3 ends the scan.
                                        Do
                                            If gc.GetRowHandleByListIndex(i) <> e.RowHandle Then
                                                Dim otro As EntityObject = gc.GetRowByListIndex(i)
                                                If otro IsNot Nothing Then
                                                    ' The first duplicate throws at once, so only one
                                                    ' duplicated column is reported per validation.
                                                    If valor = otro.GetType().GetProperty(campo).GetValue(otro) Then
                                                        Throw New Exception("No se permite valores duplicados en la columna " & gc.Columns(campo).Header)
                                                    End If
                                                Else
                                                    Exit Do
                                                End If
                                            End If
                                            i = i + 1
                                        Loop
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If

            End If

            ' Reached only when every check passed. The entry is keyed by the grid's object
            ' number, so only this grid's earlier error is removed.
            ErroresValidacion.EliminaError(gc.PropiedadesTS.NumeroObjeto)
        Catch ex As Exception
            ' The error is set on the row with critical severity and also added to
            ' ErroresValidacion so the screen's message panel lists it. Handled stops further
            ' processing of the event.
            e.IsValid = False
            e.SetError(ex.Message, ErrorType.Critical)
            Dim Ev As New ErrorValidacion(gc.PropiedadesTS.NumeroObjeto, sender, ex.Message, Nothing, ErrorType.Critical)
            Me.ErroresValidacion.AgregaError(Ev, Nothing)
            e.Handled = True
        End Try
    End Sub
    ''' <summary>
    ''' NoAction keeps the grid from showing its own exception dialog for the invalid row, because
    ''' ValidateRow has already set and recorded the message.
    ''' </summary>
    Private Sub _tv_InvvalidRowException(sender As Object, e As InvalidRowExceptionEventArgs)
        e.ExceptionMode = ExceptionMode.NoAction
    End Sub

    'Tipos 
    'Usando la BD
    Private Function CompruebaUnico(c As tsLayoutItem, Optional valor As Object = Nothing) As Boolean
        ' Returns True when the item is not marked Unico, when its editor type is not handled
        ' below, or when the value is empty. Otherwise it returns the database result, and a clash
        ' also adds an error. The Finally disposes the connection on every path.
        Dim bd As DbConnection = Nothing
        Try
            CompruebaUnico = True
            If c.PropiedadesTS.Unico Then
                Dim micon As DbCommand
                ' The connection class follows the configured database kind for NumeroBD. An
                ' unhandled kind throws, and the Catch rewraps that error.
                Select Case dcn.BasesDatos(NumeroBD).Tipo
                    Case TipoBD.MySQL
                        Dim pasw As String = dcn.BasesDatos(NumeroBD).Password
                        bd = New MySqlConnection(GeneraConnectionStringMySQL(dcn.BasesDatos(NumeroBD).Servidor, dcn.BasesDatos(NumeroBD).DataBase, dcn.BasesDatos(NumeroBD).Usuario, pasw, dcn.BasesDatos(NumeroBD).Puerto, dcn.BasesDatos(NumeroBD).SegundosTimeout, dcn.BasesDatos(NumeroBD).Pooling, dcn.BasesDatos(NumeroBD).SSL, dcn.BasesDatos(NumeroBD).FicheroCertificado, dcn.BasesDatos(NumeroBD).PasswordCertificado))
                    Case TipoBD.LocalDB
                        bd = New System.Data.SqlClient.SqlConnection(GeneraConnectionStringLocalDB(dcn.BasesDatos(NumeroBD).Servidor, dcn.BasesDatos(NumeroBD).DataBase))
                    Case TipoBD.SQLServer
                        bd = New System.Data.SqlClient.SqlConnection(GeneraConnectionStringSQLServer(dcn.BasesDatos(NumeroBD).Servidor, dcn.BasesDatos(NumeroBD).DataBase, dcn.BasesDatos(NumeroBD).Usuario, dcn.BasesDatos(NumeroBD).Password, dcn.BasesDatos(NumeroBD).Puerto))
                    Case TipoBD.Oracle
                        bd = New OracleConnection(GeneraConnectionStringOracle(dcn.BasesDatos(NumeroBD).Servidor, dcn.BasesDatos(NumeroBD).DataBase, dcn.BasesDatos(NumeroBD).Usuario, dcn.BasesDatos(NumeroBD).Password, dcn.BasesDatos(NumeroBD).Puerto, dcn.BasesDatos(NumeroBD).SegundosTimeout, dcn.BasesDatos(NumeroBD).Pooling, dcn.BasesDatos(NumeroBD).SSL, dcn.BasesDatos(NumeroBD).FicheroCertificado, dcn.BasesDatos(NumeroBD).PasswordCertificado))
                    Case Else
                        Throw New Exception("Tipo de BD aún no implementado")
                End Select
                ' The opened connection is passed to the overload, which only creates commands on
                ' it; opening and disposing stay here.
                bd.Open()
                micon = bd.CreateCommand
                ' Cases compare the exact runtime type, so a subclass of a listed editor matches
                ' none of them and the result stays True. A CheckEdit is deliberately matched and
                ' never queried.
                Dim tipo As Type = c.Content.GetType()
                Select Case tipo
                    Case GetType(CheckEdit)
                    Case GetType(ButtonEdit)
                        Dim o = CType(c.Content, ButtonEdit)
                        ' A value passed by the caller takes precedence; the editor's EditValue is
                        ' read only when none was given. A Nothing or empty-text value skips the
                        ' query.
                        If valor Is Nothing Then valor = o.EditValue
                        If valor IsNot Nothing Then
                            If valor.ToString <> "" Then CompruebaUnico = CompruebaUnico(c, bd, valor)
                        End If
                        If CompruebaUnico = False Then
                            ' The text and button editor messages include the clashing value. The
                            ' date, combo and lookup messages below do not.
                            Dim EV As New ErrorValidacion(c.PropiedadesTS.NumeroObjeto, o, "Ya existe un registro con el valor " & valor, Nothing, ErrorType.Critical)
                            Me.ErroresValidacion.AgregaError(EV, Nothing)
                        End If
                    Case GetType(TextEdit)
                        Dim o = CType(c.Content, TextEdit)
                        If valor Is Nothing Then valor = o.EditValue
                        If valor IsNot Nothing Then
                            If valor.ToString <> "" Then CompruebaUnico = CompruebaUnico(c, bd, valor)
                        End If
                        If CompruebaUnico = False Then
                            Dim EV As New ErrorValidacion(c.PropiedadesTS.NumeroObjeto, o, "Ya existe un registro con el valor " & valor, Nothing, ErrorType.Critical)
                            Me.ErroresValidacion.AgregaError(EV, Nothing)
                        End If
                    Case GetType(DateEdit)
                        Dim o = CType(c.Content, DateEdit)
                        If valor Is Nothing Then valor = o.EditValue
                        If valor IsNot Nothing Then
                            If valor.ToString <> "" Then CompruebaUnico = CompruebaUnico(c, bd, valor)
                        End If
                        If CompruebaUnico = False Then
                            Dim EV As New ErrorValidacion(c.PropiedadesTS.NumeroObjeto, o, "Ya existe un registro con el mismo valor", Nothing, ErrorType.Critical)
                            Me.ErroresValidacion.AgregaError(EV, Nothing)
                        End If
                    Case GetType(ComboBoxEdit)
                        Dim o = CType(c.Content, ComboBoxEdit)
                        If valor Is Nothing Then valor = o.EditValue
                        If valor IsNot Nothing Then
                            If valor.ToString <> "" Then CompruebaUnico = CompruebaUnico(c, bd, valor)
                        End If
                        If CompruebaUnico = False Then
                            Dim EV As New ErrorValidacion(c.PropiedadesTS.NumeroObjeto, o, "Ya existe un registro con el mismo valor", Nothing, ErrorType.Critical)
                            Me.ErroresValidacion.AgregaError(EV, Nothing)
                        End If
                    Case GetType(DevExpress.Xpf.Grid.LookUp.LookUpEdit)
                        Dim o = CType(c.Content, DevExpress.Xpf.Grid.LookUp.LookUpEdit)
                        If valor Is Nothing Then valor = o.EditValue
                        If valor IsNot Nothing Then
                            If valor.ToString <> "" Then CompruebaUnico = CompruebaUnico(c, bd, valor)
                        End If
                        If CompruebaUnico = False Then
                            Dim EV As New ErrorValidacion(c.PropiedadesTS.NumeroObjeto, o, "Ya existe un registro con el mismo valor", Nothing, ErrorType.Critical)
                            Me.ErroresValidacion.AgregaError(EV, Nothing)
                        End If
                End Select
            End If
        Catch ex As Exception
            ' Any failure, including from the overload, is rethrown with the same message and the
            ' original as inner exception.
            Throw New Exception(ex.Message, ex)
        Finally
            ' The connection opened for the check is closed whatever its result.
            If bd IsNot Nothing Then bd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Selects the field from NombreTablaBase where it equals the value and returns True when the
    ''' reader has no rows, meaning the value is unique. A field name ending in "_Nulable" loses
    ''' that suffix: "Fecha_Nulable" has 13 characters, and 13 - 8 = 5 leaves "Fecha".
    ''' </summary>
    Public Function CompruebaUnico(c As tsLayoutItem, bd As DbConnection, valor As Object) As Boolean
        Try
            Dim campito As String = c.PropiedadesTS.NombreCampo
            If campito.EndsWith("_Nulable") Then
                campito = campito.Substring(0, campito.Length - 8)
            End If
            ' Matched on the exact connection class. MySQL and SQL Server use @-prefixed
            ' parameters, and Oracle uses a colon prefix.
            Select Case bd.GetType
                Case GetType(MySqlConnection)
                    Dim micon As MySqlCommand = New MySqlCommand
                    ' The command is replaced by one created from the passed connection, so it
                    ' runs on that open connection.
                    micon = bd.CreateCommand
                    ' With MySQL, a new record, one without an entity key or a screen without an
                    ' index field is checked against the whole table. Otherwise the row whose index
                    ' field equals the current key is left out, so a record being edited never
                    ' clashes with its own stored value.
                    If Estado = EstadosCablin.Nuevo OrElse DataContext.entitykey Is Nothing OrElse IApCL.CampoIndice = "" Then
                        micon.CommandText = "select " & NombreTablaBase & "." & campito & " from " & NombreTablaBase & " where " & NombreTablaBase & "." & campito & " = @Campo"
                        micon.Parameters.AddWithValue("Campo", valor)
                    Else
                        micon.CommandText = "select " & NombreTablaBase & "." & campito & " from " & NombreTablaBase & " where " & NombreTablaBase & "." & campito & " = @Campo and " & NombreTablaBase & "." & IApCL.CampoIndice & " <> @Indice"
                        micon.Parameters.AddWithValue("Campo", valor)
                        ' Only the first key value is used, so the index field is compared against
                        ' a single-column key.
                        micon.Parameters.AddWithValue("Indice", DataContext.entitykey.entitykeyvalues(0).value)
                    End If
                    ' Only HasRows is read, so a single matching row is enough to make the result
                    ' False.
                    Using myr As MySqlDataReader = micon.ExecuteReader(System.Data.CommandBehavior.SequentialAccess)
                        Return myr.HasRows = False
                    End Using
                Case GetType(System.Data.SqlClient.SqlConnection)
                    Dim micon As New System.Data.SqlClient.SqlCommand
                    micon = bd.CreateCommand
                    ' For SQL Server and Oracle, only the Nuevo state and a screen without an index
                    ' field skip the key. In every other state DataContext.entitykey must be set
                    ' before this call.
                    If Estado = EstadosCablin.Nuevo OrElse IApCL.CampoIndice = "" Then
                        micon.CommandText = "select " & NombreTablaBase & "." & campito & " from " & NombreTablaBase & " where " & NombreTablaBase & "." & campito & " = @Campo"
                        micon.Parameters.AddWithValue("Campo", valor)
                    Else
                        micon.CommandText = "select " & NombreTablaBase & "." & campito & " from " & NombreTablaBase & " where " & NombreTablaBase & "." & campito & " = @Campo and " & NombreTablaBase & "." & IApCL.CampoIndice & " <> @Indice"
                        micon.Parameters.AddWithValue("Campo", valor)
                        micon.Parameters.AddWithValue("Indice", DataContext.entitykey.entitykeyvalues(0).value)
                    End If
                    Using myr As System.Data.SqlClient.SqlDataReader = micon.ExecuteReader(System.Data.CommandBehavior.SequentialAccess)
                        Return myr.HasRows = False
                    End Using
                Case GetType(OracleConnection)
                    Dim micon As New OracleCommand
                    micon = bd.CreateCommand
                    ' As with SQL Server, only the Nuevo state or a missing index field skips the
                    ' key. Other states need DataContext.entitykey set.
                    If Estado = EstadosCablin.Nuevo OrElse IApCL.CampoIndice = "" Then
                        micon.CommandText = "select " & NombreTablaBase & "." & campito & " from " & NombreTablaBase & " where " & NombreTablaBase & "." & campito & " = :Campo"
                        micon.Parameters.Add("Campo", valor)
                    Else
                        micon.CommandText = "select " & NombreTablaBase & "." & campito & " from " & NombreTablaBase & " where " & NombreTablaBase & "." & campito & " = :Campo and " & NombreTablaBase & "." & IApCL.CampoIndice & " <> :Indice"
                        micon.Parameters.Add("Campo", valor)
                        micon.Parameters.Add("Indice", DataContext.entitykey.entitykeyvalues(0).value)
                    End If
                    Using myr As OracleDataReader = micon.ExecuteReader(System.Data.CommandBehavior.SequentialAccess)
                        Return myr.HasRows = False
                    End Using
                Case Else
                    Throw New Exception("Tipo de BD no soportado")
            End Select
        Catch ex As Exception
            ' Rethrows to the caller, normally the private CompruebaUnico, which wraps it again.
            Throw ex
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Opens the screen in its own window, in no document group (its panel is never shown), so no
    ''' other tab is refreshed after saving. Returns Nothing when any
    ''' step fails, after showing a message.
    ''' </summary>
    Public Shared Function AbrirUcCLVentana(Aplicacion As IApCabLin, dcfg As DatosConfiguracionCliente, dcn As DatosConexionCliente, NumeroBD As Integer, dsc As DatosSesionCliente, OtrosParametros As String, ValorCampoIndice As Object, Optional SoloUnNuevo As Boolean = True, Optional FuncionAyuda As Ayuda = Nothing, Optional FuncionDiseño As Diseño = Nothing, Optional FuncionErrorNoControlado As ErrorNoControlado = Nothing) As dxwGenerica
        Try
            Dim Apcl As ApCabLin = Nothing
            ' The application is passed as both of its first two arguments, and the document group
            ' is cleared so no tab is refreshed after saving.
            Apcl = New ApCabLin(Aplicacion, Aplicacion, Nothing, dcfg, dcn, NumeroBD, dsc, OtrosParametros) With {.DelegadoAyuda = FuncionAyuda, .DelegadoDiseño = FuncionDiseño, .DelegadoErrorNoControlado = FuncionErrorNoControlado, .GrupoDocumentos = Nothing}
            Aplicacion.EstableceApCabLin(Apcl)
            Apcl.Titulo = Aplicacion.Titulo
            Apcl.PermisosConcedidos = Aplicacion.ObtienePermisos()
            ' Without the Consultar permission the window is never built. The PERMISO_DENEGADO
            ' code picks the "Permiso Denegado" warning in the Catch.
            If Not Apcl.PermisosConcedidos.Consultar Then Throw New TSException("No tiene permiso para abrir esta aplicación", "PERMISO_DENEGADO", Nothing)
            ' SinDatos covers the loading steps. The final state is set only after the data
            ' context is in place.
            Apcl.Estado = EstadosCablin.SinDatos
            Dim gr As ContenedorCabLin
            gr = New ContenedorCabLin(Apcl, Aplicacion, Nothing)
            gr.btAyuda.IsVisible = FuncionAyuda IsNot Nothing
            gr.MenuDiseño.IsVisible = FuncionDiseño IsNot Nothing
            ' The validation list is bound to the container's message panel. It must exist before
            ' loading, because validation handlers add errors to it.
            Apcl.ErroresValidacion = New ErroresValidacion(gr.lpMensajes)
            Apcl.EstableceDataContext(ValorCampoIndice, False)
            Apcl.EstableceOrigenDatosAuxiliares(False)
            Dim ur As UserControl = CType(Aplicacion, UserControl)
            Apcl.LanzaEventoCargado()
            If Not Apcl.PermisosConcedidos.Exportar Then
                Apcl.ContenedorCL.btExportar.IsEnabled = False
            End If
            ' A screen with an index field becomes ModificandoRegistro when a key value was given
            ' and Nuevo when none was. A screen without an index field becomes
            ' AplicacionSinIndice. CompruebaUnico uses this state to decide whether to leave the
            ' current key out of the query.
            If Apcl.IApCL.CampoIndice <> "" Then
                If ValorCampoIndice IsNot Nothing Then
                    Apcl.Estado = EstadosCablin.ModificandoRegistro
                Else
                    Apcl.Estado = EstadosCablin.Nuevo
                End If
            Else
                Apcl.Estado = EstadosCablin.AplicacionSinIndice
            End If
            ' ContextIdle runs after the dispatcher's pending higher-priority work, so control
            ' validation is switched on only after the work queued during loading has been
            ' processed.
            Apcl.uc.Dispatcher.BeginInvoke(New Action(Sub()
                                                          Apcl.ValidarControles = True
                                                      End Sub), System.Windows.Threading.DispatcherPriority.ContextIdle)
            Dim ventana As New dxwGenerica
            ventana.Content = gr
            ' The splash screen is closed on both the success path and the failure path before
            ' anything is returned or shown.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            Return ventana
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            ' PERMISO_DENEGADO and codes matching ERROR_SIMPLE.* show only the message. Any other
            ' error also shows the stack trace. After the message the function falls through and
            ' returns Nothing.
            If TSException.Es(ex, "PERMISO_DENEGADO") Then
                DXMessageBox.Show(ex.Message, "Permiso Denegado", MessageBoxButton.OK, MessageBoxImage.Warning)
            Else
                If TSException.Es(ex, "ERROR_SIMPLE.*") Then
                    DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK, MessageBoxImage.Warning)
                Else
                    DXMessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Error en AbrirucCL", MessageBoxButton.OK, MessageBoxImage.Warning)
                End If
            End If
        End Try
    End Function

#End Region
End Class
