' Switches a record-editing panel between its editing states and saves the bound record.
' CambiarEstado sets the toolbar buttons from the granted permissions, makes each layout control
' and line grid read-only or editable according to its modification kind, and sets the document
' panel caption and tag. Guardar pushes the focused editor's pending value into the record and
' gathers validation errors. It then raises AntesGuardar, saves the entity context, moves a new
' record into ModificandoRegistro, raises DespuesGuardar and may refresh other tabs.
' _CampoActualizado marks the data as changed only while a record is being edited or added, and
' CambiarEstado clears that flag again.
Imports System.ComponentModel
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading
Imports DevExpress.Data
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Core.Native
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Grid.LookUp
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.XtraEditors
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Automation.Peers
Imports System.Data.SqlClient
Imports norbeno
Imports MySql.Data.MySqlClient
Imports DevExpress.Xpf.Editors.Validation
Imports System.Windows.Controls.Validation
Imports DevExpress.Data.Helpers
Imports System.Windows.Media
Imports System.Windows.Media.Animation

Partial Public Class ApCabLin


#Region "Atributos y Propiedades Privadas"

#End Region

#Region "Atributos Friend"
#End Region

#Region "Eventos"
#End Region

    ''' <summary>
    ''' Returns True when a transition was applied. It returns False when both states are equal and
    ''' no change is forced, in design mode, or after an exception, whose message is shown first. It
    ''' does not store the new state itself; Guardar sets _Estado after calling it.
    ''' </summary>
    Public Function CambiarEstado(ByVal EstadoAnterior As EstadosCablin, ByVal EstadoNuevo As EstadosCablin, Optional ByVal FuerzaCambio As Boolean = False) As Boolean
        ' Modificable is never changed in this method, so the button states depend only on
        ' PermisosConcedidos.
        Dim Modificable As Boolean = True

        ' Leaves before touching any control, so the designer never reaches the container or the
        ' data.
        If DesignerProperties.GetIsInDesignMode(uc) = True Then Return False

        Try

            ' FuerzaCambio lets a call with the same old and new state reapply buttons, read-only
            ' flags and the panel caption.
            If Not EstadoAnterior = EstadoNuevo Or FuerzaCambio = True Then
                ' Assigning to the function name sets the result early; the outer Catch turns it
                ' back to False if any later step throws.
                CambiarEstado = True

                Dim dato As Object
                Dim Control As tsLayoutItem
                Dim NombreFormulario As String


                Select Case EstadoNuevo

                    Case EstadosCablin.ModificandoRegistro
                        ContenedorCL.siEstado.Content = "Operación Actual: Modificando " & Titulo
                        ContenedorCL.btGuardar.IsEnabled = Modificable And PermisosConcedidos.Modificar
                        ContenedorCL.btEliminar.IsEnabled = Modificable And PermisosConcedidos.Eliminar
                        ContenedorCL.btNuevo.IsEnabled = Modificable And PermisosConcedidos.Nuevos
                        ContenedorCL.btActualizar.IsEnabled = True

                        For Each Control In ControlesTS
                            dato = Control.Content
                            Try
                                ' For an existing record, controls marked NoModificable or
                                ' ModificableEnNuevos become read-only. A control whose content
                                ' can't take the setting throws, and the empty Catch lets the loop
                                ' go on with the rest.
                                EstableceSoloLectura(dato, Control.PropiedadesTS.Modificable = TiposModificacion.NoModificable Or Control.PropiedadesTS.Modificable = TiposModificacion.ModificableEnNuevos)
                            Catch ex As Exception
                            End Try
                        Next

                        'Lineas
                        For Each Linea As tsGridControl In Lineas
                            ' A grid stays editable only when its kind is Modificable or
                            ' ModificableEnExistentes, the existing-record counterpart of the rule
                            ' used for new records.
                            Dim DeshabilitaLinea As Boolean = Not (Linea.PropiedadesTS.Modificable = TiposModificacion.Modificable Or Linea.PropiedadesTS.Modificable = TiposModificacion.ModificableEnExistentes)
                            If DeshabilitaLinea = True Then
                                Linea.EstableceSoloLectura()
                            Else
                                Linea.ReEstableceValoresDefectoSoloLectura()
                            End If
                            If Linea.ContextMenu IsNot Nothing Then
                                ' The context menu entry tagged MI_ELIMINA is enabled or disabled
                                ' with its grid, so rows can't be deleted from a read-only grid.
                                Dim ElementosMenu = From m In Linea.ContextMenu.Items Where (CType(m, MenuItem)).Tag = "MI_ELIMINA" Select CType(m, MenuItem)
                                If ElementosMenu.Count > 0 Then
                                    Dim mit As MenuItem = ElementosMenu.First
                                    mit.IsEnabled = Not DeshabilitaLinea
                                End If
                            End If
                        Next

                        ' This branch needs at least one selectable object; with an empty list the
                        ' indexer throws and the call ends in the outer Catch, returning False.
                        Dim ObjetoSeleccionado As Object = ObjetosSeleccionables(0).Objeto

                        Me.DocPanel.Caption = Me.ContenedorCL.Aplicacion.Titulo & ". " & IApCL.ObtieneTituloPestaña()
                        ' The tag is the tab name plus the index value, as AbrirUcCL looks it up:
                        ' an "idap=" entry in OtrosParametros names the tab, otherwise the control
                        ' type does, e.g. type UcClientes with index 42 gives "UcClientes.42". SQL
                        ' Server looks up the upper-cased property name, while other database types
                        ' use CampoIndice as given.
                        If OtrosParametros.ToLower.Contains("idap=") Then
                            NombreFormulario = Rutinas.Ttagi(OtrosParametros.ToLower, "idap")
                        Else
                            NombreFormulario = uc.GetType.Name
                        End If
                        'mal en oracle y en mysql
                        If dcn.BasesDatos(Me.NumeroBD).Tipo = norbeno.Enumeraciones.TipoBD.SqlServer Then
                            ' If the DataContext type has no property with that exact name,
                            ' GetProperty returns Nothing and the GetValue call throws into the
                            ' outer Catch.
                            Me.DocPanel.Tag = NombreFormulario & "." & DataContext.GetType.GetProperty(Me.IApCL.CampoIndice.ToUpper).GetValue(DataContext, Nothing)
                        Else
                            Me.DocPanel.Tag = NombreFormulario & "." & DataContext.GetType.GetProperty(Me.IApCL.CampoIndice).GetValue(DataContext, Nothing)
                        End If

                        ' A forced change skips focusing and the security text load. Otherwise
                        ' both are queued at ContextIdle priority, so they run after pending
                        ' layout and binding work.
                        If Not FuerzaCambio Then
                            uc.Dispatcher.BeginInvoke(New Action(
                                 Sub()
                                     uc.Focus()
                                     Comun.CargarTextoSeguridadTextControls(ObjetoSeleccionado)
                                 End Sub), DispatcherPriority.ContextIdle)
                        End If
                    Case EstadosCablin.Nuevo
                        ' Coming from SinDatos keeps the record already loaded. Any other origin
                        ' replaces it with a fresh blank record and auxiliary sources, and leaves
                        ' ValidarControles False.
                        If EstadoAnterior <> EstadosCablin.SinDatos Then
                            ValidarControles = False
                            EstableceDataContext(Nothing, False)
                            EstableceOrigenDatosAuxiliares(False)
                        End If

                        ContenedorCL.siEstado.Content = "Operación Actual: Añadiendo " & Titulo
                        ' Saving is always allowed while adding. Delete and New are turned off,
                        ' since there is no stored record yet and a new one is already open.
                        ContenedorCL.btGuardar.IsEnabled = True
                        ContenedorCL.btEliminar.IsEnabled = False
                        ContenedorCL.btNuevo.IsEnabled = False
                        ContenedorCL.btActualizar.IsEnabled = True

                        For Each Control In ControlesTS
                            Try
                                dato = Control.Content
                                ' Mirror of the modifying rule: while adding, NoModificable and
                                ' ModificableEnExistentes controls become read-only.
                                EstableceSoloLectura(dato, Control.PropiedadesTS.Modificable = TiposModificacion.NoModificable Or Control.PropiedadesTS.Modificable = TiposModificacion.ModificableEnExistentes)

                            Catch ex As Exception
                            End Try
                        Next

                        'Lineas
                        For Each Linea As tsGridControl In Lineas
                            ' While adding, grids stay editable only for Modificable or
                            ' ModificableEnNuevos.
                            Dim DeshabilitaLinea As Boolean = Not (Linea.PropiedadesTS.Modificable = TiposModificacion.Modificable Or Linea.PropiedadesTS.Modificable = TiposModificacion.ModificableEnNuevos)
                            If DeshabilitaLinea = True Then
                                Linea.EstableceSoloLectura()
                            Else
                                Linea.ReEstableceValoresDefectoSoloLectura()
                            End If
                            If Linea.ContextMenu IsNot Nothing Then
                                Dim ElementosMenu = From m In Linea.ContextMenu.Items Where (CType(m, MenuItem)).Tag = "MI_ELIMINA" Select CType(m, MenuItem)
                                If ElementosMenu.Count > 0 Then
                                    Dim MenuItem As MenuItem = ElementosMenu.First
                                    MenuItem.IsEnabled = Not DeshabilitaLinea
                                End If
                            End If
                        Next

                        ' Unlike the other branches, an empty selectable list is tolerated here
                        ' and simply skips the security text load.
                        If ObjetosSeleccionables.Count > 0 Then
                            Dim ObjetoSeleccionado As Object = ObjetosSeleccionables(0).Objeto
                            uc.Dispatcher.BeginInvoke(Sub()
                                                          Comun.CargarTextoSeguridadTextControls(ObjetoSeleccionado)
                                                      End Sub, DispatcherPriority.ContextIdle)
                        End If
                        If Not DocPanel Is Nothing Then
                            ' With an index field, type UcClientes and application title Clientes
                            ' give the tag "UcClientes.Clientes.NUEVO". Without one, the tag is
                            ' just "UcClientes", the same as in the no-index state.
                            If Not IApCL.CampoIndice = "" Then
                                Me.DocPanel.Caption = Me.ContenedorCL.Aplicacion.Titulo & ". " & "Nuevo"
                                Me.DocPanel.Tag = uc.GetType().Name & "." & Me.ContenedorCL.Aplicacion.Titulo & ".NUEVO"
                            Else
                                Me.DocPanel.Caption = Me.ContenedorCL.Aplicacion.Titulo
                                Me.DocPanel.Tag = uc.GetType().Name
                            End If

                        End If

                    ' Without an index field, only NoModificable controls and grids become
                    ' read-only, and the status text is left as it was.
                    Case EstadosCablin.AplicacionSinIndice
                        ContenedorCL.btGuardar.IsEnabled = Modificable And PermisosConcedidos.Modificar
                        ContenedorCL.btEliminar.IsEnabled = Modificable And PermisosConcedidos.Eliminar
                        ContenedorCL.btNuevo.IsEnabled = Modificable And PermisosConcedidos.Nuevos
                        ContenedorCL.btActualizar.IsEnabled = True
                        For Each Control In ControlesTS

                            dato = Control.Content

                            Try
                                EstableceSoloLectura(dato, Control.PropiedadesTS.Modificable = TiposModificacion.NoModificable)

                            Catch ex As Exception
                            End Try
                        Next

                        'Lineas
                        For Each Linea As tsGridControl In Lineas
                            Dim DeshabilitaLinea As Boolean = (Linea.PropiedadesTS.Modificable = TiposModificacion.NoModificable)
                            If DeshabilitaLinea = True Then
                                Linea.EstableceSoloLectura()
                            Else
                                Linea.ReEstableceValoresDefectoSoloLectura()
                            End If
                            If Linea.ContextMenu IsNot Nothing Then
                                Dim ElementosMenu = From m In Linea.ContextMenu.Items Where (CType(m, MenuItem)).Tag = "MI_ELIMINA" Select CType(m, MenuItem)
                                If ElementosMenu.Count > 0 Then
                                    Dim mit As MenuItem = ElementosMenu.First
                                    mit.IsEnabled = Not DeshabilitaLinea
                                End If
                            End If
                        Next

                        ' As in the modifying branch, an empty selectable list throws here and the
                        ' call returns False.
                        Dim ObjetoSeleccionado As Object = ObjetosSeleccionables(0).Objeto

                        Me.DocPanel.Caption = Me.ContenedorCL.Aplicacion.Titulo
                        Me.DocPanel.Tag = uc.GetType.Name

                        If Not FuerzaCambio Then
                            uc.Dispatcher.BeginInvoke(Sub()
                                                          Comun.CargarTextoSeguridadTextControls(ObjetoSeleccionado)
                                                      End Sub, DispatcherPriority.ContextIdle)
                        End If

                End Select

                ' Change tracking restarts after every applied transition; _CampoActualizado sets
                ' the flag again on the next edit.
                DatosCambiados = False

            Else
                CambiarEstado = False
            End If
        Catch ex As Exception
            MsgBox(ex.Message, , "en cambiarestado")
            CambiarEstado = False
        End Try

    End Function

#Region "Guardar"

    ''' <summary>
    ''' Returns True when nothing was saved, whether because of validation, a cancel from
    ''' AntesGuardar, a concurrency conflict or an exception. It returns False only after a
    ''' successful save.
    ''' </summary>
    Function Guardar(ByVal sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, Optional OcultarStoryBoard As Boolean = False, Optional FuerzaCambioEstado As Boolean = False) As Boolean

        Dim Modificable As Boolean = True
        Dim Cancelar As Boolean

        Try
            Dim BaseEditConFoco As BaseEdit = Nothing
            Try
                ' The focused element may be Nothing or sit outside any BaseEdit; any failure here
                ' just leaves no editor to flush.
                BaseEditConFoco = DevExpress.Xpf.Core.Native.LayoutHelper.FindParentObject(Of BaseEdit)(Keyboard.FocusedElement)
            Catch ex As Exception
            End Try
            ' A value still being typed in the focused editor may not yet be in the bound record,
            ' so it is written and validated before the save reads the record.
            If BaseEditConFoco IsNot Nothing Then
                Select Case BaseEditConFoco.GetType
                    ' Select Case on GetType matches these exact types only, so subclasses are not
                    ' flushed. A CheckEdit falls into an empty case and is left as is.
                    Case GetType(TextEdit), GetType(PasswordBoxEdit), GetType(ButtonEdit), GetType(DateEdit), GetType(ComboBoxEdit), GetType(LookUpEdit)
                        Dim cbg As BindingExpression = BaseEditConFoco.GetBindingExpression(BaseEdit.EditValueProperty)
                        ' With WaitForValidValue, validation runs first and only a valid value is
                        ' written to the source. In the other mode the source is written first and
                        ' then validated.
                        If Configuracion.ComportamientoValidacion = InvalidValueBehavior.WaitForValidValue Then
                            If BaseEditConFoco.DoValidate() AndAlso cbg IsNot Nothing Then
                                If cbg.IsDirty Then
                                    cbg.UpdateSource()
                                End If
                            End If
                        Else
                            If cbg IsNot Nothing Then
                                If cbg.IsDirty Then
                                    cbg.UpdateSource()
                                End If
                            End If
                            BaseEditConFoco.DoValidate()
                        End If

                    Case GetType(CheckEdit)

                End Select

            End If

            ' Critical errors block the save unless their Id starts with "almacenar-". Those
            ' errors are the ones this method adds itself on earlier attempts, and they are
            ' lower-cased before comparing so the "Almacenar-" prefix matches.
            If Me.ErroresValidacion.Errores.Count > 0 Then
                If Me.ErroresValidacion.Errores _
                    .Where(Function(ev) ev.Tipo = DXErrorProvider.ErrorType.Critical And Not ev.Id.ToLower.StartsWith("almacenar-")).Count > 0 Then
                    Cancelar = True
                End If
            End If

            If Cancelar = False Then
                Me.ErroresValidacion.LimpiarErrores(True)
                For Each tsg As tsGridControl In Lineas
                    ' CommitEditing pushes each grid's pending row edit before HasValidationError
                    ' is checked. Every failing grid adds its own critical "Almacenar-<grid name>"
                    ' error, because the loop does not stop at the first one.
                    tsg.View.CommitEditing()
                    If tsg.View.HasValidationError Then
                        Cancelar = True
                        Me.ErroresValidacion.AgregaError(New ErrorValidacion("Almacenar-" & tsg.Name, Me.ContenedorCL, "Existen Errores en " & tsg.PropiedadesTSGC.Descripcion, Nothing, DXErrorProvider.ErrorType.Critical), Nothing)
                    End If
                Next

                ' A failed mandatory or unique check cancels the save without raising
                ' AntesGuardar.
                If Cancelar = False AndAlso CompruebaObligatoriosOUnicos() Then
                    'Generamos el evento AntesGuardar, en el Cancelar debe venir True cuando el usuario en el terminoo ejecute alguna acción que le indique que debe cancelar que puede ser una validación o cualquier otra, así a partir de aquí podremos ejecutar todo el código de nuestra app que necesitemos.
                    'Podemos añadir errores a la coleccion y entonces no debemos cambier su valor a True.

                    Dim ErroresGuardar As Collections.Hashtable = Nothing
                    RaiseEvent AntesGuardar(sender, e, Cancelar, ErroresGuardar)


                    ' After the handlers run, any critical error in the collection cancels the
                    ' save, including errors the handlers added.
                    If Me.ErroresValidacion.Count > 0 Then

                        If Me.ErroresValidacion.Errores.Where(Function(ev) ev.Tipo = DXErrorProvider.ErrorType.Critical).Count > 0 Then
                            Cancelar = True
                        End If
                    End If

                    'Si todo es correcto, empieza la secuencia de guardado en base de datos
                    If Cancelar = False Then


                        'si est añadiendo tengo que agregar el registro al contexto
                        If Estado = EstadosCablin.Nuevo Then
                            ' Only a new record is attached with AddObject under NombreTablaBase
                            ' before the context is saved.
                            bdEntidad.AddObject(NombreTablaBase, DataContext)
                        End If

                        Try
                            ' A context implementing ItsObjectContext saves through its own
                            ' GuardarCambios; any other context uses SaveChanges.
                            If bdEntidad.GetType.GetInterfaces().Contains(GetType(ItsObjectContext)) = True Then

                                CType(bdEntidad, ItsObjectContext).GuardarCambios()
                            Else
                                bdEntidad.SaveChanges()
                            End If


                        Catch ex As Exception
                            Try
                                ' The record is serialized only to enrich the report given to
                                ' DelegadoErrorNoControlado. A failure while reporting is
                                ' swallowed, so the bare Throw always rethrows the original
                                ' exception, with its stack, to the outer handlers.
                                Dim Datos As String = norbeno.Utilidades.Serializar(DataContext)
                                Dim ex2 As New Exception("Error en SaveChanges. Estado:" & Estado.ToString & " Datos del registro" & Datos & " " & ex.Message, ex)
                                If DelegadoErrorNoControlado IsNot Nothing Then
                                    DelegadoErrorNoControlado.Invoke(Me, ex2)
                                End If
                            Catch

                            End Try
                            Throw

                        End Try

                        'Metemos un retardo para hacer que se despliegue el stroyboard cuando ya ha acabado DoEvents
                        If OcultarStoryBoard = False Then
                            ' Queued on the dispatcher, so the success animation starts after the
                            ' current save work has finished.
                            ContenedorCL.Dispatcher.BeginInvoke(Sub()
                                                                    ContenedorCL.IniciaAnimacion("Datos Guardadados", Colors.Black)
                                                                End Sub, DispatcherPriority.Normal)
                        End If

                        If Estado = EstadosCablin.Nuevo Then
                            'Cambia el estado a ModificandoRegistro
                            CambiarEstado(EstadosCablin.Nuevo, EstadosCablin.ModificandoRegistro, FuerzaCambioEstado)
                            _Estado = EstadosCablin.ModificandoRegistro
                            ContenedorCL.btNuevo.IsEnabled = Modificable And PermisosConcedidos.Nuevos
                        Else
                            'Si estamos en modo consulta cambiamos al modo Modificando Registro para que permita Guardar
                            If FuerzaCambioEstado = True Then
                                ' EstadoCambiado is raised before _Estado is updated, so handlers
                                ' that read Estado still see the previous state.
                                If CambiarEstado(Estado, EstadosCablin.ModificandoRegistro, True) = True Then
                                    RaiseEvent EstadoCambiado(Estado, EstadosCablin.ModificandoRegistro)
                                    _Estado = EstadosCablin.ModificandoRegistro
                                End If
                            End If
                        End If

                        ' Reached only after a successful save; Cancelar is False at this point.
                        RaiseEvent DespuesGuardar(sender, e, Cancelar)
                        If Configuracion.ModoEventosContextoSavingChanges = ModoContextoSavingChangesEnum.SoloDespuesGuardar Then
                            If Me.bdEntidad IsNot Nothing Then
                                If DeshabilitarRefrescarOtrasPestañas = False AndAlso GrupoDocumentos IsNot Nothing Then
                                    ' Other open tabs are refreshed with this panel's tag only in
                                    ' SoloDespuesGuardar mode, when refreshing is not disabled and
                                    ' the panel belongs to a document group.
                                    Comun.RefrescaAplicaciones(GrupoDocumentos.Parent, Nothing, DocPanel.Tag)
                                End If
                            End If
                        End If
                    Else
                        ' Each entry a handler put in ErroresGuardar becomes a critical error with
                        ' a prefixed Id. For example, key "Importe" becomes "Almacenar-Importe",
                        ' which the check at the top ignores on the next attempt.
                        If ErroresGuardar IsNot Nothing Then
                            For Each DE As DictionaryEntry In ErroresGuardar
                                Me.ErroresValidacion.AgregaError(New ErrorValidacion("Almacenar-" & DE.Key, Me.ContenedorCL, DE.Value, Nothing, DXErrorProvider.ErrorType.Critical), Nothing)
                            Next
                        End If

                    End If
                Else
                    Cancelar = True
                End If
            End If


        Catch exv As OptimisticConcurrencyException

            ' The splash screen is closed first so the message box is not left hidden behind it.
            If DXSplashScreen.IsActive = True Then
                DXSplashScreen.Close()
            End If
            ' Nothing was saved, so the save counts as cancelled.
            Cancelar = True
            Dim mensaje = "Los datos cargados fueron modificados por otro proceso por lo que no pueden ser guardados. Se mostrarán los nuevos datos."
            DXMessageBox.Show(mensaje, "Atención")

            ' After the warning, the panel is refreshed to show the data written by the other
            ' process.
            RefrescaUC(True, False)

        Catch ex As Exception

            If DXSplashScreen.IsActive = True Then
                DXSplashScreen.Close()
            End If
            Cancelar = True
            ' Only one level of inner exception is added. For example, outer "A" with inner "B"
            ' gives "A -- B".
            Dim Sb As String = ex.Message
            If ex.InnerException IsNot Nothing Then
                Sb = Sb & " -- " & ex.InnerException.Message
            End If
            Me.ErroresValidacion.AgregaError(New ErrorValidacion("Almacenar-Excepcion", Me.ContenedorCL, Sb, Nothing, DXErrorProvider.ErrorType.Critical), Nothing)
        End Try

        'Si hay errores mostramos el storyboard
        If Cancelar = True And Me.ErroresValidacion.Errores.Count > 0 And OcultarStoryBoard = False Then

            ContenedorCL.Dispatcher.BeginInvoke(Sub()
                                                    ContenedorCL.IniciaAnimacion("Datos no guardadados. Revise los mensajes.", Colors.Red)
                                                End Sub, DispatcherPriority.Normal)
        End If
        Return Cancelar

    End Function

#End Region

#Region "Cambiar Eventos Usercontrol"

    ''' <summary>
    ''' Binding transfers count as user changes only while editing or adding. Values loaded in other
    ''' states neither raise CampoActualizado nor set DatosCambiados.
    ''' </summary>
    Private Sub _CampoActualizado(sender As Object, e As System.Windows.Data.DataTransferEventArgs)
        If Me.Estado = EstadosCablin.ModificandoRegistro Or Me.Estado = EstadosCablin.Nuevo Then

            RaiseEvent CampoActualizado(sender, e)

            DatosCambiados = True
        End If
    End Sub

#End Region


End Class
