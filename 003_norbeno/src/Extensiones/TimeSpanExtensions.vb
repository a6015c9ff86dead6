Namespace Extensiones
Public Module TimeSpanExtensions
    ''' <summary>
    ''' formatea un intervalo en hh:mm
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()>
    Public Function TimeSpanAHoraString(ts As Nullable(Of TimeSpan)) As String

        If Not ts.HasValue Then Return "00:00"
        If ts.Value.Ticks = 0 Then
            Return "00:00"
        End If
        If ts.Value.TotalMinutes <= -1 Then
            ' TotalHours is truncated and minutes use Abs: -90 minutes gives "-01:30". Seconds are
            ' dropped, so less than a minute below zero gives "00:00".
            Return "-" & Fix(Math.Abs(ts.Value.TotalHours)).ToString.PadLeft(2, "0") & ":" & Math.Abs(ts.Value.Minutes).ToString.PadLeft(2, "0")
        Else
            Return Fix(Math.Abs(ts.Value.TotalHours)).ToString.PadLeft(2, "0") & ":" & Math.Abs(ts.Value.Minutes).ToString.PadLeft(2, "0")
        End If


    End Function

End Module
End Namespace
