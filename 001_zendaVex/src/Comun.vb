' Declares the settings objects that describe fields, grids, permissions and process-wide
' behaviour, and a routine that refreshes the applications hosted in a docking layout.
' PropiedadesTS and PropiedadesTSGC carry per-field and per-grid options with their own defaults,
' and Configuracion holds shared flags read by every instance. RefrescaAplicaciones walks the
' DocumentGroups directly under a LayoutGroup and queues a refresh on each hosted application's
' dispatcher. Each application's RefrescoSolicitado flag is shared state: it is set before a
' refresh is queued, so repeated calls do not queue the same application twice.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Editors.Validation
''' <summary>
''' The ExpandableObjectConverter lets a property grid show this object as an expandable node with
''' its individual properties. Without an explicit value, UsualCorreccion and CapturarEnter start
''' True, Unico starts False, and text is upper-cased.
''' </summary>
<TypeConverter(GetType(ExpandableObjectConverter))>
Public Class PropiedadesTS
    Public Property NombreCampo As String = ""
    Public Property Modificable As TiposModificacion
    Public Property Obligatorio As Boolean
    Public Property UsualCorreccion As Boolean = True
    Public Property Unico As Boolean = False
    Public Property NumeroObjeto As Integer
    Public Property CapturarEnter As Boolean = True
    Public Property MayusculasMinusculas As CharacterCasing = CharacterCasing.Upper
End Class

<TypeConverter(GetType(ExpandableObjectConverter))>
Public Class PropiedadesTSGC
    Public Property Descripcion As String
    Public Property CamposObligatorios As String
    Public Property CamposUnicos As String
    Public Property PermitirEliminar As Boolean = True
    ''' <summary>
    ''' Being Nullable, this can stay Nothing as a third state besides True and False.
    ''' </summary>
    Public Property PermitirExportar As Nullable(Of Boolean)
    Public Property EnlazarNulosOVacios As Boolean = False
    Public Property PermisosDefecto As Permisos
    Public Property CabeceraImpresion As String
    Public Property BusquedaAcentosInsensitivo As Boolean = False
End Class

