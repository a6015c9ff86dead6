' Holds small reusable WPF pieces: a shared text brush, converters for grid row parity,
' TimeSpan-to-DateTime, and TimeSpan to and from a signed "hh:mm" string, plus a behavior that
' trims a TextEdit's text when focus leaves it. The classes share no state, and each converter
' works on the value it is handed.
Imports System.Windows.Data
Imports DevExpress.Xpf.Data
Imports System.Windows.Media
Imports System.Globalization
Imports DevExpress.Xpf.Editors
Imports DevExpress.Mvvm.UI.Interactivity
Imports System.Windows

Namespace Plantillas
Public Class Comun

    ''' <summary>
    ''' A single shared instance, so changing its color affects every place that uses it.
    ''' </summary>
    Public Shared ColorTexto As SolidColorBrush = New SolidColorBrush(Colors.DarkGray)

End Class
Public Class Impar
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

        ' Any value that is neither Nothing nor a RowHandle throws an InvalidCastException here.
        Dim Indice As RowHandle = CType(value, RowHandle)

        Dim Num = If(Indice Is Nothing, 0, Indice.Value)

        ' True for odd handles: handle 3 gives 1 and True. A negative handle such as -1 gives -1
        ' Mod 2 = -1, so it counts as not odd.
        Return (Num Mod 2) > 0

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' The value is passed back unchanged.
        Return value
    End Function

End Class
Public Class DateTimeToTimeSpanConverter
    Implements System.Windows.Data.IValueConverter


    Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing Then Return Nothing

        Dim ts As TimeSpan = value
        Dim hoy As DateTime = Now
        ' Only hours, minutes, seconds and milliseconds are placed on today's date, so days are
        ' dropped: 1.02:30 becomes today at 02:30.
        Return New DateTime(hoy.Year, hoy.Month, hoy.Day, ts.Hours, ts.Minutes, ts.Seconds, ts.Milliseconds)
    End Function

    Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        If value Is Nothing Then Return Nothing

        ' Only the time part is kept, and the date is discarded.
        Return CDate(value).TimeOfDay
    End Function
End Class

Public Class TimeSpanConverter
    Implements System.Windows.Data.IValueConverter


    Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

        Dim t = CType(value, TimeSpan?)

        If t.HasValue = False Then
            Return Nothing
        End If

        ' Whole hours come from TotalHours, so days fold into hours: 1 day 2:05 gives "26:05".
        ' PadLeft sets only a two-digit minimum, so 120 hours gives "120:00".
        Dim d = Fix(Math.Abs(t.Value.TotalHours)).ToString.PadLeft(2, "0"c) & ":" &
                Math.Abs(t.Value.Minutes).ToString.PadLeft(2, "0"c)

        ' The sign comes from Ticks because truncation can lose it: -0:30 has TotalHours -0.5, Fix
        ' gives 0, and the result becomes "-00:30".
        If t.Value.Ticks < 0 Then d = "-" & d

        Return d

    End Function

    Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

        Try

            If value Is Nothing Then Return Nothing

            Dim t = CStr(value)

            If t = "" Then Return Nothing

            If t.StartsWith("-") Then
                ' For "-01:30", the first part "-01" gives -1, Abs gives 1, and minutes give 30.
                ' The TimeSpan 1:30 is then negated, and seconds are always 0.
                Dim ts = New TimeSpan(Math.Abs(CInt(t.Split(":"c)(0))), CInt(t.Split(":"c)(1)), 0)
                Return -ts
            Else
                ' TimeSpan normalizes minutes above 59, so "01:90" becomes 2:30. Text with no
                ' colon fails at index 1 and goes to the Catch.
                Dim ts = New TimeSpan(CInt(t.Split(":"c)(0)), CInt(t.Split(":"c)(1)), 0)
                Return ts
            End If

        Catch ex As Exception
            ' UnsetValue tells the binding engine the conversion failed, so the source property is
            ' not updated.
            Return Windows.DependencyProperty.UnsetValue
        End Try

    End Function
End Class

Public Class TrimTextOnLostFocusBehavior
    Inherits Behavior(Of TextEdit)

    Protected Overrides Sub OnAttached()
        MyBase.OnAttached()
        ' The handler added here is removed in OnDetaching, so a detached behavior no longer
        ' reacts to focus changes.
        AddHandler AssociatedObject.IsKeyboardFocusWithinChanged, AddressOf AssociatedObject_IsKeyboardFocusWithinChanged
    End Sub

    Protected Overrides Sub OnDetaching()
        MyBase.OnDetaching()
        RemoveHandler AssociatedObject.IsKeyboardFocusWithinChanged, AddressOf AssociatedObject_IsKeyboardFocusWithinChanged
    End Sub

    Private Sub AssociatedObject_IsKeyboardFocusWithinChanged(ByVal sender As Object, ByVal e As DependencyPropertyChangedEventArgs)
        Dim s = TryCast(AssociatedObject.EditValue, String)
        ' The trim runs only when keyboard focus leaves, when NewValue is False, and only when
        ' EditValue is a string. Other values are left alone.
        If CBool(e.NewValue) = False AndAlso (Not s Is Nothing) Then
            AssociatedObject.EditValue = s.Trim()
        End If
    End Sub

End Class
End Namespace
