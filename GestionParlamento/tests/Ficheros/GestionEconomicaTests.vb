Imports System.IO
Imports System.Text
Imports bdParlamento
Imports Xunit

Namespace Ficheros

    Public Class GestionEconomicaTests

        ' The economic-management interchange file: an earnings record, a deduction record and the
        ' balancing record of a payslip, fixed width, ISO-8859-1.
        <Fact>
        Public Sub ElFicheroDeGestionEconomicaTieneUnRegistroPorLineaYElDeHaberes()
            ' Built in memory only: nothing is saved, and the writer receives the header with its
            ' lines directly.
            Dim n As New NOMINAS With {.AÑO = 2024, .MES = 3}
            Dim c As New NOMINATRABAJADORCABECERA With {.NOMINAS = n, .PERSONAS = New PERSONAS With {.NIF = "12345678Z"},
                .ENUMERACIONES3 = New ENUMERACIONES With {.CODIGO = "TIPPER.FUNC"}, .TOTALDEVENGADO = 1300D, .TOTALHABERES = 1298D}
            c.NOMINATRABAJADORLINEA.Add(New NOMINATRABAJADORLINEA With {.APLICACIONPRESUPUESTARIA = "01.01.121.00", .TOTALRETRIBUCIONES = 1234.56D, .TOTALDEDUCCIONES = 0D})
            c.NOMINATRABAJADORLINEA.Add(New NOMINATRABAJADORLINEA With {.APLICACIONPRESUPUESTARIA = "02.00.11", .TOTALRETRIBUCIONES = 0D, .TOTALDEDUCCIONES = 50D, .IDCONCEPTOGENERAL = 1, .IMPORTE = 50D})
            Dim f = Path.GetTempFileName()
            GestionParlamento.FicheroGestionEconomica.EscribeFicheroGestionEconomica(New List(Of NOMINATRABAJADORCABECERA) From {c}, f)

            Dim l = File.ReadAllLines(f, Encoding.GetEncoding("ISO-8859-1"))
            ' Deleted before the asserts, so the temporary file goes even when one of them fails.
            File.Delete(f)
            Assert.Equal(3, l.Length)
            ' The earnings line comes first as a D record carrying the year; its amount 1234.56
            ' appears as 00123456, in cents, followed by a 1.
            Assert.StartsWith("HAB1        D" & "".PadLeft(18) & "2024", l(0))
            Assert.Contains("001234561", l(0))
            ' The deduction line is an R record whose budget application 02.00.11 is written
            ' without dots as 020011, and 50.00 as 00005000 followed by a 1.
            Assert.StartsWith("HAB1        R" & "".PadLeft(18) & "3     020011", l(1))
            Assert.Contains("000050001", l(1))
            Assert.StartsWith("HBA1        R", l(2))
            ' The balancing HBA1 record holds 200, which matches 1300 − 1298 = 2.00 in cents.
            Assert.Contains("000000000200", l(2))
        End Sub

    End Class

End Namespace
