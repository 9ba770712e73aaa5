Imports System.Runtime.CompilerServices

Namespace Extensiones

    Public Module TimeSpanExtensions

        ''' <summary>Hours and minutes as "hh:mm" ("-01:30"; hours past 24 kept, "30:15"); Nothing gives "".</summary>
        <Extension()>
        Public Function TimeSpanAHoraString(ByVal t As TimeSpan?) As String
            If Not t.HasValue Then Return ""
            Dim v = t.Value.Duration
            Return If(t.Value < TimeSpan.Zero, "-", "") & CLng(Math.Floor(v.TotalHours)).ToString("00") & ":" & v.Minutes.ToString("00")
        End Function

    End Module

End Namespace