''' <summary>
''' Every flag defaults to False, so a new instance grants nothing until it is set.
''' </summary>
Public Class Permisos
    Public Property Consultar As Boolean
    Public Property Nuevos As Boolean
    Public Property Eliminar As Boolean
    Public Property Modificar As Boolean
    Public Property Impresion As Boolean
    Public Property Otros As Boolean
    Public Property Exportar As Boolean
End Class

Public Class Plantilla
    Public Property idPlantilla As Integer
    Public Property Descripcion As String

End Class
Public Class Accion
    Public Property idAccion As Integer
    Public Property Descripcion As String
End Class


''' <summary>
''' All members are Shared, so a change applies process-wide to every application that reads them.
''' </summary>
Public Class Configuracion
    Public Delegate Function DelegadoModoSuperUsuario(Aplicacion As tsUserControl) As Boolean
    ''' <summary>
    ''' This stays Nothing until assigned, so callers must check it before invoking.
    ''' </summary>
    Public Shared FuncionModoSuperUsuario As DelegadoModoSuperUsuario
    Public Shared ModoBusquedaAND As Boolean = False      'Busca todas las palabras o caracteres que se separan por espacio y se repiten en todos los campos
    Public Shared ComportamientoValidacion As InvalidValueBehavior = InvalidValueBehavior.WaitForValidValue    'Comportamiento de Validacion en formularios. Si se usan reglas AllowLeaveEditor y WarningAllowLeaveEditor no se puede revertir to antiguo valor en un campo.
    Public Shared ModoEventosContextoSavingChanges As ModoContextoSavingChangesEnum = ModoContextoSavingChangesEnum.SoloDespuesGuardar
    Public Shared MostrarBotonCerrarEnPestaña As Boolean = True
    Public Shared NuevosRapido As Boolean = True
    Public Shared BusquedaAcentosInsensitivo As Boolean = False
End Class
Partial Public Class Comun
    ''' <summary>
    ''' When TagsApArefrescar is Nothing, every panel whose Tag differs from DocPanelTag is
    ''' refreshed. Otherwise only the first panel matching each listed tag is refreshed. Only the
    ''' direct DocumentGroup children of lg are searched. Example: with DocPanelTag "A" and panels
    ''' tagged A, B and C, only B and C are queued.
    ''' </summary>
    Public Shared Sub RefrescaAplicaciones(lg As LayoutGroup, TagsApArefrescar() As String, DocPanelTag As String)
        Try
            If TagsApArefrescar IsNot Nothing Then
                ' An exact type comparison, so classes derived from DocumentGroup are skipped.
                For Each dg As DocumentGroup In lg.Items.Where(Function(x) x.GetType Is GetType(DocumentGroup))
                    For Each ta As String In TagsApArefrescar
                        Dim ltsDocs = dg.Items.Where(Function(p) p.Tag = ta)
                        If ltsDocs.Count > 0 Then
                            ' Only the first panel with this tag is used; later panels sharing the
                            ' tag are not refreshed.
                            Dim tsDoc As DocumentPanel = ltsDocs.First
                            If tsDoc.Content.GetType Is GetType(ContenedorCabLin) Then
                                Dim tsUC As ApCabLin = DirectCast(tsDoc.Content, ContenedorCabLin).Aplicacion
                                ' ApCabLin and ApLineas are opt-out through DeshabilitarRefresco,
                                ' whereas tsUserControl below is opt-in through HabilitarRefresco.
                                If Not tsUC.DeshabilitarRefresco Then
                                    If Not tsUC.RefrescoSolicitado Then
                                        ' The flag is raised before queuing and is not cleared
                                        ' here, so further calls skip this application until other
                                        ' code resets it.
                                        tsUC.RefrescoSolicitado = True
                                        ' SystemIdle priority defers the refresh until the
                                        ' dispatcher has no more urgent work, so the caller
                                        ' finishes first.
                                        tsUC.uc.Dispatcher.BeginInvoke(New Action(Sub() tsUC.RefrescaUC(False, True)), Windows.Threading.DispatcherPriority.SystemIdle)
                                    End If
                                End If
                            ElseIf tsDoc.Content.GetType Is GetType(ContenedorLineas) Then
                                Dim tsUC As ApLineas = DirectCast(tsDoc.Content, ContenedorLineas).apLinea
                                If Not tsUC.DeshabilitarRefresco Then
                                    If Not tsUC.RefrescoSolicitado Then
                                        tsUC.RefrescoSolicitado = True
                                        ' ApLineas receives True as the first argument, whereas
                                        ' the other two container kinds receive False.
                                        tsUC.uc.Dispatcher.BeginInvoke(New Action(Sub() tsUC.RefrescaUC(True, True)), Windows.Threading.DispatcherPriority.SystemIdle)
                                    End If
                                End If

                            ElseIf tsDoc.Content.GetType Is GetType(ContenedorAplicacion) Then
                                Dim tsUC As tsUserControl = DirectCast(tsDoc.Content, ContenedorAplicacion)._Aplicacion
                                If tsUC.HabilitarRefresco Then
                                    If Not tsUC.RefrescoSolicitado Then
                                        tsUC.RefrescoSolicitado = True
                                        tsUC.Dispatcher.BeginInvoke(New Action(Sub() tsUC.RefrescaUC(False, True)), Windows.Threading.DispatcherPriority.SystemIdle)
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Else
                For Each dg As DocumentGroup In lg.Items.Where(Function(x) x.GetType Is GetType(DocumentGroup))
                    Dim ltsDocs = dg.Items.Where(Function(p) p.Tag <> DocPanelTag)
                    For Each tsDoc As DocumentPanel In ltsDocs
                        If tsDoc.Content.GetType Is GetType(ContenedorCabLin) Then
                            Dim tsUC As ApCabLin = DirectCast(tsDoc.Content, ContenedorCabLin).Aplicacion
                            If Not tsUC.DeshabilitarRefresco Then
                                If Not tsUC.RefrescoSolicitado Then
                                    tsUC.RefrescoSolicitado = True
                                    ' In this branch InvokeAsync uses Background priority, which
                                    ' runs ahead of SystemIdle, so these refreshes start sooner
                                    ' than in the tag-list branch.
                                    tsUC.uc.Dispatcher.InvokeAsync(Sub() tsUC.RefrescaUC(False, True), Windows.Threading.DispatcherPriority.Background)
                                End If
                            End If
                        ElseIf tsDoc.Content.GetType Is GetType(ContenedorLineas) Then
                            Dim tsUC As ApLineas = DirectCast(tsDoc.Content, ContenedorLineas).apLinea
                            If Not tsUC.DeshabilitarRefresco Then
                                If Not tsUC.RefrescoSolicitado Then
                                    tsUC.RefrescoSolicitado = True
                                    tsUC.uc.Dispatcher.InvokeAsync(Sub() tsUC.RefrescaUC(True, True), Windows.Threading.DispatcherPriority.Background)
                                End If
                            End If

                        ElseIf tsDoc.Content.GetType Is GetType(ContenedorAplicacion) Then
                            Dim tsUC As tsUserControl = DirectCast(tsDoc.Content, ContenedorAplicacion)._Aplicacion
                            If tsUC.HabilitarRefresco Then
                                If Not tsUC.RefrescoSolicitado Then
                                    tsUC.RefrescoSolicitado = True
                                    tsUC.Dispatcher.InvokeAsync(Sub() tsUC.RefrescaUC(False, True), Windows.Threading.DispatcherPriority.Background)
                                End If
                            End If
                        End If
                    Next
                Next
            End If
        Catch ex As Exception
            ' Any exception ends the whole walk, so panels after the failing one are not queued,
            ' and the error only reaches debug output.
            Debug.Write(ex.Message)
        End Try
    End Sub
    Public Delegate Sub ErrorNoControlado(Aplicacion As String, ex As Exception)

End Class
