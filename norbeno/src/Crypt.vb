Imports System.Text

''' <summary>
''' Encryption of stored secrets (GestionParlamento's ucReloj: the clock mail password, as the clock software keeps it) and hashes
''' (GestionParlamento's ucFirmaCertificadoFormacion: VALIDACIONDOCUMENTOS). Only what the callers need: no decoder.
''' </summary>
Public Class crypt

    ''' <summary>
    ''' Keyed substitution that keeps the text's kind: each character of the class Origen ("[AN]": A letters, N digits)
    ''' is moved within the alphabet of class Destino by a step drawn from a generator seeded with Clave; other
    ''' characters are kept. Same text and key give the same result. Nothing gives Nothing.
    ''' </summary>
    Public Shared Function FEncS(ByVal Texto As String, ByVal Origen As String, ByVal Destino As String, ByVal Clave As Long) As String
        If Texto Is Nothing Then Return Nothing
        Dim ao = Alfabeto(Origen), ad = Alfabeto(Destino)
        Dim semilla As Long = Clave Mod 2147483647L
        Dim r As New StringBuilder(Texto.Length)
        For Each c As Char In Texto
            semilla = (semilla * 48271L) Mod 2147483647L
            Dim i = ao.IndexOf(c)
            r.Append(If(i < 0, c, ad((i + CInt(semilla Mod ad.Length)) Mod ad.Length)))
        Next
        Return r.ToString
    End Function

    Private Shared Function Alfabeto(ByVal Clase As String) As String
        Dim a = ""
        If Clase.Contains("A") Then a &= "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz"
        If Clase.Contains("N") Then a &= "0123456789"
        Return a
    End Function

    ''' <summary>SHA-256 of the bytes as 64 lower-case hexadecimal digits.</summary>
    Public Shared Function SHA256(ByVal Bytes As Byte()) As String
        Using h = System.Security.Cryptography.SHA256.Create()
            Return BitConverter.ToString(h.ComputeHash(Bytes)).Replace("-", "").ToLowerInvariant
        End Using
    End Function

End Class
