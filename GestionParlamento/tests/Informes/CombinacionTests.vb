Imports bdParlamento
Imports DevExpress.Spreadsheet
Imports GestionParlamento
Imports GestionParlamento.Tests.PantallasNominas
Imports Xunit

Namespace InformesCombinacion

    ' Merged letters and uploaded reports: the social fund letters, the bank letter and the transparency files, each inside a rolled-back transaction.
    Public Class CombinacionTests

        ''' <summary>The text of a PDF's pages, runs of white space as one space.</summary>
        Friend Shared Function Texto(pdf As Byte()) As String
            Using d = UglyToad.PdfPig.PdfDocument.Open(pdf)
                Return Text.RegularExpressions.Regex.Replace(String.Join(" ", d.GetPages().Select(Function(g) UglyToad.PdfPig.DocumentLayoutAnalysis.TextExtractor.ContentOrderTextExtractor.GetText(g))), "\s+", " ")
            End Using
        End Function

        ' A row of the aids workbook with a total gives its PDF letter (CARFONDO) in FICHEROS and a CORREOS row from
        ' account COMISION, addressed to column K when the send is not real; a row without a total gives nothing.
        <Fact>
        Public Sub CartaDelFondoSocialEnPdfYCorreoPorFila()
            Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                Dim prueba = Guid.NewGuid.ToString("N") & "@correo.example"
                Dim wb As New Workbook
                Dim h = wb.Worksheets(0)
                h.Cells("A2").Value = "12345678Z" : h.Cells("B2").Value = "PRUEBA FONDO" : h.Cells("C2").Value = 100.0 : h.Cells("H2").Value = 100.0
                h.Cells("I2").Value = "real@correo.example" : h.Cells("K2").Value = prueba
                h.Cells("A3").Value = "00000001R" : h.Cells("B3").Value = "SIN AYUDA" : h.Cells("K3").Value = prueba
                EnvioFondoSocial.EnviaCartasFondoSocial(bd, wb, "1", "15", "20 de enero", False, False)

                Dim c = bd.CORREOS.Where(Function(x) x.DESTINATARIO = prueba).ToList.Single
                Assert.Equal("CORREOSFONDOSOCIAL", c.CODIGOAPLICACION)
                Assert.Equal(bd.CUENTASCORREO.First(Function(x) x.CODIGO = "COMISION").IDCUENTA, c.IDCUENTA)
                Dim f = bd.FICHEROS.First(Function(x) x.IDFICHERO = c.IDFICHEROADJUNTO)
                Assert.Equal({"fondo social provisional.pdf", "PRUEBA FONDO"}, {f.NOMBREFICHERO, f.OBSERVACIONES})
                Dim t = Texto(f.FICHERO)
                Assert.Contains("PRUEBA FONDO", t) : Assert.Contains("12345678Z", t) : Assert.Contains("20 de enero", t)
                tx.Rollback()
            End Using
        End Sub

        ' Bank letter of the transfer file (FicheroSEPA.CartaAlBanco): template CARBAN merged with the payroll's month,
        ' the amount in words, the account and the dates, exported to the PDF named.
        <Fact>
        Public Sub LaCartaAlBancoSeFusionaEnUnPdf()
            Using bd = NominasTests.Conexion()
                Dim c As New NOMINATRABAJADORCABECERA With {.NOMINAS = New NOMINAS With {.AÑO = 2031, .MES = 3, .FECHAINICIO = #3/1/2031#},
                                                          .ENUMERACIONES3 = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.ALTOCARGO")}
                Dim pdf = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString("N") & ".pdf")
                FicheroSEPA.CartaAlBanco(bd, New List(Of NOMINATRABAJADORCABECERA) From {c}, False, 1234.5, New norbeno.SEPA3414.Ordenante With {.IBAN = "ES9121000418450200051332"},
                                         #3/28/2031#, #3/31/2031#, pdf)
                Dim t = Texto(IO.File.ReadAllBytes(pdf))
                IO.File.Delete(pdf)
                For Each s In {"MARZO de 2031", "diputados de este Parlamento", "MIL DOSCIENTOS TREINTA Y CUATRO EUROS CON CINCUENTA", "ES9121000418450200051332", "28 marzo de 2031", "31 marzo"}
                    Assert.Contains(s, t)
                Next
            End Using
        End Sub

        ' A deputies' liquidation gives one file per senior official and per member of the current term on the SFTP
        ' store (retribuciones_diputados/YYYY/MM, cleared first); the official without extra pay gets template TRAWEBSE,
        ' a member with no payslip the template asked for (the one ucTransparencia looks up for a run with extra pay).
        <Fact>
        Public Sub TransparenciaSubeUnFicheroPorDiputadoAlSftp()
            Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction(), sftp = Utilidades.ConectaServidorSftp(bd)
                ' The ten concepts the job reads by name are seeded.
                Dim sueldo = bd.CONCEPTOSGENERALES.First(Function(x) x.NOMBRE = "SUELDO")
                Dim l As New LEGISLATURAS With {.NUMERO = 2099}
                bd.LEGISLATURAS.AddObject(l)
                bd.ENUMERACIONES.First(Function(x) x.CODIGO = "LEGACT.NUM").VALORNUMERICO1 = 2099
                Dim n = NominasTests.Nomina(bd, "TIPONOM.N", 4)
                Dim cargo As New PERSONAS With {.NOMBRE = "CARGO", .APELLIDOS = "ALTO", .NIF = "T" & Guid.NewGuid.ToString("N").Substring(0, 8)}
                Dim miembro As New PERSONAS With {.NOMBRE = "MIEMBRO", .APELLIDOS = "TERMINO", .NIF = "T" & Guid.NewGuid.ToString("N").Substring(0, 8)}
                Dim c As New NOMINATRABAJADORCABECERA With {.NOMINAS = n, .PERSONAS = cargo, .ESLIQUIDACIONDIPUTADO = True, .TOTALDEVENGADO = 3000, .TOTALSEGURIDADSOCIAL = 100, .TOTALIRPF = 600,
                                                          .MUTUA = New ENUMERACIONES With {.CODIGO = "T40.MUTUA", .DESCRIPCION = "SEGURIDAD SOCIAL"},
                                                          .ENUMERACIONES3 = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.ALTOCARGO")}
                c.NOMINATRABAJADORLINEA.Add(New NOMINATRABAJADORLINEA With {.CONCEPTOSGENERALES = sueldo, .IDCONCEPTOGENERAL = sueldo.IDCONCEPTOSGENERALES, .TOTALRETRIBUCIONES = 3000})
                bd.NOMINATRABAJADORCABECERA.AddObject(c)
                ' An official whose two mutual funds are neither Social Security still gets his file (gross and net).
                Dim mutualista As New PERSONAS With {.NOMBRE = "CARGO", .APELLIDOS = "MUTUALISTA", .NIF = "T" & Guid.NewGuid.ToString("N").Substring(0, 8)}
                Dim m As New NOMINATRABAJADORCABECERA With {.NOMINAS = n, .PERSONAS = mutualista, .ESLIQUIDACIONDIPUTADO = True, .TOTALDEVENGADO = 2500, .TOTALSEGURIDADSOCIAL = 80, .TOTALIRPF = 420,
                                                          .MUTUA = New ENUMERACIONES With {.CODIGO = "T40.MUFACE", .DESCRIPCION = "MUFACE"},
                                                          .MUTUA2 = New ENUMERACIONES With {.CODIGO = "T40.MUGEJU", .DESCRIPCION = "MUGEJU"},
                                                          .ENUMERACIONES3 = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.ALTOCARGO")}
                m.NOMINATRABAJADORLINEA.Add(New NOMINATRABAJADORLINEA With {.CONCEPTOSGENERALES = sueldo, .IDCONCEPTOGENERAL = sueldo.IDCONCEPTOSGENERALES, .DESCRIPCIONCONCEPTO = "SUELDO", .TOTALRETRIBUCIONES = 2500})
                bd.NOMINATRABAJADORCABECERA.AddObject(m)
                bd.PERSONAS.AddObject(miembro)
                bd.SaveChanges()
                bd.PERSONASLEGISLATURAS.AddObject(New PERSONASLEGISLATURAS With {.IDLEGISLATURA = l.IDLEGISLATURA, .IDPERSONA = miembro.IDPERSONA})
                bd.SaveChanges()

                Informes.Transparencia(bd, n, bd.PLANTILLAS.First(Function(x) x.CODIGO = cPLANTILLAS.TRANSPARENCIAWEB).IDPLANTILLA, Nothing, Nothing, #4/30/2099#, "")
                sftp.Connect()
                Dim ficheros = sftp.ListDirectory("retribuciones_diputados/2099/04").Where(Function(x) x.Name.EndsWith(".rtf")).ToDictionary(Function(x) x.Name, Function(x) sftp.ReadAllText(x.FullName))
                For Each f In ficheros.Keys : sftp.DeleteFile("retribuciones_diputados/2099/04/" & f) : Next
                Assert.Equal(3, ficheros.Count)
                Dim cargoRtf = ficheros("ALTO_CARGO_" & cargo.NIF & ".rtf"), miembroRtf = ficheros("TERMINO_MIEMBRO_" & miembro.NIF & ".rtf")
                Assert.Contains("ALTO, CARGO", cargoRtf) : Assert.Contains(3000D.ToString("N2"), cargoRtf) : Assert.Contains((3000D - 700D).ToString("N2"), cargoRtf)
                Assert.Equal(2, Text.RegularExpressions.Regex.Matches(miembroRtf, "No percibe").Count)   ' TRAWEB: extra pay column too
                Assert.Equal(0, Text.RegularExpressions.Regex.Matches(cargoRtf, "No percibe").Count)
                Dim mutualistaRtf = ficheros("MUTUALISTA_CARGO_" & mutualista.NIF & ".rtf")
                Assert.Contains(2500D.ToString("N2"), mutualistaRtf) : Assert.Contains((2500D - 500D).ToString("N2"), mutualistaRtf)
                tx.Rollback()
            End Using
        End Sub

    End Class
End Namespace
