' Spanish bank account (CCC) control digits and IBAN, as ucPartidoPolitico and ucPersona.Validaciones call them
' (Genericas.X under Imports norbeno, bare under Imports norbeno.Bancos).
Namespace Bancos
    Public Module Genericas

        ' The two control digits of entity+office (first) and account (second), 11-modulus with weights 1,2,4,...,6.
        Public Function CalcularDigitoControlBancario(Entidad As Integer, Oficina As Integer, Cuenta As Double) As String
            Return DigitoControl("00" & Entidad.ToString("0000") & Oficina.ToString("0000")) &
                   DigitoControl(CLng(Cuenta).ToString("0000000000"))
        End Function

        Private Function DigitoControl(Digitos As String) As String
            Dim Pesos() As Integer = {1, 2, 4, 8, 5, 10, 9, 7, 3, 6}
            Dim Suma = 0
            For i = 0 To 9
                Suma += CInt(Digitos.Substring(i, 1)) * Pesos(i)
            Next
            Dim d = 11 - Suma Mod 11
            If d = 11 Then d = 0
            If d = 10 Then d = 1
            Return d.ToString
        End Function

        ' The 24-character IBAN: country, ISO 7064 mod 97-10 check digits, entity, office, control digits, account.
        Public Function CalcularIBAN(Pais As String, Entidad As String, Oficina As String, DC As String, Cuenta As String) As String
            Dim Bban = Entidad & Oficina & DC & Cuenta
            Dim Numero = Bban
            For Each c In (Pais.ToUpper & "00")
                Numero &= If(Char.IsLetter(c), (AscW(c) - AscW("A"c) + 10).ToString, c.ToString)
            Next
            Dim Resto = 0
            For Each c In Numero
                Resto = (Resto * 10 + AscW(c) - AscW("0"c)) Mod 97
            Next
            Return Pais.ToUpper & (98 - Resto).ToString("00") & Bban
        End Function

    End Module
End Namespace
