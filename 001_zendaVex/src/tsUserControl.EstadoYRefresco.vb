' Drives the record-editing state of a base user control and refreshes its data. Setting Estado
' asks CambiarEstado to reconfigure the container's toolbar buttons, the control's editors and its
' detail grids for the new state. Only when that succeeds is the value stored, EstadoCambiado
' raised and a record lock requested or released through _DelegadoBloqueo. RefrescaUC reloads the
' data context and data bindings for the current state, and it can re-apply the state layout. The
' remaining members open search panels, collect grid row validation errors, and pass data-saving
' notifications on to the other open applications through the document group.
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Imports System.Data.Metadata.Edm
Imports System.Data.Objects
Imports System.Object
Imports System.Windows.Controls
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Grid

Partial Public MustInherit Class tsUserControl
    Inherits System.Windows.Controls.UserControl

#Region "Declaraciones"
    Public Event ImprimirPlantilla As ImprimirPlantillaEventHandler
    Public Event TeclaFuncionPulsada As TeclaFuncionPulsadaEventHandler
    Public Event BotonNuevoPulsado As BotonNuevoPulsadoEventHandler
#End Region

    Friend Property DelegadoAyuda As Ayuda
    Friend Property DelegadoDiseño As Diseño
    ''' <summary>
    ''' Holds the lock returned by _DelegadoBloqueo when entering ModificandoRegistro; both the
    ''' Estado setter and RefrescaUC read HaBloqueado and Tipobloqueo from it to decide whether
    ''' editing is blocked.
    ''' </summary>
    Public Property BloqueoActivo As tsBloqueo


#Region "Declaracion de la propiedad ESTADO y el evento EstadoCambiado"

    Public Property Estado As EstadosAplicacion
        Get
            Return _Estado
        End Get
        Set(value As EstadosAplicacion)
            ' The previous state is captured before anything changes, so it can be used to release
            ' the lock and is passed to CambiarEstado and EstadoCambiado.
            Dim eaAnterior As EstadosCablin = _Estado
            'Si hay bloqueo de registro se desbloquea
            If eaAnterior = EstadosCablin.ModificandoRegistro And
                        value <> EstadosAplicacion.Nuevo Then
                If BloqueoActivo IsNot Nothing Then
                    If BloqueoActivo.HaBloqueado Then
                        _DelegadoBloqueo.Invoke(Me, False)
                    End If
                End If
            End If
            ' A False result, such as the same state without forcing, an exception, or design mode
            ' where the function body is skipped and the default False is returned, leaves _Estado
            ' untouched and raises no event.
            If CambiarEstado(eaAnterior, value) Then
                _Estado = value
                RaiseEvent EstadoCambiado(eaAnterior, _Estado)
                ' The lock is requested only after listeners have seen EstadoCambiado, and its
                ' result replaces the previous BloqueoActivo.
                If value = EstadosAplicacion.ModificandoRegistro And _DelegadoBloqueo IsNot Nothing Then
                    BloqueoActivo = _DelegadoBloqueo(Me, True)
                End If
                ' When the lock was not obtained and its type is BLOQUEAR_EN_CAMBIOESTADO,
                ' EstableceSoloLectura(False) is called and the user is told who holds the record.
                ' Any active splash screen is closed first so it does not cover the message box.
                If BloqueoActivo IsNot Nothing Then
                    If Not BloqueoActivo.HaBloqueado Then
                        If BloqueoActivo.Tipobloqueo = tsBloqueo.TipoBloqueoEnum.BLOQUEAR_EN_CAMBIOESTADO Then
                            Me.EstableceSoloLectura(False)
                            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                                DevExpress.Xpf.Core.DXSplashScreen.Close()
                            End If
                            DevExpress.Xpf.Core.DXMessageBox.Show("El registro está abierto por el usuario " & BloqueoActivo.Usuario & " por lo que no podrá modificarlo", "Atención")
                        End If
                    End If
                End If
                ' The panel's Tag keeps the current record id, and RefrescaAplicaciones later
                ' passes it on to Comun.RefrescaAplicaciones.
                If docpanel IsNot Nothing Then
                    docpanel.Tag = idRegistroAplicacionActual
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Esta funcion puede ser sobrecargada en los controles, para controlar los diferentes estados en que puede encontrarse la aplicación
    ''' el primer parámetro es el modo de trabajo anterior y el segundo el que se va a establecer
    ''' </summary>
    Public Function CambiarEstado(ByVal EstadoAnterior As EstadosCablin, ByVal EstadoNuevo As EstadosCablin, Optional FuerzaCambio As Boolean = False) As Boolean
        If Not System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
            Try
                ' FuerzaCambio lets RefrescaUC re-apply the layout for the state already in force
                ' (ModificandoRegistro to ModificandoRegistro). The result is set to True here, so
                ' any completed switch reports success.
                If EstadoAnterior <> EstadoNuevo Or FuerzaCambio Then

                    CambiarEstado = True
                    Dim valor As Object
                    Select Case EstadoNuevo
                        Case EstadosCablin.Nuevo
                            _ContenedorAplicacion.siEstado.Content = "Operacion Actual: Añadiendo " & DescripcionRegistro
                            _ContenedorAplicacion.btNuevo.IsEnabled = PermisosConcedidos.Nuevos
                            _ContenedorAplicacion.btGuardar.IsEnabled = True
                            _ContenedorAplicacion.btGuardarYBuscar.IsEnabled = True
                            _ContenedorAplicacion.btEliminar.IsEnabled = False
                            _ContenedorAplicacion.btActualizar.IsEnabled = True
                            For Each Item In ControlesTS
                                Try : valor = Item.Content
                                    ' In Nuevo an editor is read-only when not in superuser mode
                                    ' and its mode is NoModificable or ModificableEnExistentes.
                                    ' For example, a ModificableEnExistentes field is locked while
                                    ' adding, but the existing-record branch below leaves it
                                    ' editable.
                                    EstableceSoloLectura(valor, Not ModoSuperUsuario And (Item.PropiedadesTS.Modificable = TiposModificacion.NoModificable Or Item.PropiedadesTS.Modificable = TiposModificacion.ModificableEnExistentes))
                                Catch ex As Exception
                                    'esto es, que algunos componentes no implementan las interfaces necesarias
                                End Try
                            Next
                            For Each gc In Lineas
                                ' A grid is writable when in superuser mode or when its mode is
                                ' Modificable or ModificableEnNuevos. For example, a
                                ' ModificableEnExistentes grid outside superuser mode gives
                                ' SoloLectura = True here.
                                Dim SoloLectura = Not (ModoSuperUsuario Or gc.PropiedadesTS.Modificable = TiposModificacion.Modificable Or gc.PropiedadesTS.Modificable = TiposModificacion.ModificableEnNuevos)
                                If SoloLectura Then
                                    gc.EstableceSoloLectura()
                                Else
                                    gc.ReEstableceValoresDefectoSoloLectura()
                                End If
                                If gc.ContextMenu IsNot Nothing Then
                                    ' Each context menu item is cast to MenuItem, and the one
                                    ' tagged "MI_ELIMINA" is enabled only when the grid is
                                    ' writable, so rows cannot be deleted from a read-only grid.
                                    Dim MIEliminar = From m As MenuItem In gc.ContextMenu.Items.Cast(Of Object)() Where m.Tag = "MI_ELIMINA"
                                    If MIEliminar.Count > 0 Then
                                        Dim Item = MIEliminar.First
                                        Item.IsEnabled = SoloLectura = False
                                    End If
                                End If
                            Next
                        ' Editing and browsing an existing record share the same button and editor
                        ' setup; only the status text differs.
                        Case EstadosCablin.ModificandoRegistro, EstadosCablin.Consultando

                            Select Case EstadoNuevo
                                Case EstadosCablin.ModificandoRegistro
                                    _ContenedorAplicacion.siEstado.Content = "Operación Actual: Modificando " & DescripcionRegistro
                                Case EstadosCablin.Consultando
                                    _ContenedorAplicacion.siEstado.Content = "Operación Actual: Mostrando " & DescripcionRegistro
                            End Select

                            _ContenedorAplicacion.btNuevo.IsEnabled = False
                            _ContenedorAplicacion.btGuardar.IsEnabled = PermisosConcedidos.Modificar Or ModoSuperUsuario
                            _ContenedorAplicacion.btGuardarYBuscar.IsEnabled = PermisosConcedidos.Modificar Or ModoSuperUsuario
                            _ContenedorAplicacion.btEliminar.IsEnabled = PermisosConcedidos.Eliminar Or ModoSuperUsuario
                            _ContenedorAplicacion.btNuevo.IsEnabled = PermisosConcedidos.Nuevos Or ModoSuperUsuario

                            _ContenedorAplicacion.btActualizar.IsEnabled = True


                            For Each Item In ControlesTS
                                valor = Item.Content
                                Try
                                    ' For existing records, NoModificable and ModificableEnNuevos
                                    ' editors become read-only, and ModoSuperUsuario does not
                                    ' enter into this expression.
                                    EstableceSoloLectura(valor, Item.PropiedadesTS.Modificable = TiposModificacion.NoModificable Or Item.PropiedadesTS.Modificable = TiposModificacion.ModificableEnNuevos)
                                Catch ex As Exception
                                    'esto es, que algunos componentes no implementan las interfaces necesarias
                                End Try
                            Next
                            For Each gc In Lineas
                                ' This mirrors the Nuevo branch, but ModificableEnExistentes
                                ' replaces ModificableEnNuevos as the writable mode.
                                Dim SoloLectura = Not (ModoSuperUsuario Or gc.PropiedadesTS.Modificable = TiposModificacion.Modificable Or gc.PropiedadesTS.Modificable = TiposModificacion.ModificableEnExistentes)
                                If SoloLectura Then
                                    gc.EstableceSoloLectura()
                                Else
                                    gc.ReEstableceValoresDefectoSoloLectura()
                                End If
                                If gc.ContextMenu IsNot Nothing Then
                                    Dim MIEliminar = From m As MenuItem In gc.ContextMenu.Items.Cast(Of Object)() Where m.Tag = "MI_ELIMINA"
                                    If MIEliminar.Count > 0 Then
                                        Dim Item = MIEliminar.First
                                        Item.IsEnabled = Not SoloLectura
                                    End If
                                End If
                            Next

                    End Select

                Else
                    CambiarEstado = False
                End If
            Catch ex As Exception
                ' Errors are shown to the user and turned into a False result, so the Estado
                ' setter keeps the old state.
                MsgBox(ex.Message, , "en cambiarestado")
                Return False
            End Try
        End If
    End Function
#End Region
#Region "Refresco de UC"
    ''' <summary>
    ''' Each state reloads a different part of the data: ModificandoRegistro reloads everything,
    ''' Nuevo reloads only the secondary data contexts, and AplicacionSinIndice reloads the context
    ''' and the main binding.
    ''' </summary>
    Public Sub RefrescaUC(Optional ForzarCambioEstado As Boolean = False, Optional Background As Boolean = False)
        Try
            Select Case Estado
                Case EstadosAplicacion.ModificandoRegistro
                    Contexto = ObtieneBD()
                    ' ContextoOc is taken directly when the context's immediate base type is
                    ' ObjectContext; otherwise the DbContext adapter path is tried.
                    If Contexto.GetType.BaseType Is GetType(ObjectContext) Then
                        ContextoOc = TryCast(Contexto, ObjectContext)
                    Else
                        EstableceContextoOcdbContext()
                    End If
                    DCPrincipal(Background, Refrescar:=True)
                    If ForzarCambioEstado Then
                        ' After the reload, a forced re-application of ModificandoRegistro
                        ' rebuilds the button and editor setup, and listeners receive
                        ' EstadoCambiado with identical old and new states.
                        CambiarEstado(EstadosCablin.ModificandoRegistro, EstadosCablin.ModificandoRegistro, ForzarCambioEstado)
                        If ForzarCambioEstado Then
                            RaiseEvent EstadoCambiado(EstadosAplicacion.ModificandoRegistro, EstadosAplicacion.ModificandoRegistro)
                        End If
                    ElseIf BloqueoActivo IsNot Nothing Then
                        If Not BloqueoActivo.HaBloqueado Then
                            If BloqueoActivo.Tipobloqueo = tsBloqueo.TipoBloqueoEnum.BLOQUEAR_EN_CAMBIOESTADO Then
                                CambiarEstado(EstadosCablin.ModificandoRegistro, EstadosCablin.ModificandoRegistro, True)
                            End If
                        End If
                    End If
                    EstableceDataContextSecundarios(Background)

                Case EstadosAplicacion.Nuevo

                    EstableceDataContextSecundarios(Background)
                Case EstadosAplicacion.AplicacionSinIndice

                    Contexto = ObtieneBD()
                    DCPrincipal(Background, Refrescar:=True)
            End Select

        Catch ex As Exception
            If DelegadoErrorNoControlado IsNot Nothing Then
                DelegadoErrorNoControlado.Invoke(Me, ex)
            End If
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' The refresh flag is cleared whether the refresh succeeded or failed.
            RefrescoSolicitado = False
        End Try
    End Sub
    Private Sub EstableceContextoOcdbContext()
        ' Only the immediate base type is compared, so a context that derives from DbContext
        ' through an intermediate class leaves ContextoOc as it was.
        If Contexto.GetType.BaseType Is GetType(DbContext) Then
            ContextoOc = TryCast(Contexto, IObjectContextAdapter).ObjectContext
        End If
    End Sub

    ''' <summary>
    ''' Errors from EstableceDCPrincipal are reported to the error delegate and then rethrown
    ''' wrapped, so callers such as RefrescaUC still see them and show them.
    ''' </summary>
    Friend Function DCPrincipal(Optional BackGround As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        Try
            Return EstableceDCPrincipal(BackGround, FuerzaNuevo, Refrescar)
        Catch ex As Exception
            If DelegadoErrorNoControlado IsNot Nothing Then
                DelegadoErrorNoControlado.Invoke(Me, ex)
            End If
            Throw New System.Exception(ex.Message, ex)
        End Try
    End Function
#End Region
    Public ReadOnly Property ContenedorAplicacion As ContenedorAplicacion
        Get
            Return _ContenedorAplicacion
        End Get
    End Property

    Public Property ModoSuperUsuario As Boolean

    ''' <summary>
    ''' Errors are keyed as "TSGC-&lt;object number&gt;:&lt;row handle&gt;:&lt;field&gt;". For
    ''' example, object 3, row 5 and field Precio give "TSGC-3:5:Precio", which the prefix
    ''' "TSGC-3:5:" clears on the next validation of that row.
    ''' </summary>
    Public Sub AgregaErroresTSGC(tsgc As tsGridControl, MensajesError As Hashtable, e As DevExpress.Xpf.Grid.GridRowValidationEventArgs)
        'dado que el objeto que contiene la totalidad de errores de un formulario es un objeto persistente
        'y no un objeto que se rellena en el contexto de validation, tengo que eliminar todos los erroes de 
        'al desplegable.
        With ErroresValidacion
            ' The error list persists across validations, so this row's earlier entries are
            ' removed by their key prefix before the current ones are added.
            .LimpiarErrores("TSGC-" & tsgc.PropiedadesTS.NumeroObjeto.ToString & ":" & e.RowHandle.ToString & ":")
            Dim Mensaje As String = ""
            For Each de In MensajesError
                .AgregaError(New ErrorValidacion("TSGC-" & tsgc.PropiedadesTS.NumeroObjeto.ToString & ":" & e.RowHandle.ToString & ":" & de.Key, tsgc, de.Value, Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), e)
                ' The row's text joins every message, one per line, and SetError attaches it to
                ' the row being validated.
                Mensaje &= (de.Value & vbNewLine)
            Next
            e.SetError(Mensaje)
        End With
        Exit Sub
    End Sub
#Region "Llamadas a funciones principales"
    ''' <summary>
    ''' Lanza la búsqueda de un nuevo registro  de la aplicación.
    ''' </summary>
    Friend Sub LanzaBuscarNuevoRegistro(CerrarPanel As Boolean)
        Dim uc2 As tsUserControl
        ' The search control's type is created by reflection; DirectCast throws if that type is
        ' not a tsUserControl. It is opened in the same document group with this control's
        ' delegates and parameters.
        uc2 = DirectCast(Activator.CreateInstance(Tipo_ucControlBusqueda), tsUserControl)
        uc2.AbreAplicacionEnPestaña(GrupoDocumentos, DelegadoAyuda, DelegadoDiseño, DelegadoErrorNoControlado, OtrosParametros, Nothing)
        If CerrarPanel Then
            ' When requested, this control's own panel is removed after the search tab has been
            ' opened.
            ApCabLin.dm.DockController.RemovePanel(docpanel)
        End If

    End Sub
    Friend Sub LanzaGuardarYBuscarNuevoRegistro()
        Dim uc2 As tsUserControl
        uc2 = DirectCast(Activator.CreateInstance(Tipo_ucControlBusqueda), tsUserControl)
        uc2.AbreAplicacionEnPestaña(GrupoDocumentos, DelegadoAyuda, DelegadoDiseño, DelegadoErrorNoControlado, OtrosParametros, Nothing)

    End Sub

    Public Sub RellenaContextoOCDesdeDBcontext()
        Try
            ' If Contexto is not a DbContext, TryCast gives Nothing and reading ObjectContext
            ' throws, which reaches the caller as a wrapped exception.
            Dim dbc As DbContext = TryCast(Contexto, DbContext)
            ContextoOc = (CType(dbc, IObjectContextAdapter)).ObjectContext
        Catch ex As Exception
            Throw New System.Exception(ex.Message, ex)
        End Try
    End Sub

#End Region
#Region "Delegado Principal Formularios hijos"
    Private Sub EstableceDCSecundarios(Optional BackGround As Boolean = False)

        Try
            ' The container is disabled while the secondary data contexts load and is re-enabled
            ' in Finally, even after an error.
            _ContenedorAplicacion.IsEnabled = False
            EstableceDataContextSecundarios(BackGround)
            ' The template selector and its print button are shown only when templates are
            ' available and printing is permitted.
            _ContenedorAplicacion.bePlantilla.IsVisible = Not (_ContenedorAplicacion.cbPlantillaAImprimir.ItemsSource Is Nothing OrElse _ContenedorAplicacion.cbPlantillaAImprimir.ItemsSource.Count = 0 OrElse Not PermisosConcedidos.Impresion)
            _ContenedorAplicacion.btImprimirPlantilla.IsVisible = Not (_ContenedorAplicacion.cbPlantillaAImprimir.ItemsSource Is Nothing OrElse _ContenedorAplicacion.cbPlantillaAImprimir.ItemsSource.Count = 0 OrElse Not PermisosConcedidos.Impresion)
            ' The actions selector and its button appear only when the actions list has items.
            _ContenedorAplicacion.beAcciones.IsVisible = Not (_ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing OrElse _ContenedorAplicacion.cbAcciones.ItemsSource.Count = 0)
            _ContenedorAplicacion.btAcciones.IsVisible = Not (_ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing OrElse _ContenedorAplicacion.cbAcciones.ItemsSource.Count = 0)

        Catch ex As Exception
            If DelegadoErrorNoControlado IsNot Nothing Then
                DelegadoErrorNoControlado.Invoke(Me, ex)
            End If
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Finally
            _ContenedorAplicacion.IsEnabled = True
        End Try
    End Sub
#End Region

#Region "Teclas de Función"
    Friend Sub LanzaTeclaFuncionPulsada(sender As Object, e As System.Windows.Input.KeyEventArgs)
        RaiseEvent TeclaFuncionPulsada(sender, e)
    End Sub

#End Region
    Private Sub Contexto_SavingChanges(sender As Object, e As System.EventArgs)
        'Solo para el caso de los contextos de Entity Framework. en caso de contextos heredados de ObjectContext debe activar el evento a mano
        'ya que el DBContext es una clase de Microsoft que no se va a modificar
        RefrescaAplicaciones()
    End Sub
    Public Sub RefrescaAplicaciones()
        If GrupoDocumentos IsNot Nothing Then
            ' The refresh is scoped to the document group's parent, together with the record id
            ' stored in the panel's Tag by the Estado setter; nothing happens when there is no
            ' document group.
            Call Comun.RefrescaAplicaciones(GrupoDocumentos.Parent, Nothing, docpanel.Tag)
        End If

    End Sub
End Class
