' A DevExpress grid that can make all columns read-only and restore them, raises cancelable delete
' and export events, optionally filters rows by accent-insensitive search, and keeps a multi-row
' selection across grouping and filtering. The selection lives in a hashtable keyed by list source
' index. It is reset on each new ItemsSource, updated from the visible data rows on
' SelectionChanged, and re-applied after grouping or filtering. During re-application updateLocker
' is held so the SelectionChanged handler ignores the changes it causes. ElementosSeleccionados
' mirrors the selected rows in list-index order for callers.
Imports System.Collections
Imports System.Windows
Imports System.Windows.Input
Imports DevExpress.Mvvm
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports norbeno.Extensiones


Public Class tsGridControl
Inherits DevExpress.Xpf.Grid.GridControl

Public Property PropiedadesTS As New PropiedadesTS
Public Property PropiedadesTSGC As New PropiedadesTSGC

''' <summary>
''' Makes every current column non-editable; ReEstableceValoresDefectoSoloLectura reverses it.
''' </summary>
Public Sub EstableceSoloLectura()
	For Each col As GridColumn In Columns
		If col.CellTemplate Is Nothing Then
			col.ReadOnly = True
		Else
			col.AllowEditing = DevExpress.Utils.DefaultBoolean.False
		End If
	Next
End Sub

''' <summary>
''' Restores editability after EstableceSoloLectura. A tsGridColumn follows its own SoloLectura
''' flag. Any other untemplated column becomes editable, but any other templated column stays
''' locked. The exact-type check means a subclass of tsGridColumn is handled as a plain column.
''' </summary>
Public Sub ReEstableceValoresDefectoSoloLectura()
	For Each col As GridColumn In Columns
		If col.CellTemplate Is Nothing Then
			If col.GetType() Is GetType(tsGridColumn) Then
				col.ReadOnly = DirectCast(col, tsGridColumn).SoloLectura
			Else
				col.ReadOnly = False
			End If
		Else
			If col.GetType() Is GetType(tsGridColumn) Then
				If DirectCast(col, tsGridColumn).SoloLectura Then
					If col.CellTemplate Is Nothing Then
						col.ReadOnly = True
					Else
						col.AllowEditing = DevExpress.Utils.DefaultBoolean.False
					End If
				Else
					col.AllowEditing = DevExpress.Utils.DefaultBoolean.True
				End If
			Else
				If col.CellTemplate Is Nothing Then
					col.ReadOnly = True
				Else
					col.AllowEditing = DevExpress.Utils.DefaultBoolean.False
				End If
			End If
		End If
	Next
End Sub

Private _NombreTablaBase As String
Public Property NombreTablaBase As String
	Get
		Return _NombreTablaBase
	End Get
	Set(value As String)
		_NombreTablaBase = value
	End Set
End Property

Public Event AntesEliminar(gc As tsGridControl, ByRef Cancelar As Boolean)
Public Event DespuesEliminar(gc As tsGridControl)
Public Event EnterPulsado()
Public Event SeleccionCambiada(gc As tsGridControl, e As GridSelectionChangedEventArgs)
Public Event AntesExportar(gc As tsGridControl, ByRef Cancelar As Boolean)

Public Property ComandoDelegado As DelegateCommand(Of Object)

''' <summary>
''' Cancelar is passed ByRef as the function's own return variable, so a handler setting it to True
''' makes the call return True; with no handler it returns False.
''' </summary>
Friend Function LanzaAntesExportar(gc As tsGridControl) As Boolean
	RaiseEvent AntesExportar(gc, LanzaAntesExportar)
End Function

Friend Function LanzaAntesEliminar(gc As tsGridControl) As Boolean
	RaiseEvent AntesEliminar(gc, LanzaAntesEliminar)
End Function

Friend Function LanzaDespuesEliminar(gc As tsGridControl) As Boolean
	RaiseEvent DespuesEliminar(gc)
End Function

Friend Function LanzaEnterPulsado() As Boolean
	RaiseEvent EnterPulsado()
End Function

Public Sub New()
End Sub

Dim NumeroColumnasAgrupadas As Integer

#Region " Multi - selection"
''' <summary>
''' Locks before regrouping so that selection changes the grid raises while rebuilding groups are
''' not written into the stored selection.
''' </summary>
Friend Sub MyGridControl_StartGrouping(sender As Object, e As RoutedEventArgs)
	updateLocker.Lock()
End Sub
Public Function ObtieneNumeroColumnasAgrupadas() As Integer
	' Devuelve el número de columnas agrupadas
	Return (From x In Columns Where x.IsGrouped).Count
End Function

