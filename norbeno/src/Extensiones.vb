Imports System.Runtime.CompilerServices
Imports System.Text

Namespace Extensiones

    Public Module StringExtensions

        ''' <summary>
        ''' Replaces each character of Origen with the one at the same place in Destino, then turns every
        ''' character that is not in Permitidos (nor a space) into a space.
        ''' </summary>
        <Extension()>
        Public Function ConvierteAAlfanumerico(ByVal Texto As String, ByVal Origen As String, ByVal Destino As String, ByVal Permitidos As String) As String
            If Texto Is Nothing Then Return Nothing
            Dim Resultado As New StringBuilder(Texto.Length)
            For Each c As Char In Texto
                Dim i = Origen.IndexOf(c)
                If i >= 0 AndAlso i < Destino.Length Then c = Destino(i)
                Resultado.Append(If(c = " "c OrElse Permitidos.IndexOf(c) >= 0, c, " "c))
            Next
            Return Resultado.ToString
        End Function

        ''' <summary>"[-]h:mm[:ss]" as a TimeSpan ("-1:30" is minus 90 minutes); empty text gives zero.</summary>
        <Extension()>
        Public Function HoraStringATimeSpan(ByVal Texto As String) As TimeSpan
            If String.IsNullOrWhiteSpace(Texto) Then Return TimeSpan.Zero
            Dim t = Texto.Trim, negativo = t.StartsWith("-")
            Dim p = t.TrimStart("-"c).Split(":"c)
            Dim r = New TimeSpan(CInt(p(0)), If(p.Length > 1, CInt(p(1)), 0), If(p.Length > 2, CInt(p(2)), 0))
            Return If(negativo, r.Negate, r)
        End Function

        ''' <summary>A date written as digits: "yyyyMMdd" when AñoPrimero (every caller: "20210630"), else "ddMMyyyy".</summary>
        <Extension()>
        Public Function FechaStringADate(ByVal Texto As String, ByVal AñoPrimero As Boolean) As Date
            Return Date.ParseExact(Texto.Trim, If(AñoPrimero, "yyyyMMdd", "ddMMyyyy"), Globalization.CultureInfo.InvariantCulture)
        End Function

    End Module

End Namespace
