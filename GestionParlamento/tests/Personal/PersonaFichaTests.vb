Imports bdParlamento
Imports GestionParlamento
Imports GestionParlamento.Tests.PantallasNominas
Imports Xunit

Namespace PersonaFicha

    ' What the person file (ucPersona) and its dialogs read, each inside a transaction that is rolled back
    ' (connection and payrolls as in NominasTests).
    Public Class PersonaFichaTests

        Private Shared Function Persona(bd As parlamentoEntities) As PERSONAS
            Dim p As New PERSONAS With {.NOMBRE = "ANA", .APELLIDOS = "PRUEBA FICHA", .APELLIDOSNOMBRE = "PRUEBA FICHA, ANA", .NIF = "T" & Guid.NewGuid.ToString("N").Substring(0, 8).ToUpper}
            bd.PERSONAS.AddObject(p)
            Return p
        End Function

        Private Shared Function Pdf() As Byte()
            Using d As New PdfSharp.Pdf.PdfDocument, ms As New IO.MemoryStream
                d.AddPage()
                d.Save(ms)
                Return ms.ToArray
            End Using
        End Function

        ' "Impresión de varias nóminas": the dialog gets the person's payslips that have their PDF (March's and the
        ' April allowance, newest first), not one without it nor another person's; the print merges their PDFs.
        <Fact>
        Public Sub ElDialogoDeVariasNominasRecibeLasNominasConPdfDeLaPersona()
            Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                Dim p = Persona(bd), otra = Persona(bd)
                Dim cabecera = Function(n As NOMINAS, q As PERSONAS, ConFichero As Boolean)
                                   Dim c As New NOMINATRABAJADORCABECERA With {.NOMINAS = n, .PERSONAS = q, .AÑONOMINA = n.AÑO, .MESNOMINA = n.MES}
                                   If ConFichero Then c.FICHEROS = New bdParlamento.FICHEROS With {.DESCRIPCION = "NOMINA", .FICHERO = Pdf()}
                                   n.NOMINATRABAJADORCABECERA.Add(c)
                                   Return c
                               End Function
                Dim marzo = NominasTests.Nomina(bd, "TIPONOM.N", 3), abril = NominasTests.Nomina(bd, "TIPONOM.N", 4)
                Dim conPdf = cabecera(marzo, p, True)
                Dim dieta = cabecera(abril, p, True)
                cabecera(abril, p, False) : cabecera(abril, otra, True)
                bd.DetectChanges() : bd.SaveChanges()

                Dim l = AccionesPersonas.NominasConPdf(bd, p.IDPERSONA)

                Assert.Equal({dieta.IDNOMINATRABAJADOR, conPdf.IDNOMINATRABAJADOR}, l.Select(Function(x) x.IDNOMINATRABAJADOR))
                Dim unido = TSpdfUtils.pdf.UnePdfs(l.Select(Function(x) x.FICHEROS.FICHERO).ToArray, True, True, Nothing, True)
                unido.Position = 0
                Assert.Equal(2, PdfSharp.Pdf.IO.PdfReader.Open(unido, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import).PageCount)
                tx.Rollback()
            End Using
        End Sub

        ' The causes dialog lists the seeded group CAUREG, and each cause, once chosen, leaves set only its own flag
        ' CAUSAREGULARIZACION1..11 of the person's IRPF situation.
        <Fact>
        Public Sub CadaCausaDelDialogoMarcaSuIndicador()
            Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                Dim p = Persona(bd)
                p.SITUACIONACTUALIRPF = New SITUACIONACTUALIRPF
                bd.SaveChanges()
                Dim causas = AccionesPersonas.CausasRegularizacion(bd)

                Assert.Equal(Enumerable.Range(1, 11), causas.Select(Function(x) CInt(x.VALORALFABETICO1)).OrderBy(Function(x) x))
                Dim indicadores = Function() Enumerable.Range(1, 11).Where(Function(n) CBool(GetType(SITUACIONACTUALIRPF).GetProperty("CAUSAREGULARIZACION" & n).GetValue(p.SITUACIONACTUALIRPF))).ToList
                For Each c In causas
                    AccionesPersonas.EstableceCausaRegularizacion(bd, {p}.ToList, c)
                    Assert.Equal({CInt(c.VALORALFABETICO1)}, indicadores())
                Next
                tx.Rollback()
            End Using
        End Sub

        ' ucPersona action 1: the listing after an IRPF regularisation prints template CALIRPF16 over the records the
        ' run made (rendered as MuestraImpresos does): NIF, name, year, date and both rates.
        <Fact>
        Public Sub ElListadoDeLaRegularizacionImprimeCalirpf16()
            Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                Dim p = Persona(bd)
                Dim h As New HISTORICOIRPF With {.PERSONAS = p, .ANNO = 2099, .FECHACALCULO = New Date(2099, 6, 10), .TIPODERETENCIONCALCULADO = 16.13D, .TIPODERETENCIONAAPLICAR = 17D}
                p.HISTORICOIRPF.Add(h)
                bd.DetectChanges() : bd.SaveChanges()

                Dim plantilla = bd.PLANTILLAS.First(Function(x) x.CODIGO = "CALIRPF16")
                Dim texto = InformesCombinacion.CombinacionTests.Texto(Utilidades.ObtieneImpreso(bd, plantilla, New List(Of HISTORICOIRPF) From {h}, Nothing))

                Assert.Contains("REGULARIZACIÓN IRPF", texto)
                Assert.Contains(p.NIF & " PRUEBA FICHA", texto)
                Assert.Contains("2099 10/06/2099", texto)
                Assert.Contains("CALC. 16", texto)
                Assert.Contains("APLIC. 17", texto)
                tx.Rollback()
            End Using
        End Sub

    End Class

End Namespace
