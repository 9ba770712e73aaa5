Imports System.IO
Imports System.Xml.Linq
Imports bdParlamento
Imports Xunit

Namespace Ficheros

    Public Class SolicitudSiltraTests

        ' The SILTRA draft request of a payroll month, written as the screen writes it (no xsi/xsd declarations).
        <Fact>
        Public Sub LaSolicitudDeBorradorLlevaLaCuentaElMesYElTipoDeLiquidacion()
            ' The random suffix keeps the rows unique, and the asserts expect it back as the
            ' employer account's Numero.
            Dim n = New Random().Next(100000000, 999999999).ToString
            Using bd = Utilidades.NuevaConexion(Utilidades.ObtieneCBD(), NivelLogs.Normal)
                Dim grupo = bd.GRUPOSENUMERACIONES.First(Function(g) g.GRUPO = "TIPCUEN")
                ' The liquidation type row is put in the TIPCUEN group; its VALORALFABETICO1 "L03"
                ' is what the request's Tipo must carry.
                Dim tipoLiq As New ENUMERACIONES With {.CODIGO = "TIPLIQ." & n, .DESCRIPCION = "LIQUIDACION " & n, .VALORALFABETICO1 = "L03", .IDGRUPOENUMERACION = grupo.IDGRUPOENUMERACION}
                bd.ENUMERACIONES.AddObject(tipoLiq)
                ' This is saved before the period row is built, so tipoLiq.IDENUMERACION already
                ' holds a real id.
                bd.SaveChanges()
                ' The code "30" & n splits in the request into Provincia "30" and Numero n; for
                ' example, "30123456789" gives "30" and "123456789".
                Dim emp As New CUENTASCOTIZACIONPATRONAL With {.CODIGO = "30" & n, .AUTORIZADO = "AUT" & n, .REGIMEN = "0111", .LETRAIDENTIFICACIONFICHERO = "P"}
                Dim nomina As New NOMINAS With {.DESCRIPCION = "NOMINA " & n, .AÑO = 2024, .MES = 3}
                ' The payslip carries only the payroll and a NIF. The month comes from NOMINAS.MES
                ' and AÑO (3 and 2024), expected as "03" and "2024".
                Dim c As New NOMINATRABAJADORCABECERA With {.NOMINAS = nomina, .PERSONAS = New PERSONAS With {.NIF = "S" & n}}
                c.PERIODOSSILTRA.Add(New PERIODOSSILTRA With {.IDTIPOLIQUIDACION = tipoLiq.IDENUMERACION})
                bd.NOMINATRABAJADORCABECERA.AddObject(c)
                bd.CUENTASCOTIZACIONPATRONAL.AddObject(emp)
                ' Saving once covers the payroll, the person, the payslip, its period and the
                ' employer account.
                bd.SaveChanges()

                ' The external reference passed is "240315", and ReferenciaExterna is expected as
                ' "RP240315".
                Dim s = GestionParlamento.SolicitudesSiltra.ConstruyeSolicitudBorrador(bd, New List(Of NOMINATRABAJADORCABECERA) From {c}, nomina, emp, emp.LETRAIDENTIFICACIONFICHERO, "240315")
                Dim f = Path.GetTempFileName()
                ' The request is serialised to a file and read back as raw text, so the namespace
                ' declarations can be checked on the text itself.
                norbeno.Utilidades.serializar(s, f, False)
                Dim texto = File.ReadAllText(f)
                File.Delete(f)

                ' This check runs on the raw text because, once parsed, an xmlns:xsi declaration
                ' would only be an attribute and not part of the text.
                Assert.DoesNotContain("xmlns:xsi", texto)
                Dim x = XDocument.Parse(texto)
                Dim valor = Function(nombre As String) x.Descendants().First(Function(e) e.Name.LocalName = nombre).Value
                ' The root element must be SolicitudBorrador; lookups go by LocalName, so any
                ' namespace is ignored.
                Assert.Equal("SolicitudBorrador", x.Root.Name.LocalName)
                Assert.Equal("AUT" & n, valor("Autorizado"))
                Assert.Equal("RP240315", valor("ReferenciaExterna"))
                Assert.Equal("30", valor("Provincia"))
                Assert.Equal(n, valor("Numero"))
                Assert.Equal("L03", valor("Tipo"))
                ' AceptarBasesAnteriores is expected as "S" even though the test sets no value for
                ' it.
                Assert.Equal("S", valor("AceptarBasesAnteriores"))
                Dim desde = x.Descendants().First(Function(e) e.Name.LocalName = "PeriodoDesde")
                ' The month is compared as text, so it must be zero-padded to two digits: "03",
                ' not "3".
                Assert.Equal({"03", "2024"}, {desde.Elements().First(Function(e) e.Name.LocalName = "Mes").Value, desde.Elements().First(Function(e) e.Name.LocalName = "Anho").Value})
            End Using
        End Sub

    End Class

End Namespace
