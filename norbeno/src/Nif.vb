Imports System.Runtime.CompilerServices

''' <summary>Spanish tax identifiers (NIF/NIE) and the text helper the person file uses with them (ucPersona.Validaciones).</summary>
Public Module Nif

    Private Const Letras As String = "TRWAGMYFPDXBNJZSQVHLCKE"

    ''' <summary>
    ''' The identifier upper-cased, without blanks or hyphens, with its check letter: a DNI of up to 8 digits
    ''' ("12345678" or "12345678a" gives "12345678Z") or a NIE (X/Y/Z, 7 digits). Anything else comes back
    ''' only upper-cased and cleaned (a CIF keeps what it has).
    ''' </summary>
    Public Function CalculoLetraCif(ByVal Valor As String) As String
        Dim s = If(Valor, "").ToUpper.Replace(" ", "").Replace("-", "")
        Dim m = Text.RegularExpressions.Regex.Match(s, "^([XYZ]?)(\d{1,8})[A-Z]?$")
        If Not m.Success OrElse (m.Groups(1).Value <> "" AndAlso m.Groups(2).Value.Length > 7) Then Return s
        Dim prefijo = m.Groups(1).Value
        Dim numero = m.Groups(2).Value.PadLeft(If(prefijo = "", 8, 7), "0"c)
        Dim n = CLng(If(prefijo = "", "", "XYZ".IndexOf(prefijo).ToString) & numero)
        Return prefijo & numero & Letras(CInt(n Mod 23))
    End Function

    ''' <summary>The text cut to at most Longitud characters (Nothing stays Nothing).</summary>
    <Extension()>
    Public Function Acortar(ByVal Texto As String, ByVal Longitud As Integer) As String
        If Texto Is Nothing OrElse Texto.Length <= Longitud Then Return Texto
        Return Texto.Substring(0, Longitud)
    End Function

End Module