''' <summary>
''' Re-selects every stored index in one BeginSelection/EndSelection batch. Unlocking comes last, so
''' changes raised by this re-selection are ignored by MyGridControl_SelectionChanged.
''' </summary>
Friend Sub MyGridControl_EndGrouping(sender As Object, e As RoutedEventArgs)
	BeginSelection()

	For Each i As Integer In OrderedSelection
		If CBool(selection(i)) Then SelectItem(GetRowHandleByListIndex(i))
	Next

	EndSelection()
	updateLocker.Unlock()
End Sub

''' <summary>
''' Key is the list source index and value is a Boolean selected flag; for example {0:False, 1:True,
''' 2:True} means the second and third source items are selected.
''' </summary>
Private selection As Hashtable = New Hashtable()

''' <summary>
''' Ascending order makes ElementosSeleccionados follow source order, not the order in which rows
''' were clicked.
''' </summary>
Private ReadOnly Property OrderedSelection() As IEnumerable
	Get
		Return From x In selection.Keys.Cast(Of Integer)() Order By x
	End Get
End Property

Private updateLocker As Locker = New Locker()

''' <summary>
''' Seeds a False entry per source item. Interlocked.Increment(c) - 1 yields 0, 1, 2… so three items
''' give keys 0, 1, 2. A source that is not IEnumerable leaves the table empty.
''' </summary>
Protected Overrides Sub OnItemsSourceChanged(ByVal oldValue As Object, ByVal newValue As Object)
	MyBase.OnItemsSourceChanged(oldValue, newValue)

	selection.Clear()

	Dim enumerable As IEnumerable = TryCast(newValue, IEnumerable)
	If enumerable Is Nothing Then Return

	Dim c As Integer = 0
	For Each obj As Object In enumerable
		selection(System.Threading.Interlocked.Increment(c) - 1) = False
	Next obj
End Sub

#End Region

Public ElementosSeleccionados As ObservableCollectionCore(Of Object)
''' <summary>
''' The accent-insensitive filter is attached only if a flag is set at this moment; changing either
''' flag later has no effect.
''' </summary>
Protected Overrides Sub OnInitialized(e As EventArgs)
	MyBase.OnInitialized(e)
	Try
        AddHandler SelectionChanged, AddressOf MyGridControl_SelectionChanged
        ElementosSeleccionados = New ObservableCollectionCore(Of Object)()
		AddHandler EndGrouping, AddressOf MyGridControl_EndGrouping
		AddHandler StartGrouping, AddressOf MyGridControl_StartGrouping

        If PropiedadesTSGC.BusquedaAcentosInsensitivo Or Configuracion.BusquedaAcentosInsensitivo Then AddHandler CustomRowFilter, AddressOf MyGridControl_CustomRowFilter
		ConSeleccion = True
		If View IsNot Nothing Then
			If TypeOf View Is TableView Then
                DirectCast(View, TableView).AllowFixedColumnMenu = True
            End If

			If Configuracion.ModoBusquedaAND Then
                View.SearchPanelParseMode = SearchPanelParseMode.And
            End If
			View.SearchPanelPosition = SearchPanelPosition.Top
		End If

	Catch ex As Exception
		Debug.Write(ex.Message)
	End Try
End Sub

''' <summary>
''' A row stays visible if any visible column's display text contains any search term, after
''' lowercasing and removing diacritics. Terms are combined with OR: searching "jose lopez" turns
''' into "jose" and "lopez", and a row with "José" in one cell is shown even without "lopez".
''' </summary>
Private Sub MyGridControl_CustomRowFilter(ByVal sender As Object, ByVal e As RowFilterEventArgs)

	Dim gridControl1 As GridControl = TryCast(sender, GridControl)
	If gridControl1.ItemsSource IsNot Nothing Then
		If gridControl1 Is Nothing Then Return

		Dim frase As String = gridControl1.View.SearchString.NothingAVacio
		If frase.Trim = "" Then Return

		' Empty terms from repeated or trailing spaces are dropped, since an empty term would
		' match every cell.
		Dim substrings As String() = RemoveDiacriticsCustom(frase.ToLowerInvariant()).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)

		' The row starts hidden and is marked handled so this test replaces the grid's own
		' decision for it; only a match below turns it visible again.
		e.Visible = False
		e.Handled = True

		For Each col As GridColumn In gridControl1.Columns
			Dim cellValue As String = RemoveDiacriticsCustom(gridControl1.GetCellDisplayText(gridControl1.GetRowHandleByListIndex(e.ListSourceRowIndex), col).ToLowerInvariant())

			If col.Visible Then

				For Each substring As String In substrings
					If cellValue.Contains(substring) Then
						e.Visible = True
						Exit For
					End If
				Next

                If e.Visible Then Exit For
            End If
		Next
	End If
End Sub

''' <summary>
''' FormD splits "é" into "e" plus a combining accent, which has category NonSpacingMark and is
''' dropped; FormC then recomposes what remains, giving "e".
''' </summary>
Private Shared Function RemoveDiacriticsCustom(ByVal text As String) As String
	Dim normalized = text.Normalize(System.Text.NormalizationForm.FormD)
	Dim sb = normalized.Where(Function(ch) System.Globalization.CharUnicodeInfo.GetUnicodeCategory(ch) <> System.Globalization.UnicodeCategory.NonSpacingMark)
	Return String.Concat(sb).Normalize(System.Text.NormalizationForm.FormC)
End Function

''' <summary>
''' Stops recording and restoring selection. The custom row filter, if attached, stays in place.
''' </summary>
Public Sub DeshabilitaSeleccionMultiple()
	RemoveHandler SelectionChanged, AddressOf MyGridControl_SelectionChanged
	RemoveHandler EndGrouping, AddressOf MyGridControl_EndGrouping
	RemoveHandler StartGrouping, AddressOf MyGridControl_StartGrouping

	ConSeleccion = False
End Sub

Dim ConSeleccion As Boolean = False

''' <summary>
''' Visits only the data rows currently reachable, including rows inside collapsed groups, and
''' stores each one's selected state. Filtered-out rows keep their earlier flag, so a selection
''' survives a filter being applied and removed. The list is then rebuilt in one
''' BeginUpdate/EndUpdate batch so observers get a single change.
''' </summary>
Friend Sub MyGridControl_SelectionChanged(sender As Object, e As GridSelectionChangedEventArgs)
	Try
		If ConSeleccion AndAlso Not updateLocker.IsLocked Then

			Dim rowHandles = GetDataRowHandles()
			For i = 0 To rowHandles.Count - 1
				Dim row As Integer = rowHandles(i)
				selection(GetListIndexByRowHandle(row)) = View.IsRowSelected(row)
			Next i

			ElementosSeleccionados.BeginUpdate()
			ElementosSeleccionados.Clear()
			For Each i As Integer In OrderedSelection
				If CBool(selection(i)) Then ElementosSeleccionados.Add(GetRowByListIndex(i))
			Next
			ElementosSeleccionados.EndUpdate()
			RaiseEvent SeleccionCambiada(DirectCast(sender, tsGridControl), e)
		End If

	Catch ex As Exception
		Debug.Write(ex.Message)
	End Try
End Sub

''' <summary>
''' With the checkbox selector column shown, the grid's filter pass can drop selections, so the
''' stored selection is re-applied under lock right after filtering. Otherwise filtering runs
''' unchanged.
''' </summary>
Protected Overrides Sub ApplyFilter(ByVal checkFilterEnabled As Boolean, ByVal Optional skipIfFilterEquals As Boolean = False)
	If ConSeleccion Then
		If DirectCast(View, TableView).ShowCheckBoxSelectorColumn Then
			updateLocker.DoLockedAction(
				Sub()
					MyBase.ApplyFilter(checkFilterEnabled, skipIfFilterEquals)

					BeginSelection()
					For Each i As Integer In OrderedSelection
						If CBool(selection(i)) Then SelectItem(GetRowHandleByListIndex(i))
					Next
					EndSelection()
				End Sub)
		Else
			MyBase.ApplyFilter(checkFilterEnabled, skipIfFilterEquals)
        End If
	Else
		MyBase.ApplyFilter(checkFilterEnabled, skipIfFilterEquals)

    End If
End Sub

''' <summary>
''' Expanded group rows are skipped because their children appear as visible rows themselves.
''' Collapsed groups are walked recursively so their hidden data rows are still counted.
''' </summary>
Public Function GetDataRowHandles() As List(Of Integer)
	Dim rowHandles As New List(Of Integer)()
	For i As Integer = 0 To VisibleRowCount - 1
		Dim rowHandle As Integer = GetRowHandleByVisibleIndex(i)
		If IsGroupRowHandle(rowHandle) Then
			If Not IsGroupRowExpanded(rowHandle) Then rowHandles.AddRange(GetDataRowHandlesInGroup(rowHandle))
		Else
			rowHandles.Add(rowHandle)
		End If
	Next i
	Return rowHandles
End Function
''' <summary>
''' Recurses through nested groups and returns only data row handles, in child order.
''' </summary>
Public Function GetDataRowHandlesInGroup(ByVal groupRowHandle As Integer) As List(Of Integer)
	Dim rowHandles As New List(Of Integer)()
	For i As Integer = 0 To GetChildRowCount(groupRowHandle) - 1
		Dim rowHandle As Integer = GetChildRowHandle(groupRowHandle, i)
		If IsGroupRowHandle(rowHandle) Then
			rowHandles.AddRange(GetDataRowHandlesInGroup(rowHandle))
		Else
			rowHandles.Add(rowHandle)
		End If
	Next i
	Return rowHandles
End Function

#Region "MySelectedItems"
	Public ReadOnly Property MySelectedItems As IList
		Get
			Return ElementosSeleccionados
		End Get
	End Property

#Region " MatchItemsByRow"
Public Property PopupFilterModeInicializado As Boolean

#End Region
	Public Sub New(ByVal dcoe As DevExpress.Xpf.Grid.Native.IDataControlOriginationElement)
		MyBase.New(dcoe)
	End Sub

	''' <summary>
	''' Returns Nothing when the field is unknown to the data provider; the caller then leaves that
	''' column's popup mode unchanged.
	''' </summary>
	Public Function GetColumnType(column As GridColumn) As Type
		Dim columnInfo As DevExpress.Data.DataColumnInfo = Me.DataProviderBase.Columns(column.FieldName)
		If columnInfo Is Nothing Then
			Return Nothing
		End If

		Return columnInfo.Type
	End Function

	''' <summary>
	''' Runs its body once per grid, and only after ItemsSource is set. Text and integer or double
	''' columns get a checked-list popup, date columns get the Excel-style popup, and any other type
	''' keeps the default.
	''' </summary>
	Public Shared Sub EstableceFilterPopupModePredeterminados(gr As tsGridControl)
		If Not gr.PopupFilterModeInicializado Then
			If gr.ItemsSource IsNot Nothing Then
				gr.PopupFilterModeInicializado = True
				For Each col In gr.Columns
					Dim tipo As Type = gr.GetColumnType(col)
					Select Case tipo
						Case GetType(String), GetType(Integer), GetType(Nullable(Of Integer)), GetType(Double), GetType(Nullable(Of Double))
							col.FilterPopupMode = FilterPopupMode.CheckedList
						Case GetType(DateTime), GetType(Date), GetType(DateTime?), GetType(Nullable(Of DateTime))
							col.FilterPopupMode = FilterPopupMode.Excel
					End Select
				Next
			End If
		End If
	End Sub

	''' <summary>
	''' ElementosSeleccionados is replaced with a new collection, so code holding the previous
	''' instance no longer sees selection updates; MySelectedItems returns the current one.
	''' </summary>
	Private Sub tsGridControl_ItemsSourceChanged(sender As Object, e As ItemsSourceChangedEventArgs) Handles Me.ItemsSourceChanged
		EstableceFilterPopupModePredeterminados(sender)
		ElementosSeleccionados = New ObservableCollectionCore(Of Object)()
	End Sub
#End Region

#Region "SelecciónMúltiple"
	Private Property _SeleccionMultiple As Boolean
	''' <summary>
	''' Maps the flag onto SelectionMode; the numpad shortcuts below also read it.
	''' </summary>
	Public Property SeleccionMultiple As Boolean
		Set(value As Boolean)
			_SeleccionMultiple = value
			If value Then
				SelectionMode = MultiSelectMode.MultipleRow
			Else
				SelectionMode = MultiSelectMode.None
			End If
		End Set
		Get
			Return _SeleccionMultiple
		End Get
	End Property

	''' <summary>
	''' Numpad plus selects all rows and numpad minus clears the selection, but only with multiple
	''' selection on and no cell being edited, so an open editor still receives the key. Ctrl+N
	''' checks only the left Ctrl key; it moves to the next row and the first column, and does not
	''' mark the key as handled.
	''' </summary>
	Private Sub tsGridControl_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
		Select Case e.Key
			' Key.Add and Key.Subtract are the numpad plus and minus keys; an open cell editor
			' keeps them, so it can take a sign.
			Case Key.Add
				If _SeleccionMultiple AndAlso Not View.IsEditing Then
					SelectAll()
					e.Handled = True
				End If
			Case Key.Subtract
				If _SeleccionMultiple AndAlso Not View.IsEditing Then
					UnselectAll()
					e.Handled = True
				End If
			Case Key.N
				If e.KeyboardDevice.IsKeyDown(Key.LeftCtrl) Then
					Me.View.MoveNextRow()
					Me.CurrentColumn = Me.Columns(0)
				End If
		End Select
	End Sub
#End Region

End Class
