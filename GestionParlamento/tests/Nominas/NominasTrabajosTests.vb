Imports bdParlamento
Imports DevExpress.Spreadsheet
Imports GestionParlamento
Imports Xunit

Namespace PantallasNominas

    ' The other payroll jobs, each inside a transaction that is rolled back
    ' (connection and payrolls made as in NominasTests).
    Public Class NominasTrabajosTests

        ''' <summary>A person of the given type (group A1), by ids as the person file writes them.</summary>
        Friend Shared Function Persona(bd As parlamentoEntities, Nombre As String, Optional Tipo As String = "TIPPER.FUNCIONARIO") As PERSONAS
            ' Looks up an enumeration id by its code. First throws if the code is not seeded, so a
            ' missing type or group fails the test here rather than inside the job.
            Dim id = Function(Codigo As String) bd.ENUMERACIONES.First(Function(x) x.CODIGO = Codigo).IDENUMERACION
            ' The NIF is "T" plus eight upper-case hex characters from a new Guid, so each call
            ' gets a fresh NIF that jobs matching by NIF (the productivity sheet, the accruals)
            ' can find without clashing with other rows.
            Dim p As New PERSONAS With {.NOMBRE = Nombre, .APELLIDOS = "PRUEBA", .NIF = "T" & Guid.NewGuid.ToString("N").Substring(0, 8).ToUpper,
                                        .IDTIPO = id(Tipo), .IDGRUPOFUNCIONARIO = id("GRUPOFUNCIONARIO.A1")}
            bd.PERSONAS.AddObject(p)
            Return p
        End Function

        Friend Shared Function Cabecera(n As NOMINAS, p As PERSONAS, Devengado As Decimal, ParamArray Lineas() As NOMINATRABAJADORLINEA) As NOMINATRABAJADORCABECERA
            ' The liquid total equals the earnings, and IRPF and Social Security start at zero.
            ' Tests that need other totals set them on the returned header.
            Dim c As New NOMINATRABAJADORCABECERA With {.NOMINAS = n, .PERSONAS = p, .AÑONOMINA = n.AÑO, .MESNOMINA = n.MES, .TOTALDEVENGADO = Devengado, .TOTALLIQUIDO = Devengado, .TOTALIRPF = 0, .TOTALSEGURIDADSOCIAL = 0, .ESLIQUIDACIONDIPUTADO = False}
            For Each l In Lineas
                c.NOMINATRABAJADORLINEA.Add(l)
            Next
            ' Adding the header to the payroll's collection puts it in the graph, so the later
            ' DetectChanges/SaveChanges inserts it with its lines.
            n.NOMINATRABAJADORCABECERA.Add(c)
            Return c
        End Function

        Friend Shared Function Linea(c As CONCEPTOSGENERALES, Retribuciones As Decimal, Optional Deducciones As Decimal = 0) As NOMINATRABAJADORLINEA
            ' Both the navigation and IDCONCEPTOGENERAL are set, so the concept must already have
            ' its id (Concepto saves first). The concept's NOMBRE doubles as the budget item,
            ' which is why the comparison totals are looked up by concept name.
            Return New NOMINATRABAJADORLINEA With {.CONCEPTOSGENERALES = c, .IDCONCEPTOGENERAL = c.IDCONCEPTOSGENERALES, .DESCRIPCIONCONCEPTO = c.DESCRIPCION, .APLICACIONPRESUPUESTARIA = c.NOMBRE,
                                                   .TOTALRETRIBUCIONES = Retribuciones, .TOTALDEDUCCIONES = Deducciones}
        End Function

        Friend Shared Function Concepto(bd As parlamentoEntities, Nombre As String, Optional Tipo As String = Nothing) As CONCEPTOSGENERALES
            Dim c As New CONCEPTOSGENERALES With {.NOMBRE = Nombre, .DESCRIPCION = Nombre, .TIPO = Tipo}
            bd.CONCEPTOSGENERALES.AddObject(c)
            ' Saved at once so IDCONCEPTOSGENERALES is assigned before Linea copies it; the outer
            ' transaction still rolls it back.
            bd.SaveChanges()
            Return c
        End Function

        ' The payslip PDF from template RECNOMPER goes to nominas/ordinarias/YYYY/MM/YYYYMM-IDPERSONA.pdf; the person's
        ' second payslip in the selection is appended to it.
        <Fact>
        Public Sub NominillasPdfSeSubenAlSftpYLaSegundaSeUneALaPrimera()
            ' The SFTP client is disposed with the context. The server is outside the database
            ' transaction, so the rollback at the end does not undo anything written there.
            Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction(), sftp = Utilidades.ConectaServidorSftp(bd)
                Dim n = NominasTests.Nomina(bd, "TIPONOM.N", 5), p = Persona(bd, "NOMINILLA")
                ' The sex enumeration is built on the spot and inserted with the person by the
                ' save below.
                p.SEXO = New ENUMERACIONES With {.CODIGO = "SEXO.PRUEBA", .DESCRIPCION = "MUJER"}
                Dim c = Cabecera(n, p, 1500D)
                bd.DetectChanges() : bd.SaveChanges()
                sftp.Connect()
                ' Only the root folder is ensured here, and it is left in place; the uploaded file
                ' itself is removed after the check.
                If Not sftp.Exists("nominas") Then sftp.CreateDirectory("nominas")
                Dim estados As New List(Of String)

                ' The same header is passed twice, so the second pass hits an existing file for
                ' the same person and month. Every status message the job reports is collected in
                ' estados.
                AccionesNominas.GeneraNominillas(bd, New List(Of NOMINATRABAJADORCABECERA) From {c, c}, n, False, AddressOf estados.Add)

                ' One status per entry in the list, two here.
                Assert.Equal(2, estados.Count)
                Dim ms As New IO.MemoryStream
                ' Year 2099 and month 05 come from the payroll built by NominasTests.Nomina,
                ' giving 209905-IDPERSONA.pdf.
                Dim f = "nominas/ordinarias/2099/05/209905-" & p.IDPERSONA & ".pdf"
                ' The remote file is deleted straight after download because the rollback cannot
                ' remove it.
                sftp.DownloadFile(f, ms) : sftp.DeleteFile(f)
                ' Rewinds the stream so PdfReader reads from the start.
                ms.Position = 0
                ' Two pages means the second payslip was appended rather than written over the
                ' first.
                Assert.Equal(2, PdfSharp.Pdf.IO.PdfReader.Open(ms, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import).PageCount)
                tx.Rollback()
            End Using
        End Sub

        ' A CM contribution that differs from the closing payroll's (with a sick-leave period) becomes a RESS incidence
        ' of closing - monthly in the destination payroll; the previous run's incidences are replaced.
        <Fact>
        Public Sub RegularizacionCreaLaDiferenciaDeCuotaYSustituyeLaAnterior()
            Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                ' The concepts the job reads by name (none is seeded): taken or created.
                Dim c = Function(Nombre As String) If(bd.CONCEPTOSGENERALES.FirstOrDefault(Function(x) x.NOMBRE = Nombre), Concepto(bd, Nombre))
                ' If with two operands only calls Concepto when FirstOrDefault finds nothing, so a
                ' concept already present is reused instead of duplicated. Only RESS is kept for
                ' the assertion.
                Dim ress = c("RESS") : c("PREECOITACOM") : c("PREPORDIRREENIT")
                Dim cm = Concepto(bd, "CUOTA PRUEBA", "CM")
                ' Origin is August's normal payroll, the closing one is August's TIPONOM.S, and
                ' the destination is September's normal payroll.
                Dim origen = NominasTests.Nomina(bd, "TIPONOM.N", 8), cierre = NominasTests.Nomina(bd, "TIPONOM.S", 8), destino = NominasTests.Nomina(bd, "TIPONOM.N", 9)
                Dim p = Persona(bd, "REGULARIZA")
                p.IDMUTUA = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "MUT.SS").IDENUMERACION
                ' The origin's CM deduction and SS total are 95.25. The closing header below has
                ' 80, so the expected difference is 80 − 95.25 = −15.25.
                Cabecera(origen, p, 1000D, Linea(cm, 0, 95.25D)).TOTALSEGURIDADSOCIAL = 95.25D
                Dim cc = Cabecera(cierre, p, 1000D, Linea(cm, 0, 80D))
                cc.TOTALSEGURIDADSOCIAL = 80D
                ' The sick-leave period goes on the closing header, which is the case the test
                ' comment names.
                cc.PERIODOSSILTRA.Add(New PERIODOSSILTRA With {.TIPOPERIODOSTRAMOS = New ENUMERACIONES With {.CODIGO = "TIPPERTRAM.PRUEBA", .DESCRIPCION = "Enfermedad común"}})
                bd.DetectChanges() : bd.SaveChanges()
                ' A stale incidence from origin to destination with amount 1. The Single query
                ' below only passes if the run removed it.
                Dim vieja As New INCIDENCIAS With {.IDNOMINA = destino.IDNOMINAS, .IDNOMINAORIGEN = origen.IDNOMINAS, .IDPERSONA = p.IDPERSONA, .CANTIDAD = 1, .IMPORTE = 1D}
                bd.INCIDENCIAS.AddObject(vieja) : bd.SaveChanges()
                Dim cadena = ""

                Dim l = AccionesNominas.RegularizaNomina(bd, origen.IDNOMINAS, destino.IDNOMINAS, cadena)

                Dim idDes = destino.IDNOMINAS
                ' Single fails if the old incidence survived or more than one was created.
                Dim i = bd.INCIDENCIAS.Where(Function(x) x.IDNOMINA = idDes).ToList.Single
                ' Same checks reference identity: the returned list holds the very entity tracked
                ' by this context.
                Assert.Same(l.Single, i)
                Assert.Equal(-15.25D, i.IMPORTE) : Assert.Equal(ress.IDCONCEPTOSGENERALES, i.CONCEPTOSGENERALES.IDCONCEPTOSGENERALES)
                ' The month is the destination's (September), not the origin's.
                Assert.Equal(origen.IDNOMINAS, i.IDNOMINAORIGEN) : Assert.Equal(9, i.MESNOMINA)
                tx.Rollback()
            End Using
        End Sub

        ' A concept whose amount changed gives its difference (origin - destination); one missing in the destination
        ' is a "CONCEPTO NUEVO"; the totals go by budget item.
        <Fact>
        Public Sub ComparacionDaLasDiferenciasPorConceptoYAplicacion()
            Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                Dim sueldo = Concepto(bd, "SUELDO PRUEBA"), plus = Concepto(bd, "PLUS PRUEBA")
                Dim tipo = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.LABORAL")
                Dim a = NominasTests.Nomina(bd, "TIPONOM.N", 10), b = NominasTests.Nomina(bd, "TIPONOM.N", 11)
                Dim p = Persona(bd, "COMPARA")
                ' The header's person type is LABORAL even though Persona sets FUNCIONARIO on the
                ' person, so the type filter passed below applies to the header's IDTIPOPERSONA.
                Cabecera(a, p, 150D, Linea(sueldo, 100D), Linea(plus, 50D)).IDTIPOPERSONA = tipo.IDENUMERACION
                Cabecera(b, p, 80D, Linea(sueldo, 80D)).IDTIPOPERSONA = tipo.IDENUMERACION
                bd.DetectChanges() : bd.SaveChanges()

                Dim r = AccionesNominas.ObtieneDiferencias(a.IDNOMINAS, b.IDNOMINAS, {tipo.IDENUMERACION}, bd, False)

                Dim d = r.Cabeceras.Single.Conceptos
                ' Origin minus destination is 100 − 80 = 20.
                Assert.Equal(20.0, d.Single(Function(x) x.NombreConcepto = "SUELDO PRUEBA").DiferenciaConcepto)
                ' PLUS exists only in the origin, so it has no destination amount and is labelled
                ' "CONCEPTO NUEVO".
                Assert.Equal("CONCEPTO NUEVO", d.Single(Function(x) x.NombreConcepto = "PLUS PRUEBA").Causa)
                ' The per-item total for PLUS is 50 − 0 = 50.
                Assert.Equal(50.0, r.TotalesAplicacion.Single(Function(x) x.AplicacionPresupuestaria = "PLUS PRUEBA").DiferenciaConcepto)
                tx.Rollback()
            End Using
        End Sub

        ' With equal totals (150 both) a concept replaced by another of the same amount is still compared: the origin's
        ' PLUS is reported as new and the destination's OTRO as missing from the origin.
        <Fact>
        Public Sub ComparacionConTotalesIgualesDaLosConceptosCambiados()
            Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                Dim sueldo = Concepto(bd, "SUELDO PRUEBA"), plus = Concepto(bd, "PLUS PRUEBA"), otro = Concepto(bd, "OTRO PRUEBA")
                Dim tipo = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.LABORAL")
                Dim a = NominasTests.Nomina(bd, "TIPONOM.N", 10), b = NominasTests.Nomina(bd, "TIPONOM.N", 11)
                Dim p = Persona(bd, "IGUALES")
                Cabecera(a, p, 150D, Linea(sueldo, 100D), Linea(plus, 50D)).IDTIPOPERSONA = tipo.IDENUMERACION
                Cabecera(b, p, 150D, Linea(sueldo, 100D), Linea(otro, 50D)).IDTIPOPERSONA = tipo.IDENUMERACION
                bd.DetectChanges() : bd.SaveChanges()

                Dim r = AccionesNominas.ObtieneDiferencias(a.IDNOMINAS, b.IDNOMINAS, {tipo.IDENUMERACION}, bd, False)

                Dim d = r.Cabeceras.Single.Conceptos
                ' SUELDO is 100 on both sides and gives no entry. The order is the origin's
                ' changed concept, then the destination's.
                Assert.Equal({"PLUS PRUEBA", "OTRO PRUEBA"}, d.Select(Function(x) x.NombreConcepto))
                ' 50 − 0 for PLUS and 0 − 50 for OTRO.
                Assert.Equal({50.0, -50.0}, d.Select(Function(x) x.DiferenciaConcepto))
                tx.Rollback()
            End Using
        End Sub

        ' An origin payroll with no headers of the chosen type does not stop the comparison: the destination's person
        ' is listed with her concepts as missing from the origin.
        <Fact>
        Public Sub ComparacionConOrigenVacioListaLasPersonasDelDestino()
            Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                Dim sueldo = Concepto(bd, "SUELDO PRUEBA")
                Dim tipo = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.LABORAL")
                Dim a = NominasTests.Nomina(bd, "TIPONOM.N", 10), b = NominasTests.Nomina(bd, "TIPONOM.N", 11)
                ' Only the destination payroll gets a header. The origin has none of the LABORAL
                ' type, nor any at all.
                Cabecera(b, Persona(bd, "SOLO DESTINO"), 100D, Linea(sueldo, 100D)).IDTIPOPERSONA = tipo.IDENUMERACION
                bd.DetectChanges() : bd.SaveChanges()

                Dim r = AccionesNominas.ObtieneDiferencias(a.IDNOMINAS, b.IDNOMINAS, {tipo.IDENUMERACION}, bd, False)

                ' The origin's description is still filled in when it contributes no headers.
                Assert.Equal(a.DESCRIPCION, r.NominaOringen)
                ' 0 − 100 = −100, since the origin has no amount.
                Assert.Equal(-100.0, r.Cabeceras.Single.Conceptos.Single(Function(x) x.NombreConcepto = "SUELDO PRUEBA").DiferenciaConcepto)
                tx.Rollback()
            End Using
        End Sub

        ' The sheet's row (NIF in J, productivity in AP, yearly amount in AR) becomes the person's PRODUCTIVIDAD of the
        ' month (monthly = yearly / 12) and an incidence of that amount in the month's ordinary payroll.
        <Fact>
        Public Sub VuelcoDeProductividadDesdeHojaCreaProductividadEIncidencia()
            Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                ' The productivity payroll and the ordinary payroll share month 12. The incidence
                ' is expected on the ordinary one.
                Dim prod = NominasTests.Nomina(bd, "TIPONOM.P", 12), normal = NominasTests.Nomina(bd, "TIPONOM.N", 12)
                Dim p = Persona(bd, "PRODUCTIVIDAD")
                ' Saves the person so her NIF is in the database before the job searches the
                ' sheet's NIFs.
                bd.SaveChanges()
                Dim wb As New Workbook
                ' Row 14 is the first data row read by the job.
                wb.Worksheets(0).Cells("J14").Value = p.NIF
                wb.Worksheets(0).Cells("AP14").Value = 300.0
                wb.Worksheets(0).Cells("AR14").Value = 1200.0
                Dim f = IO.Path.GetTempFileName()
                ' Saved in the older Xls format, the one this test feeds to VuelcaProductividad.
                wb.SaveDocument(f, DocumentFormat.Xls)

                AccionesNominas.VuelcaProductividad(bd, prod.IDNOMINAS, f)

                Dim pr = p.PRODUCTIVIDAD.Single
                ' Monthly amount = AR / 12 = 1200 / 12 = 100. The month comes from the
                ' productivity payroll.
                Assert.Equal(1200D, pr.IMPORTETOTAL) : Assert.Equal(100D, pr.IMPORTEMES) : Assert.Equal(12, pr.MES)
                Dim i = normal.INCIDENCIAS.Single
                ' The incidence carries the AP value (300), not the monthly 100.
                Assert.Equal(p.IDPERSONA, i.IDPERSONA) : Assert.Equal(300D, i.IMPORTE)
                tx.Rollback()
            End Using
        End Sub

        ' Civil servants from row 14 and their total, the labour staff two rows below and theirs; each prorated share
        ' of the semester amount (J12) = its earnings over both totals. On September's payroll, as the engine computes it
        ' (committed rows, the engine saves through its own connection), a leaver's row takes the incidence of concept 60,
        ' the productivity of her month of leaving (AN), and the productivity she has on March's normal payroll (AQ).
        <Fact>
        Public Sub HojaDeProductividadRepartePorTramos()
            Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                Dim n = NominasTests.Nomina(bd, "TIPONOM.P", 6)
                Dim f = Persona(bd, "FUNCIONARIA"), l = Persona(bd, "LABORAL")
                Cabecera(n, f, 2000D).IDTIPOPERSONA = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.FUNCIONARIO").IDENUMERACION
                Cabecera(n, l, 1000D).IDTIPOPERSONA = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.LABORAL").IDENUMERACION
                bd.DetectChanges() : bd.SaveChanges()

                ' 900 is the semester amount, spread over 1 January to 30 June 2099.
                Dim wb = AccionesNominas.HojaProductividad(bd, n.IDNOMINAS, 900, New Date(2099, 1, 1), New Date(2099, 6, 30))

                Dim h As New Workbook
                ' The workbook is saved to Xlsx bytes and reloaded, so the assertions read the
                ' values as stored in the file.
                h.LoadDocument(wb.SaveDocument(DocumentFormat.Xlsx), DocumentFormat.Xlsx)
                Dim v = Function(c As String) h.Worksheets(0).Cells(c).Value
                Assert.Equal(f.NIF, v("J14").ToString) : Assert.Equal(l.NIF, v("J17").ToString)
                ' 31+28+31+30+31+30 = 181 days; 2099 is not a leap year.
                Assert.Equal(181.0, v("O14").NumericValue)
                ' Shares are 900 × 2000 / 3000 = 600 and 900 × 1000 / 3000 = 300.
                Assert.Equal(600.0, v("L14").NumericValue) : Assert.Equal(300.0, v("L17").NumericValue)
                ' Each group's total sits in the row just below its persons: K15 for civil
                ' servants, K18 for labour staff.
                Assert.Equal(2000.0, v("K15").NumericValue) : Assert.Equal(1000.0, v("K18").NumericValue)
                tx.Rollback()
            End Using
            ' These rows are committed, so a random year keeps this run's March and September
            ' payrolls apart from rows left by earlier runs.
            Dim año = New Random().Next(3000, 9000), idSeptiembre, idBaja As Integer
            ' No transaction on this context, because the engine reads the data through its own
            ' connection.
            Using bd = CalculosTests.Conexion()
                CalculosTests.Concepto(bd, "PREECOITACOM") : CalculosTests.Concepto(bd, "PREPORDIRREENIT")
                Dim normal = CalculosTests.Enumeracion(bd, "TIPONOM.N").IDENUMERACION
                Dim marzo As New NOMINAS With {.AÑO = año, .MES = 3, .FECHAINICIO = New Date(año, 3, 1), .FECHAFIN = New Date(año, 3, 31), .DESCRIPCION = "MARZO " & año, .IDTIPO = normal}
                Dim septiembre As New NOMINAS With {.AÑO = año, .MES = 9, .FECHAINICIO = New Date(año, 9, 1), .FECHAFIN = New Date(año, 9, 30), .DESCRIPCION = "SEPTIEMBRE " & año, .IDTIPO = normal}
                bd.NOMINAS.AddObject(marzo) : bd.NOMINAS.AddObject(septiembre)
                Dim p = CalculosTests.Persona(bd, "BAJA", 1500D, 0D)
                bd.SaveChanges()
                ' The March productivity totals 500 and is unpaid. AQ is expected to show the
                ' total, not 500 / 12.
                p.PRODUCTIVIDAD.Add(New PRODUCTIVIDAD With {.IDNOMINAS = marzo.IDNOMINAS, .AÑO = año, .MES = 3, .IMPORTETOTAL = 500D, .IMPORTEMES = 500D / 12, .IMPORTEPAGADO = 0D})
                ' Single requires exactly one seeded concept with this description. The incidence
                ' amount of 123 is what AN must show.
                p.INCIDENCIAS.Add(New INCIDENCIAS With {.NOMINAS = septiembre, .MESNOMINA = 9, .AÑONOMINA = año, .FECHAINICIO = septiembre.FECHAINICIO, .FECHAFIN = septiembre.FECHAFIN, .IRPF = 0,
                                  .IRPFFICHA = True, .TEXTO = "", .CANTIDAD = 1D, .IMPORTE = 123D, .CONCEPTOSGENERALES = bd.CONCEPTOSGENERALES.Single(Function(x) x.DESCRIPCION = "PRODUCTIVIDAD MES DE BAJA")})
                bd.SaveChanges()
                ' The ids are kept for after the context is disposed.
                idSeptiembre = septiembre.IDNOMINAS : idBaja = p.IDPERSONA
            End Using
            AltasEIncidenciasTests.Genera(idSeptiembre, idBaja)
            Using bd = CalculosTests.Conexion()
                ' The period March to August covers March's productivity. The sheet is built on
                ' September's payroll.
                Dim hoja = AccionesNominas.HojaProductividad(bd, idSeptiembre, 900, New Date(año, 3, 1), New Date(año, 8, 31)).Worksheets(0)
                Assert.Equal({123.0, 500.0}, {hoja.Cells("AN14").Value.NumericValue, hoja.Cells("AQ14").Value.NumericValue})
            End Using
        End Sub

    

        ' ucNomina Acts 12-14 give one key-A accrual per payslip of the payroll for its payee: earnings and withholding of
        ' the staff payslips (12) or of the liquidations (13), the pay in kind (14); a second run adds nothing.
        <Fact>
        Public Sub DevengosDeLaNominaLiquidacionYPagoEnEspecie()
            Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                Dim n = NominasTests.Nomina(bd, "TIPONOM.S", 6)
                ' Earnings are 1200, but TOTALHABERES is set to 1000; the accrual must take 1000
                ' as gross income.
                Dim personal = Cabecera(n, Persona(bd, "PERSONAL"), 1200)
                personal.TOTALHABERES = 1000 : personal.TOTALIRPF = 150
                personal.NOMINATRABAJADORPAGOESPECIE.Add(New NOMINATRABAJADORPAGOESPECIE With {.DESCRIPCION = "SEGURO", .IMPORTE = 200, .CUOTA = 30})
                Dim diputado = Cabecera(n, Persona(bd, "DIPUTADO"), 3000)
                ' The flag marks this header as a liquidation, so act 12 skips it and act 13 picks
                ' it up.
                diputado.ESLIQUIDACIONDIPUTADO = True : diputado.TOTALHABERES = 3000 : diputado.TOTALIRPF = 600
                bd.DetectChanges() : bd.SaveChanges()

                ' Only the staff header counts for act 12, giving 1.
                Assert.Equal(1, AccionesNominas.GeneraDevengos(bd, n.IDNOMINAS, 12))
                ' Rerunning the same act creates no duplicate, giving 0.
                Assert.Equal(0, AccionesNominas.GeneraDevengos(bd, n.IDNOMINAS, 12))
                Assert.Equal(1, AccionesNominas.GeneraDevengos(bd, n.IDNOMINAS, 13))
                Assert.Equal(1, AccionesNominas.GeneraDevengos(bd, n.IDNOMINAS, 14))
                Dim devengos = bd.DEVENGOS.Where(Function(x) x.IDNOMINA = n.IDNOMINAS).ToList
                ' Year 2099 and month 6 come from the payroll. No accrual has an audit date yet.
                Assert.True(devengos.All(Function(x) x.CLAVE.CODIGO = "CLAVDEV.A" AndAlso x.EJERCICIO = 2099 AndAlso x.MES = 6 AndAlso x.FECHAFISCALIZACION Is Nothing))
                Dim nomina = devengos.Single(Function(x) x.ORIGENDATO = "NOMINA")
                Assert.Equal(personal.PERSONAS.NIF, nomina.PERCEPTORES.NIFPERCEPTOR)
                ' Gross income is TOTALHABERES (1000), not TOTALDEVENGADO (1200), and the
                ' withholding is TOTALIRPF.
                Assert.Equal(1000D, nomina.PERCEPCIONESINTEGRAS) : Assert.Equal(150D, nomina.RETENCIONES)
                Dim liquidacion = devengos.Single(Function(x) x.ORIGENDATO = "LIQUIDACION")
                Assert.Equal(diputado.PERSONAS.NIF, liquidacion.PERCEPTORES.NIFPERCEPTOR) : Assert.Equal(600D, liquidacion.RETENCIONES)
                Dim especie = devengos.Single(Function(x) x.ORIGENDATO = "PAGO ESPECIE")
                ' The valuation comes from IMPORTE and the payments on account from CUOTA.
                Assert.Equal(200D, especie.VALORACION) : Assert.Equal(30D, especie.INGRESOSACUENTAEFECTUADOS)
                ' The pay in kind reuses the payee record made for the same person's payslip
                ' instead of adding a second one.
                Assert.Same(nomina.PERCEPTORES, especie.PERCEPTORES)
                tx.Rollback()
            End Using
        End Sub

    

        ' The "Incremento 2%" grid lists the payrolls with an ICO incidence of officials in a period of extended service
        ' once "Carga grupo" has made their extension active; a labour contract stays out.
        <Fact>
        Public Sub IncrementoListaLasNominasDeFuncionariosEnAmpliacionTrasCargarElGrupo()
            Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                ' One extended-service period is shared by both persons.
                Dim periodo As New PERIODOS With {.ESAMPLIACIONICO = True, .FECHAINICIO = New Date(2099, 1, 1)}
                Dim ico As New ENUMERACIONES With {.CODIGO = "ICO", .DESCRIPCION = "INCREMENTO"}
                Dim funcionario = Persona(bd, "FUNCIONARIO")
                ' Only the official gets the CONTRATO.FUNCIONARIO regime; the labour person's
                ' regime is left unset.
                funcionario.PERIODOS = periodo : funcionario.IDREGIMEN = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CONTRATO.FUNCIONARIO").IDENUMERACION
                Dim laboral = Persona(bd, "LABORAL")
                laboral.PERIODOS = periodo
                ' Each person gets their own July payroll carrying one ICO incidence.
                For Each p In {funcionario, laboral}
                    Dim n = NominasTests.Nomina(bd, "TIPONOM.N", 7)
                    n.PERSONAS = p
                    n.INCIDENCIAS.Add(New INCIDENCIAS With {.TIPOSINCIDENCIA = ico})
                Next
                bd.DetectChanges() : bd.SaveChanges()
                ' Filtered to 2099 so other data in the database does not affect the emptiness
                ' check. Before the group load, neither extension is active.
                Assert.Empty(AccionesNominas.NominasAmpliacionICO(bd).Where(Function(x) x.AÑO = 2099).ToList)

                Section.CargarPersonasHastaJubilacion(bd)
                ' The flag is read from the entity tracked by this context after the load.
                Assert.True(funcionario.AMPLIACIONICOACTIVA)
                Dim nominas = AccionesNominas.NominasAmpliacionICO(bd).Where(Function(x) x.AÑO = 2099).ToList
                ' Only the official's payroll is listed. The labour person's payroll, despite its
                ' ICO incidence and period, stays out.
                Assert.Equal(funcionario.IDPERSONA, nominas.Single.PERSONAS.IDPERSONA)
                tx.Rollback()
            End Using
        End Sub

    End Class
End Namespace
