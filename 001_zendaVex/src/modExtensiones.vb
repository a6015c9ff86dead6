' Extension helpers used across the UI. They search the WPF visual tree downward or upward for
' elements of a given type, reach an entity's ObjectContext, and collect grid data row handles
' including those in collapsed groups. Others build grid columns from a type's property names,
' render an element to JPEG bytes, and read an EntityKey from a DbContext. ObtieneCampos supplies
' the names that AgregaTodosCampos turns into columns, GetDataRowHandles relies on the recursive
' GetDataRowHandlesInGroup, and the DbEntityEntry overload of GetEntityKey delegates to the entity
' overload.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports DevExpress.Xpf.Grid

Public Module modExtensiones
    ''' <summary>
    ''' Busca en el control especificado cualquier control del mismo tipo de T
    ''' </summary>
    ''' <typeparam name="T">Tipo de control de busqueda</typeparam>
    ''' <param name="depObj">Control a iniciar busqueda</param>
    ''' <returns>Primer control del mismo tipo</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ObtieneHijoDeTipo(Of T As DependencyObject)(ByVal depObj As DependencyObject) As T
        If depObj Is Nothing Then Return Nothing

        For i = 0 To (VisualTreeHelper.GetChildrenCount(depObj) - 1)
            Dim child As DependencyObject = VisualTreeHelper.GetChild(depObj, i)

            ' Each child is tested before its own subtree, which is searched before the next
            ' sibling, so the first match in depth-first pre-order wins. depObj itself is never
            ' tested.
            Dim result = If(TryCast(child, T), ObtieneHijoDeTipo(Of T)(child))
            If result Is Nothing Then Continue For

            Return result
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Obtiene una lista de todos los controles del mismo tipo de T en el control especificado
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub ObtieneHijosDeTipo(Of T As DependencyObject)(ByVal depObj As DependencyObject,
                                                            ByRef lista As List(Of T))
        If depObj Is Nothing Then Return

        ' lista is ByRef, so a caller passing Nothing gets a new list back, and the recursive
        ' calls all fill that same list.
        If lista Is Nothing Then lista = New List(Of T)

        For i = 0 To (VisualTreeHelper.GetChildrenCount(depObj) - 1)
            Dim child As DependencyObject = VisualTreeHelper.GetChild(depObj, i)

            Dim result = TryCast(child, T)
            If result Is Nothing Then
                ' En caso de no ser del tipo buscado, revisar childs
                ObtieneHijosDeTipo(Of T)(child, lista)
            Else
                ' The subtree of a matching element is not searched, so a T nested inside another
                ' T is not collected.
                lista.Add(result)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Busca en el control padre especificado cualquier control del mismo tipo de T
    ''' </summary>
    ''' <typeparam name="T">Tipo de control de busqueda</typeparam>
    ''' <param name="depObj">Control donde se inicia busqueda</param>
    ''' <returns>Primer control del mismo tipo</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ObtienePadreDeTipo(Of T As DependencyObject)(ByVal depObj As DependencyObject) As T
        If depObj Is Nothing Then Return Nothing

        Dim parent As DependencyObject = Nothing

        Do
            parent = VisualTreeHelper.GetParent(depObj)

            If parent IsNot Nothing Then
                ' Climbing happens through the recursion. If the parent is not T, the rest of the
                ' ancestor chain is searched by the recursive call, so the Do loop body never
                ' repeats: it either returns or exits.
                Dim result = If(TryCast(parent, T), ObtienePadreDeTipo(Of T)(parent))
                If result Is Nothing Then Exit Do

                Return result
            End If

        Loop While parent IsNot Nothing

        ' Reached when there is no visual parent or no ancestor of type T.
        Return Nothing
    End Function

    ''' <summary>
    ''' Devuelve el contexto de la Entidad
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ObtieneContexto(Entidad As System.Data.Objects.DataClasses.IEntityWithRelationships) As System.Data.Objects.ObjectContext
        If Entidad Is Nothing Then Throw New ArgumentNullException()

        Dim relManager As System.Data.Objects.DataClasses.RelationshipManager = Entidad.RelationshipManager

        ' The context is reached through the first related end, so an entity type with no
        ' relationships throws even when it is attached.
        Dim firstRelatedEndOrDefault As System.Data.Objects.DataClasses.IRelatedEnd = relManager.GetAllRelatedEnds().FirstOrDefault
        If firstRelatedEndOrDefault Is Nothing Then Throw New Exception("No relationships found")

        ' A Nothing source query is reported as a detached entity. A query that is not an
        ' ObjectQuery throws an InvalidCastException instead.
        Dim query = DirectCast(firstRelatedEndOrDefault.CreateSourceQuery, System.Data.Objects.ObjectQuery)
        If query Is Nothing Then Throw New Exception("The Entity is Detached")

        Return query.Context
    End Function

    ''' <summary>
    ''' Devuelve una lista de los DataRowHandles presentes en el grid incluyendo los de grupos colapsados
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Public Function GetDataRowHandles(grid As GridControl) As List(Of Integer)
        Dim result As New List(Of Integer)
        For i = 0 To grid.VisibleRowCount - 1
            Dim handle = grid.GetRowHandleByVisibleIndex(i)
            ' Expanded groups add nothing themselves because their children appear as later
            ' visible rows. Example: group A is expanded with 2 rows and group B is collapsed with
            ' 3. A's 2 rows come from this loop and B's 3 from GetDataRowHandlesInGroup, and group
            ' handles are never added.
            If grid.IsGroupRowHandle(handle) Then
                If Not grid.IsGroupRowExpanded(handle) Then
                    result.AddRange(GetDataRowHandlesInGroup(grid, handle))
                End If
            Else
                result.Add(handle)
            End If
        Next
        Return result
    End Function

    Private Function GetDataRowHandlesInGroup(grid As GridControl, groupRowHandle As Integer) As List(Of Integer)
        Dim result As New List(Of Integer)
        For i = 0 To grid.GetChildRowCount(groupRowHandle) - 1
            Dim childHandle = grid.GetChildRowHandle(groupRowHandle, i)
            ' Nested groups are always descended into, expanded or not, because nothing under a
            ' collapsed group is visible.
            If grid.IsGroupRowHandle(childHandle) Then
                result.AddRange(GetDataRowHandlesInGroup(grid, childHandle))
            Else
                result.Add(childHandle)
            End If
        Next
        Return result
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function ObtieneCampos(T As Type) As List(Of String)
        Dim funciones As New List(Of String)

        Dim camposObjeto() = T.GetProperties()

        ' Navigation and state properties are skipped by type name. Properties whose type has no
        ' base type (an interface or Object) or derives directly from EntityObject are also
        ' skipped. An Integer property (base ValueType) or a String one (base Object) is kept.
        For Each campo In camposObjeto.Where(Function(x) Not (x.PropertyType.Name.Contains("EntityReference") Or x.PropertyType.Name.Contains("EntityCollection") Or x.PropertyType.Name.Contains("EntityState") Or x.PropertyType.Name.Contains("EntityKey") Or If(x.PropertyType.BaseType Is Nothing, True, x.PropertyType.BaseType.Name = "EntityObject")))
            funciones.Add(campo.Name)
        Next

        Return funciones
    End Function

    ''' <summary>
    ''' Agrega todas las columnas que puede de un tipo generico
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub AgregaTodosCampos(tsgrid As tsGridControl, T As Type, Visible As Boolean)

        Try
            Dim lst = ObtieneCampos(T)

            For Each nombreCampo In lst
                ' A property is skipped if a column with that FieldName already exists or if its
                ' name is "seleccionar" in any case, so repeated calls add no duplicates.
                If Not tsgrid.Columns.Any(Function(x) x.FieldName = nombreCampo) And nombreCampo.ToLower = "seleccionar" = False Then
                    Dim GridColumn As New tsGridColumn
                    GridColumn.FieldName = nombreCampo
                    GridColumn.IsSmart = True
                    GridColumn.Visible = Visible
                    tsgrid.Columns.Add(GridColumn)
                End If
            Next

        Catch ex As Exception
            ' The exception is rewrapped with the same message and the original kept as
            ' InnerException.
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' saca una foto del control en el formato jpg
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ObtieneImagen(ByVal source As UIElement, ByVal scale As Double, ByVal quality As Integer) As Byte()
        Dim actualHeight As Double = source.RenderSize.Height
        Dim actualWidth As Double = source.RenderSize.Width

        ' RenderSize must already be set by layout. A 200x100 element at scale 1.5 gives a 300x150
        ' bitmap at 96 DPI, with the sizes converted to whole pixels.
        Dim renderHeight As Double = actualHeight * scale
        Dim renderWidth As Double = actualWidth * scale

        Dim renderTarget As RenderTargetBitmap = New RenderTargetBitmap(renderWidth, renderHeight, 96, 96, PixelFormats.Pbgra32)
        Dim sourceBrush As VisualBrush = New VisualBrush(source)

        Dim drawVisual As DrawingVisual = New DrawingVisual()
        Dim drawContext As DrawingContext = drawVisual.RenderOpen()

        ' Closing the DrawingContext at End Using commits the drawing, which must happen before
        ' Render below.
        Using drawContext
            ' The scale transform lets both rectangles use the element's own size and still fill
            ' the enlarged bitmap.
            drawContext.PushTransform(New ScaleTransform(scale, scale))
            ' A white rectangle is drawn under the element, so its transparent parts appear white
            ' in the JPEG.
            drawContext.DrawRectangle(Brushes.White, Nothing, New Rect(New Point(0, 0), New Point(actualWidth, actualHeight)))
            drawContext.DrawRectangle(sourceBrush, Nothing, New Rect(New Point(0, 0), New Point(actualWidth, actualHeight)))
        End Using

        renderTarget.Render(drawVisual)

        Dim jpgEncoder As JpegBitmapEncoder = New JpegBitmapEncoder()
        ' JpegBitmapEncoder accepts QualityLevel values from 1 to 100 and throws for values
        ' outside that range.
        jpgEncoder.QualityLevel = quality
        jpgEncoder.Frames.Add(BitmapFrame.Create(renderTarget))

        Dim b() As Byte

        Using mem As New IO.MemoryStream
            jpgEncoder.Save(mem)
            b = mem.ToArray
        End Using

        Return b
    End Function

    <System.Diagnostics.DebuggerStepThrough> _
    Public Function GetEntityKey(Of T As Class)(ByVal context As DbContext, ByVal entity As T) As EntityKey
        ' The underlying ObjectContext is reached by casting the DbContext to
        ' IObjectContextAdapter.
        Dim objContext As System.Data.Objects.ObjectContext = DirectCast(context, Infrastructure.IObjectContextAdapter).ObjectContext
        Dim stateEntry As System.Data.Objects.ObjectStateEntry = Nothing
        ' Returns Nothing for a Nothing entity or one not tracked by this context.
        If Object.ReferenceEquals(entity, Nothing) = False AndAlso objContext.ObjectStateManager.TryGetObjectStateEntry(entity, stateEntry) Then
            Return stateEntry.EntityKey
        Else
            Return Nothing
        End If
    End Function
    <System.Runtime.CompilerServices.Extension> _
    <System.Diagnostics.DebuggerStepThrough> _
    Public Function GetEntityKey(Of T As Class)(ByVal context As DbContext, ByVal dbEntityEntry As Infrastructure.DbEntityEntry(Of T)) As EntityKey
        ' A Nothing entry returns Nothing. Otherwise the lookup goes through the entity overload
        ' using the entry's Entity.
        If dbEntityEntry Is Nothing = False Then
            Return GetEntityKey(Of T)(context, dbEntityEntry.Entity)
        Else
            Return Nothing
        End If
    End Function



End Module
