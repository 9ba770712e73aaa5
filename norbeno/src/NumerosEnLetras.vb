Imports System.Runtime.CompilerServices

Namespace Extensiones

    ''' <summary>Amounts written out in Spanish words (letters of a bank transfer).</summary>
    Public Module DoubleExtensions

        Private ReadOnly Unidades As String() = {"", "uno", "dos", "tres", "cuatro", "cinco", "seis", "siete", "ocho", "nueve", "diez",
            "once", "doce", "trece", "catorce", "quince", "dieciséis", "diecisiete", "dieciocho", "diecinueve", "veinte",
            "veintiuno", "veintidós", "veintitrés", "veinticuatro", "veinticinco", "veintiséis", "veintisiete", "veintiocho", "veintinueve"}
        Private ReadOnly Decenas As String() = {"", "", "", "treinta", "cuarenta", "cincuenta", "sesenta", "setenta", "ochenta", "noventa"}
        Private ReadOnly Centenas As String() = {"", "ciento", "doscientos", "trescientos", "cuatrocientos", "quinientos", "seiscientos", "setecientos", "ochocientos", "novecientos"}

        ''' <summary>
        ''' The amount in words with euros and cents, rounded to cents: 1234.5 gives
        ''' "mil doscientos treinta y cuatro euros con cincuenta céntimos"; no cents part when they are zero.
        ''' </summary>
        <Extension()>
        Public Function AEurosEnLetras(ByVal Importe As Double) As String
            Dim c = CLng(Math.Round(Math.Abs(Importe) * 100, MidpointRounding.AwayFromZero))
            Dim euros = c \ 100, cent = c Mod 100
            Dim r = Apocope(EnLetras(euros)) & If(euros = 1, " euro", " euros")
            ' Works on the absolute value in whole cents, so the sign is added once at the end.
            ' For example, -21.01 gives 2101 cents, which is 21 euros and 1 cent, read "menos
            ' veintiún euros con un céntimo". A zero amount gives "cero euros".
            If cent > 0 Then r &= " con " & Apocope(EnLetras(cent)) & If(cent = 1, " céntimo", " céntimos")
            Return If(Importe < 0, "menos " & r, r)
        End Function

        ' "uno" before a noun is "un" ("veintiún euros", "un millón").
        Private Function Apocope(ByVal s As String) As String
            ' This check comes before the general case because dropping only the final "o" would
            ' give "veintiun" without its accent.
            If s.EndsWith("veintiuno") Then Return s.Substring(0, s.Length - 9) & "veintiún"
            If s.EndsWith("uno") Then Return s.Substring(0, s.Length - 1)
            Return s
        End Function

        ''' <summary>
        ''' Recursive: millions, then thousands, then hundreds, and each remainder is written by its
        ''' own call and joined with a space. For example, 2021 gives "dos mil" and then
        ''' "veintiuno".
        ''' </summary>
        Private Function EnLetras(ByVal n As Long) As String
            If n = 0 Then Return "cero"
            If n >= 1000000 Then
                Dim m = n \ 1000000, resto = n Mod 1000000
                ' One million is "un millón". Larger multipliers are shortened, so 21000000 gives
                ' "veintiún millones".
                Dim t = If(m = 1, "un millón", Apocope(EnLetras(m)) & " millones")
                Return If(resto = 0, t, t & " " & EnLetras(resto))
            End If
            If n >= 1000 Then
                Dim m = n \ 1000, resto = n Mod 1000
                ' One thousand is plain "mil", never "un mil". Larger multipliers are shortened,
                ' so 21000 gives "veintiún mil".
                Dim t = If(m = 1, "mil", Apocope(EnLetras(m)) & " mil")
                Return If(resto = 0, t, t & " " & EnLetras(resto))
            End If
            ' Only exactly 100 is "cien"; 101 to 199 use "ciento" in the next branch.
            If n = 100 Then Return "cien"
            If n > 100 Then
                Dim resto = n Mod 100
                Return If(resto = 0, Centenas(CInt(n \ 100)), Centenas(CInt(n \ 100)) & " " & EnLetras(resto))
            End If
            ' Numbers below 30 index Unidades directly, because Spanish writes 16 to 29 as single
            ' words.
            If n < 30 Then Return Unidades(CInt(n))
            ' For 30 to 99, a round number is the tens word alone; any other is joined with " y ",
            ' so 45 gives "cuarenta y cinco".
            Return If(n Mod 10 = 0, Decenas(CInt(n \ 10)), Decenas(CInt(n \ 10)) & " y " & Unidades(CInt(n Mod 10)))
        End Function

    End Module

End Namespace
