Imports System.IO
Imports System.Xml.Linq
Imports bdParlamento
Imports Xunit

Namespace Ficheros

    Public Class SepaTests

        ' The payroll's SEPA 34.14 file: payer data from the ENUMERACIONES of the account, one transfer per positive net pay.
        <Fact>
        Public Sub ElFicheroSepaDeLaNominaLlevaElOrdenanteDeLaCuentaYUnaTransferenciaPorLiquidoPositivo()
            ' The random nine-digit suffix keeps the account code, the key, the NIFs and the
            ' payer's name apart between runs, because SaveChanges commits these rows.
            Dim n = New Random().Next(100000000, 999999999).ToString
            ' The key is stored as the account's VALORALFABETICO1, and each payer field row is
            ' coded key & "." & field, so the IBAN row is coded, say, "K123456789.IBAN".
            Dim clave = "K" & n
            Using bd = Utilidades.NuevaConexion(Utilidades.ObtieneCBD(), NivelLogs.Normal)
                Dim grupo = bd.GRUPOSENUMERACIONES.First(Function(g) g.GRUPO = "TIPCUEN")
                ' The account row is created in the TIPCUEN group, and its IDENUMERACION is the
                ' account id that GeneraXMLNominas receives.
                Dim cuenta As New ENUMERACIONES With {.CODIGO = "TIPCUEN." & n, .DESCRIPCION = "CUENTA " & n, .VALORALFABETICO1 = clave, .IDGRUPOENUMERACION = grupo.IDGRUPOENUMERACION}
                bd.ENUMERACIONES.AddObject(cuenta)
                ' There are eight name/value pairs: d(0) gives the code suffix and the
                ' description, and d(1) gives the stored value.
                For Each d In {({"IBAN", "ES9121000418450200051332"}), ({"BIC", "CAIXESBBXXX"}), ({"CIF", "S3000000A"}), ({"DOMICILIO", "PASEO ALFONSO XIII"}),
                               ({"CPO", "30203"}), ({"NUMDOMICILIO", "53"}), ({"CIUDAD", "CARTAGENA"}), ({"RAZONSOCIAL", "ASAMBLEA " & n})}
                    bd.ENUMERACIONES.AddObject(New ENUMERACIONES With {.CODIGO = clave & "." & d(0), .DESCRIPCION = d(0), .VALORALFABETICO1 = d(1), .IDGRUPOENUMERACION = grupo.IDGRUPOENUMERACION})
                Next
                ' Both payslips belong to this March 2024 payroll.
                Dim nomina As New NOMINAS With {.DESCRIPCION = "NOMINA " & n, .AÑO = 2024, .MES = 3}
                ' Only this payslip has a positive net pay (1500.25) and a bank account, so it is
                ' the one transfer the asserts expect.
                Dim cobra As New NOMINATRABAJADORCABECERA With {.NOMINAS = nomina, .AÑONOMINA = 2024, .MESNOMINA = 3, .TOTALLIQUIDO = 1500.25D,
                    .PERSONAS = New PERSONAS With {.NIF = "A" & n, .NOMBRE = "ANA", .APELLIDOS = "GIL", .CUENTABANCARIA = "ES7921000813610123456789"}}
                ' A net pay of 0 and no bank account: the test expects this payslip to be left out
                ' of the transfers.
                Dim nada As New NOMINATRABAJADORCABECERA With {.NOMINAS = nomina, .AÑONOMINA = 2024, .MESNOMINA = 3, .TOTALLIQUIDO = 0D,
                    .PERSONAS = New PERSONAS With {.NIF = "B" & n, .NOMBRE = "LUIS", .APELLIDOS = "PEZ"}}
                bd.NOMINATRABAJADORCABECERA.AddObject(cobra) : bd.NOMINATRABAJADORCABECERA.AddObject(nada)
                ' Saving first gives cuenta.IDENUMERACION its database id before it is passed
                ' below.
                bd.SaveChanges()

                ' The ordenante object and the transferencias list are passed in empty, and the
                ' call fills them; the asserts read them afterwards.
                Dim ordenante As New norbeno.SEPA3414.Ordenante
                Dim transferencias As New List(Of norbeno.SEPA3414.Beneficiario)
                Dim f = Path.GetTempFileName()
                ' The payroll and transfer dates are 25 and 28 March.
                GestionParlamento.FicheroSEPA.GeneraXMLNominas(bd, New List(Of NOMINATRABAJADORCABECERA) From {cobra, nada}, False, cuenta.IDENUMERACION,
                                                               ordenante, transferencias, f, New Date(2024, 3, 25), New Date(2024, 3, 28))
                ' The XML is loaded into memory before the temporary file is deleted.
                Dim x = XDocument.Load(f)
                File.Delete(f)

                ' Assert.Single fails unless the list holds exactly one transfer, which proves the
                ' zero-pay payslip was skipped.
                Dim t = Assert.Single(transferencias)
                Assert.Equal("SALA", t.Proposito)
                Assert.Equal("ES7921000813610123456789", t.IBAN)
                Assert.Equal("ES9121000418450200051332", ordenante.IBAN)
                ' The lookup matches on LocalName, so it finds elements whatever their XML
                ' namespace, and it takes the first match only.
                Dim valor = Function(nombre As String) x.Descendants().First(Function(e) e.Name.LocalName = nombre).Value
                Assert.Equal("1", valor("NbOfTxs"))
                ' CtrlSum is parsed with the invariant culture because the XML uses a decimal
                ' point whatever the machine's culture is.
                Assert.Equal(1500.25D, Decimal.Parse(valor("CtrlSum"), Globalization.CultureInfo.InvariantCulture))
                Assert.Equal("ASAMBLEA " & n, valor("Nm"))
                Dim ibans = x.Descendants().Where(Function(e) e.Name.LocalName = "IBAN").Select(Function(e) e.Value).ToList
                ' Exactly two IBAN elements are expected, in document order: the payer's IBAN
                ' first, then the beneficiary's.
                Assert.Equal({"ES9121000418450200051332", "ES7921000813610123456789"}, ibans)
            End Using
        End Sub

    End Class

End Namespace
