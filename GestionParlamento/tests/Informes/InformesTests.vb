Imports bdParlamento
Imports Xunit

Public Class InformesTests

    ''' <summary>
    ''' Each call opens a new context on the program's database connection string with normal
    ''' logging. Tests that open a second context use it to read rows from the database rather than
    ''' from the first context's cache.
    ''' </summary>
    Private Shared Function Conexion() As parlamentoEntities
        Return Utilidades.NuevaConexion(Utilidades.ObtieneCBD(), NivelLogs.Normal)
    End Function

    ''' <summary>
    ''' Stores the layout text as UTF-8 bytes in a FICHEROS row named Codigo.xml and links it to a
    ''' new PLANTILLAS row whose code and description are both Codigo. The row is saved at once, so
    ''' the template already has its keys when a report routine is given it.
    ''' </summary>
    Private Shared Function Plantilla(bd As parlamentoEntities, Codigo As String, Layout As String) As bdParlamento.PLANTILLAS
        Dim f As New bdParlamento.FICHEROS With {.DESCRIPCION = Codigo, .NOMBREFICHERO = Codigo & ".xml", .FICHERO = Text.Encoding.UTF8.GetBytes(Layout)}
        Dim p As New bdParlamento.PLANTILLAS With {.CODIGO = Codigo, .DESCRIPCION = Codigo, .FICHEROS = f}
        bd.PLANTILLAS.AddObject(p)
        bd.SaveChanges()
        Return p
    End Function

    ' An unhandled screen error is queued as a CORREOS row for support (account JALBEREN).
    <Fact>
    Public Sub UnErrorNoControladoQuedaEnLaColaDeCorreosDeSoporte()
        ' The GUID suffix makes the subject unique, so the Single lookup below matches exactly one
        ' row even when earlier runs have left mails in CORREOS.
        Dim rutina = "Prueba" & Guid.NewGuid.ToString("N")
        Dim ex As Exception
        ' Throwing and catching gives the exception a real stack trace and an inner exception,
        ' like a failure raised on a screen.
        Try
            Throw New InvalidOperationException("fallo interno", New ArgumentException("causa"))
        Catch e As Exception
            ex = e
        End Try
        ' Nothing is passed as the first argument. The queued row is then read back through a
        ' separate context from Conexion.
        GestionParlamento.Comun.GeneraRegistroCorreoExcepcion(Nothing, ex, rutina)
        Using bd = Conexion()
            ' ToList loads every CORREOS row and the subject is matched in memory. Single fails on
            ' zero matches and on duplicates alike.
            Dim c = bd.CORREOS.ToList.Single(Function(x) x.ASUNTO = "Mensaje Automático. Error en " & rutina)
            Assert.Equal("soporte@correo.example", c.DESTINATARIO)
            Assert.Equal(bd.CUENTASCORREO.First(Function(x) x.CODIGO = "JALBEREN").IDCUENTA, c.IDCUENTA)
            ' The outer message and the inner exception's message must both reach the body, so the
            ' mail carries the cause chain and not just the top message.
            Assert.Contains("fallo interno", c.CUERPO)
            Assert.Contains("causa", c.CUERPO)
        End Using
    End Sub

    ' Bank letter mail merge: the merge record carries the amount in words, the dates and the staff wording.
    <Fact>
    Public Sub LaCartaAlBancoLlevaElImporteEnLetrasYLasFechas()
        ' Only the year, month and start date are set. The month name and year in MesNomina come
        ' from AÑO 2031 and MES 3.
        Dim ns As New List(Of NOMINAS) From {New NOMINAS With {.AÑO = 2031, .MES = 3, .FECHAINICIO = #3/1/2031#}}
        ' Arguments by position: the payroll list, Nothing, False for an ordinary payroll, the
        ' amount, a staff type code, the issue date, the execution date and an account string. One
        ' payroll gives one merge record, hence Single.
        Dim c = GestionParlamento.CombinacionCorrespondencia.Utilidades.ObtieneCCCartasBanco(ns, Nothing, False, 1234.5, "TIPPER.ALTOCARGO", #3/28/2031#, #3/31/2031#, "ES9121000418450200051332").Single
        ' 1234.5 splits into 1234 euros and 0.5 × 100 = 50 cents, and each part is written in
        ' capitals.
        Assert.Equal("MIL DOSCIENTOS TREINTA Y CUATRO EUROS CON CINCUENTA CÉNTIMOS", c.ImporteLetra)
        Assert.Equal("MARZO de 2031", c.MesNomina)
        ' The issue date keeps day, month and year, while the execution date on the next assertion
        ' keeps only day and month.
        Assert.Equal("28 marzo de 2031", c.FechaEmision)
        Assert.Equal("31 marzo", c.FechaEjecucion)
        Assert.Equal(" diputados de este Parlamento de Welbeno", c.TipoPersonal)
        ' a settlement ignores the staff type; 21 euros is "veintiún"
        Dim l = GestionParlamento.CombinacionCorrespondencia.Utilidades.ObtieneCCCartasBanco(ns, Nothing, True, 21, "TIPPER.ALTOCARGO", #3/28/2031#, #3/31/2031#, "").Single
        Assert.Equal("indemnizaciones de diputados ", l.TipoPersonal)
        ' 21 euros with zero cents gives no cents clause at all.
        Assert.Equal("VEINTIÚN EUROS", l.ImporteLetra)
    End Sub

    ' Payroll summary with its comparison (Informes.ResumenNomina -> Comun.MuestraVariosImpresos): both
    ' templates filled with their own data, joined in one PDF in order.
    <Fact>
    Public Sub ElResumenYSuComparacionSalenEnUnSoloPdf()
        Using bd = Conexion()
            ' "T13" plus eight hex digits keeps the two template codes apart from those of other
            ' runs. Suffixes A and B give one code per template.
            Dim cod = "T13" & Guid.NewGuid.ToString("N").Substring(0, 8)
            ' Minimal layout: one detail band 20 units high holding one label bound to the
            ' Descripcion field, so each data row prints a single short line.
            Dim p1 = Plantilla(bd, cod & "A", "<XtraReport><DetailBand HeightF=""20""><XRLabel SizeF=""500,18"" Text=""[Descripcion]"" /></DetailBand></XtraReport>")
            Dim p2 = Plantilla(bd, cod & "B", "<XtraReport><DetailBand HeightF=""20""><XRLabel SizeF=""500,18"" Text=""[Descripcion]"" /></DetailBand></XtraReport>")
            ' Each data list has one row with its own description, so each template fills exactly
            ' one page.
            Dim resumen As New List(Of GestionParlamento.ResumenNomina) From {New GestionParlamento.ResumenNomina With {.Descripcion = "RESUMEN MARZO"}}
            Dim comparacion As New List(Of GestionParlamento.ResumenNomina) From {New GestionParlamento.ResumenNomina With {.Descripcion = "DIFERENCIAS"}}
            ' Templates, data lists and the third array are paired by position; here the third
            ' array holds Nothing for both.
            Dim pdf = GestionParlamento.Comun.ObtieneVariosImpresos(bd, {p1, p2}, {resumen, comparacion}, {Nothing, Nothing})
            ' Code page 28591 (ISO-8859-1) maps every byte to exactly one character, so the binary
            ' PDF can be searched as text without decoding failures.
            Dim texto = Text.Encoding.GetEncoding(28591).GetString(pdf)
            Assert.StartsWith("%PDF", texto)
            ' The pattern counts page objects "/Type /Page" and skips the page tree "/Type /Pages"
            ' through the negative lookahead. Two pages means both reports were joined into one
            ' document.
            Assert.Equal(2, Text.RegularExpressions.Regex.Matches(texto, "/Type\s*/Page\b(?!s)").Count)
        End Using
    End Sub

    ' One CORREOS row per payslip, body from CUNOMI, attachment path of the PDF on the file store
    ' (ordinary payslips under nominas/ordinarias, settlements under nominas/dietas).
    <Fact>
    Public Sub LosCorreosDeNominasLlevanLaRutaDelPdfAdjunto()
        ' Mails are written into bdDestino and read back from it, while the person, payroll and
        ' header live in bd.
        Using bd = Conexion(), bdDestino = Conexion()
            Dim p As New PERSONAS With {.NOMBRE = "NOMINA", .APELLIDOS = Guid.NewGuid.ToString("N"), .NIF = "13000004D", .CORREOELECTRONICO = "persona@correo.example"}
            Dim n As New NOMINAS With {.DESCRIPCION = "MARZO 2031 " & p.APELLIDOS, .AÑO = 2031, .MES = 3}
            ' Person and payroll are saved first so their generated keys exist before the header
            ' refers to them by ID.
            bd.PERSONAS.AddObject(p) : bd.NOMINAS.AddObject(n)
            bd.SaveChanges()
            Dim c As New NOMINATRABAJADORCABECERA With {.IDNOMINA = n.IDNOMINAS, .IDPERSONA = p.IDPERSONA}
            bd.NOMINATRABAJADORCABECERA.AddObject(c)
            bd.SaveChanges()

            ' The same header is processed twice, first as an ordinary payslip (False) and then as
            ' a settlement (True). That gives the two rows asserted below.
            GestionParlamento.CorreosNominas.GeneraCorreos(bd, bdDestino, New List(Of NOMINATRABAJADORCABECERA) From {c}, False)
            GestionParlamento.CorreosNominas.GeneraCorreos(bd, bdDestino, New List(Of NOMINATRABAJADORCABECERA) From {c}, True)

            ' Rows are matched by application code and header ID and then ordered by IDCORREOS.
            ' Index 0 is therefore the False call and index 1 the True call.
            Dim correos = bdDestino.CORREOS.Where(Function(x) x.CODIGOAPLICACION = "CORREOSNOMINAS" And x.IDAPLICACION = c.IDNOMINATRABAJADOR).OrderBy(Function(x) x.IDCORREOS).ToList
            Assert.Equal(2, correos.Count)
            Assert.Equal("Nómina Mes " & n.DESCRIPCION, correos(0).ASUNTO)
            ' The path is built from year and zero-padded month folders plus a yyyymm prefix and
            ' the person ID. For 2031 and month 3 that is 2031/03/203103-<id>.pdf.
            Assert.Equal("nominas/ordinarias/2031/03/203103-" & p.IDPERSONA & ".pdf", correos(0).RUTAFICHEROADJUNTO)
            Assert.Contains("Adjunto remitimos recibo de nómina correspondiente a " & n.DESCRIPCION, correos(0).CUERPO)
            Assert.Equal("persona@correo.example", correos(0).DESTINATARIO)
            ' Payslip mails go out from the DEFECTO account, unlike the support account used for
            ' error mails.
            Assert.Equal(bd.CUENTASCORREO.First(Function(x) x.CODIGO = "DEFECTO").IDCUENTA, correos(0).IDCUENTA)
            Assert.Equal("Liquidación Mes " & n.DESCRIPCION, correos(1).ASUNTO)
            Assert.Equal("nominas/dietas/2031/03/203103-" & p.IDPERSONA & ".pdf", correos(1).RUTAFICHEROADJUNTO)
        End Using
    End Sub

    ' The social fund's yearly sheet (the 2017 routine, which 2018 and later reuse with their own
    ' reference dates): one row per person who joined by the end of the year, with the post of 1 July
    ' (12 ordinary + 2 extra amounts) and the administration trienios at the rates of VALORESNOMINA (12 + 2 times). Year 1991 keeps other tests' persons out.
    <Fact>
    Public Sub LaHojaDelFondoSocialSumaElPuestoDeJulioYLaAntiguedad()
        ' Everyone created here has dates in or before 1991.
        Const Año = 1991
        ' The routine writes to a relative file name, so a fresh temporary folder is made the
        ' working directory for the run.
        Dim carpeta = IO.Path.Combine(IO.Path.GetTempPath(), "i13" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(carpeta)
        ' The working directory is process-wide, so it is saved here and restored in each Finally
        ' block.
        Dim anterior = Environment.CurrentDirectory
        Using bd = Conexion()
            ' Each general concept is added by description only when it is missing, so repeated
            ' runs do not duplicate them.
            For Each d In {"PRODUCTIVIDAD", "FONDO ACCION SOCIAL"}
                If Not bd.CONCEPTOSGENERALES.Any(Function(x) x.DESCRIPCION = d) Then bd.CONCEPTOSGENERALES.AddObject(New CONCEPTOSGENERALES With {.DESCRIPCION = d})
            Next
            ' the payroll values of 1 January of the next year: every rate 0 (the routine multiplies them) but the A1 trienio
            Dim Valores = Sub(Fecha As Date)
                              ' All payroll value rows that start on Fecha are taken. If there are
                              ' none, one new row with that start date is added.
                              Dim vs = bd.VALORESNOMINA.Where(Function(x) x.FECHAINCIO = Fecha).ToList
                              If vs.Count = 0 Then vs.Add(New VALORESNOMINA With {.FECHAINCIO = Fecha}) : bd.VALORESNOMINA.AddObject(vs(0))
                              For Each v In vs
                                  ' Reflection sets every nullable Decimal property that is still
                                  ' null to 0. Values already present are kept, apart from the two
                                  ' A1 trienio rates on the next line.
                                  For Each pr In GetType(VALORESNOMINA).GetProperties().Where(Function(x) x.PropertyType Is GetType(Decimal?))
                                      If pr.GetValue(v) Is Nothing Then pr.SetValue(v, CType(0D, Decimal?))
                                  Next
                                  ' 40 is the monthly A1 trienio rate and 30 the rate for each
                                  ' extra payment. These numbers feed the expected value in column
                                  ' I.
                                  v.TRIADMA1 = 40 : v.TRIADMA1X = 30
                              Next
                          End Sub
            ' 1 January of 1992 and of 1993 cover the runs for 1991 and for 1992.
            Valores(New Date(Año + 1, 1, 1))
            Valores(New Date(Año + 2, 1, 1))
            bd.SaveChanges()
            ' Test enumerations; the sheet prints the sex description in column C.
            Dim sexo As New ENUMERACIONES With {.CODIGO = "T13.SEXO", .DESCRIPCION = "MUJER"}
            Dim tipo As New ENUMERACIONES With {.CODIGO = "T13.TIPO", .DESCRIPCION = "FUNCIONARIO"}
            Dim grupo As New ENUMERACIONES With {.CODIGO = "T13.GRUPO", .DESCRIPCION = "A1"}
            bd.ENUMERACIONES.AddObject(sexo) : bd.ENUMERACIONES.AddObject(tipo) : bd.ENUMERACIONES.AddObject(grupo)
            bd.SaveChanges()
            ' The join date of 1 January 1990 falls before the end of 1991, so the person
            ' qualifies for the sheet.
            Dim p As New PERSONAS With {.NOMBRE = "FONDO", .APELLIDOS = "AAA" & Guid.NewGuid.ToString("N"), .NIF = "13000005E", .FECHAALTA = New Date(1990, 1, 1),
                .IDSEXO = sexo.IDENUMERACION, .IDTIPO = tipo.IDENUMERACION, .IDGRUPOFUNCIONARIO = grupo.IDENUMERACION}
            ' two administration trienios of group A1, no other (the routine multiplies every counter)
            For Each pr In GetType(PERSONAS).GetProperties().Where(Function(x) x.Name.StartsWith("TRIENIOS") AndAlso x.PropertyType Is GetType(Integer?) AndAlso x.CanWrite)
                pr.SetValue(p, CType(0, Integer?))
            Next
            p.TRIENIOSADMINISTRACIONA1 = 2
            bd.PERSONAS.AddObject(p)
            bd.SaveChanges()
            ' A post starting on 1 July of the year is the one the sheet reads.
            Dim puesto As New PUESTOSTRABAJO With {.IDPERSONA = p.IDPERSONA, .FECHAINICIO = New Date(Año, 7, 1)}
            bd.PUESTOSTRABAJO.AddObject(puesto)
            bd.SaveChanges()
            ' The ordinary concept of 1000 counts 12 times and the extra concept of 500 counts 2
            ' times.
            bd.CONCEPTOSPUESTOSDETRABAJO.AddObject(New CONCEPTOSPUESTOSDETRABAJO With {.IDPUESTOSTRABAJO = puesto.IDPUESTOSTRABAJO, .IMPORTE = 1000, .EXTRA = False})
            bd.CONCEPTOSPUESTOSDETRABAJO.AddObject(New CONCEPTOSPUESTOSDETRABAJO With {.IDPUESTOSTRABAJO = puesto.IDPUESTOSTRABAJO, .IMPORTE = 500, .EXTRA = True})
            bd.SaveChanges()
            Try
                ' The directory is switched inside Try, so Finally restores it even when the
                ' routine throws.
                Environment.CurrentDirectory = carpeta
                GestionParlamento.RetribucionesFondo.RetribucionesTotales2017(bd, Año)
            Finally
                Environment.CurrentDirectory = anterior
            End Try
            ' the code writes "c:\tmp\..." as given: a file of that name in the working folder here
            Dim libro As New DevExpress.Spreadsheet.Workbook
            ' The file is read under the same name the routine wrote, relative to the temporary
            ' folder, and loaded as XLS.
            libro.LoadDocument(IO.File.ReadAllBytes(IO.Path.Combine(carpeta, "c:\tmp\RETRIBUCIONESPARAELFONDO2017.xls")), DevExpress.Spreadsheet.DocumentFormat.Xls)
            Dim h = libro.Worksheets(0)
            ' The sheet name holds two spaces before "AÑO" and the year run.
            Assert.Equal("RETRIBUCIONES  AÑO1991", h.Name)
            ' Rows 2 to 201 are searched for the NIF in A and the surnames in B. First throws if
            ' the person is not listed.
            Dim fila = Enumerable.Range(2, 200).First(Function(f) h.Cells("A" & f).Value.ToString = "13000005E" AndAlso h.Cells("B" & f).Value.ToString.Contains(p.APELLIDOS))
            Assert.Equal("MUJER", h.Cells("C" & fila).Value.ToString)
            ' 12 × 1000 + 2 × 500 = 13000.
            Assert.Equal(13000.0, h.Cells("G" & fila).Value.NumericValue)
            ' 2 trienios × 40 × 12 + 2 trienios × 30 × 2 = 960 + 120 = 1080.
            Assert.Equal(2 * 40 * 12 + 2 * 30 * 2, h.Cells("I" & fila).Value.NumericValue)

            ' The next year runs the same routine (as 2018 after 2017) with that year's 1 July post.
            Dim siguiente As New PUESTOSTRABAJO With {.IDPERSONA = p.IDPERSONA, .FECHAINICIO = New Date(Año + 1, 7, 1)}
            bd.PUESTOSTRABAJO.AddObject(siguiente)
            bd.SaveChanges()
            bd.CONCEPTOSPUESTOSDETRABAJO.AddObject(New CONCEPTOSPUESTOSDETRABAJO With {.IDPUESTOSTRABAJO = siguiente.IDPUESTOSTRABAJO, .IMPORTE = 2000, .EXTRA = False})
            bd.SaveChanges()
            Try
                Environment.CurrentDirectory = carpeta
                ' The same routine overwrites the same file name, so the reload below reads the
                ' 1992 sheet.
                GestionParlamento.RetribucionesFondo.RetribucionesTotales2017(bd, Año + 1)
            Finally
                Environment.CurrentDirectory = anterior
            End Try
            libro.LoadDocument(IO.File.ReadAllBytes(IO.Path.Combine(carpeta, "c:\tmp\RETRIBUCIONESPARAELFONDO2017.xls")), DevExpress.Spreadsheet.DocumentFormat.Xls)
            h = libro.Worksheets(0)
            Assert.Equal("RETRIBUCIONES  AÑO1992", h.Name)
            ' This time rows are matched by the unique surnames only.
            fila = Enumerable.Range(2, 200).First(Function(f) h.Cells("B" & f).Value.ToString.Contains(p.APELLIDOS))
            Assert.Equal(24000.0, h.Cells("G" & fila).Value.NumericValue)
        End Using
    End Sub

    ' The loan balances of a payroll: one row per loan payment line with the balance left that month
    ' (template LISAPR); loans started this year after January are also listed apart (E:F, current year).
    <Fact>
    Public Sub ElSaldoDePrestamosDaElSaldoRestanteYLosDelEjercicioCorriente()
        Dim carpeta = IO.Path.Combine(IO.Path.GetTempPath(), "i13" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(carpeta)
        Dim anterior = Environment.CurrentDirectory
        Using bd = Conexion()
            Dim p As New PERSONAS With {.NOMBRE = "PRESTAMO", .APELLIDOS = Guid.NewGuid.ToString("N"), .NIF = "13000006F"}
            ' Payroll of March 2032 with its start and end dates; the report's file name and month
            ' come from it.
            Dim n As New NOMINAS With {.DESCRIPCION = "MARZO 2032", .AÑO = 2032, .MES = 3, .FECHAINICIO = #3/1/2032#, .FECHAFIN = #3/31/2032#}
            bd.PERSONAS.AddObject(p) : bd.NOMINAS.AddObject(n)
            bd.SaveChanges()
            Dim c As New NOMINATRABAJADORCABECERA With {.IDNOMINA = n.IDNOMINAS, .IDPERSONA = p.IDPERSONA, .MESNOMINA = 3, .AÑONOMINA = 2032}
            ' A loan started on 1 February 2032 belongs to the current year and begins after
            ' January, so it also appears in the separate E:F listing.
            Dim pr As New PRESTAMOS With {.IDPERSONA = p.IDPERSONA, .FECHAINICIO = #2/1/2032#, .IMPORTE = 3000}
            bd.NOMINATRABAJADORCABECERA.AddObject(c) : bd.PRESTAMOS.AddObject(pr)
            bd.SaveChanges()
            ' The payment-in-kind line on the payslip is what produces a loan row in the report.
            bd.NOMINATRABAJADORPAGOESPECIE.AddObject(New NOMINATRABAJADORPAGOESPECIE With {.IDNOMINATRABAJADOR = c.IDNOMINATRABAJADOR, .DESCRIPCION = "PRESTAMO VIVIENDA"})
            ' Amortisation for March 2032 leaves a balance of 2500; this figure appears in both C7
            ' and F7.
            bd.AMORTIZACIONESPRESTAMOS.AddObject(New AMORTIZACIONESPRESTAMOS With {.IDPRESTAMO = pr.IDPRESTAMOS, .MES = 3, .AÑO = 2032, .SALDORESTANTE = 2500})
            bd.SaveChanges()
            Dim fichero As String
            Try
                Environment.CurrentDirectory = carpeta
                ' The routine returns the name of the file it wrote, relative to the working
                ' directory.
                fichero = GestionParlamento.SaldoPrestamos.GeneraSaldoPrestamos(bd, n.IDNOMINAS)
            Finally
                Environment.CurrentDirectory = anterior
            End Try
            ' The name is built from the Spanish month name and the year of the payroll.
            Assert.Equal("c:\tmp\SaldoPrestamosAMarzo2032.xls", fichero)
            Dim libro As New DevExpress.Spreadsheet.Workbook
            libro.LoadDocument(IO.File.ReadAllBytes(IO.Path.Combine(carpeta, fichero)), DevExpress.Spreadsheet.DocumentFormat.Xls)
            Dim h = libro.Worksheets(0)
            ' Row 7 is the first data row. Column A holds the NIF, C the remaining balance, and F
            ' the same balance in the current-year listing.
            Assert.Equal("13000006F", h.Cells("A7").Value.ToString)
            Assert.Equal(2500.0, h.Cells("C7").Value.NumericValue)
            Assert.Equal(2500.0, h.Cells("F7").Value.NumericValue)
        End Using
    End Sub

    ' Persons whose post ends on the chosen day are listed (template FINPUESTO) and that post's end date is
    ' cleared (saved by the screen after the file); a post ending another day is left alone.
    <Fact>
    Public Sub ElListadoDeFinDePuestoListaYLiberaLosPuestosQueAcabanEseDia()
        Dim carpeta = IO.Path.Combine(IO.Path.GetTempPath(), "i13" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(carpeta)
        Dim anterior = Environment.CurrentDirectory
        Using bd = Conexion()
            Dim tipo As New ENUMERACIONES With {.CODIGO = "T13.TIPOFIN", .DESCRIPCION = "EVENTUAL"}
            bd.ENUMERACIONES.AddObject(tipo)
            bd.SaveChanges()
            Dim p As New PERSONAS With {.NOMBRE = "FINPUESTO", .APELLIDOS = Guid.NewGuid.ToString("N"), .NIF = "13000007G", .FECHAALTA = #1/1/2030#, .IDTIPO = tipo.IDENUMERACION}
            bd.PERSONAS.AddObject(p)
            bd.SaveChanges()
            ' One post ends on the chosen day, 31 May 2034. The other ends a month later and must
            ' keep its date.
            Dim acaba As New PUESTOSTRABAJO With {.IDPERSONA = p.IDPERSONA, .FECHAINICIO = #1/1/2030#, .FECHAFIN = #5/31/2034#}
            Dim otro As New PUESTOSTRABAJO With {.IDPERSONA = p.IDPERSONA, .FECHAINICIO = #6/1/2034#, .FECHAFIN = #6/30/2034#}
            bd.PUESTOSTRABAJO.AddObject(acaba) : bd.PUESTOSTRABAJO.AddObject(otro)
            bd.SaveChanges()
            Try
                Environment.CurrentDirectory = carpeta
                ' The routine clears the end date only in the context. The SaveChanges below
                ' stands in for the screen's save after the file is written.
                GestionParlamento.FinPuesto.GeneraListadoFinPuesto(bd, #5/31/2034#)
            Finally
                Environment.CurrentDirectory = anterior
            End Try
            ' Without this save, the fresh context at the end would still read 31 May 2034 for the
            ' listed post.
            bd.SaveChanges()
            Dim libro As New DevExpress.Spreadsheet.Workbook
            libro.LoadDocument(IO.File.ReadAllBytes(IO.Path.Combine(carpeta, "c:\tmp\LISTADOFINPUESTO.xls")), DevExpress.Spreadsheet.DocumentFormat.Xls)
            Dim h = libro.Worksheets(0)
            ' Row 2 is the first data row, with the NIF in A and the person type description in G.
            ' An empty A3 shows that only one post ended that day.
            Assert.Equal("13000007G", h.Cells("A2").Value.ToString)
            Assert.Equal("EVENTUAL", h.Cells("G2").Value.ToString)
            Assert.True(h.Cells("A3").Value.IsEmpty)
            ' A new context reads the committed values rather than the tracked entities of bd.
            Using otra = Conexion()
                Assert.Null(otra.PUESTOSTRABAJO.First(Function(x) x.IDPUESTOSTRABAJO = acaba.IDPUESTOSTRABAJO).FECHAFIN)
                Assert.Equal(#6/30/2034#, otra.PUESTOSTRABAJO.First(Function(x) x.IDPUESTOSTRABAJO = otro.IDPUESTOSTRABAJO).FECHAFIN.Value)
            End Using
        End Using
    End Sub

    ' Time in office (years, months, days) from the earlier date to the later one: missing days borrow the
    ' month before the later date (February 2024 has 29), also when no month is left.
    <Fact>
    Public Sub ElTiempoEntreDosFechasPideDiasAlMesAnterior()
        ' The later date comes first. 2024-03-05 minus 2020-01-20 gives 4 years, 2 months and −15
        ' days. Borrowing February's 29 days turns that into 1 month and 14 days.
        Assert.Equal({4, 1, 14}, CType(GestionParlamento.Informes.Calculatiempo(#3/5/2024#, #1/20/2020#), Integer()))
        ' 4 years, 0 months and −15 days: borrowing 29 days gives 14 days and −1 month, and that
        ' borrows a year, giving 3 years and 11 months.
        Assert.Equal({3, 11, 14}, CType(GestionParlamento.Informes.Calculatiempo(#3/5/2024#, #3/20/2020#), Integer()))
        ' Equal dates give all zeros. The result is an Integer array returned as a general object,
        ' hence the cast.
        Assert.Equal({0, 0, 0}, CType(GestionParlamento.Informes.Calculatiempo(#3/5/2024#, #3/5/2024#), Integer()))
    End Sub

    ' Staff who held posts of more than one post type within the range are listed, each such post once,
    ' by surname; a person who kept one post type is not.
    <Fact>
    Public Sub ElCambioDePuestoListaAQuienTuvoDosTiposDePuestoEnElRango()
        Using bd = Conexion()
            ' Both persons are civil servants, so only their post types separate them.
            Dim funcionario = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.FUNCIONARIO").IDENUMERACION
            Dim t1 As New TIPOSPUESTOSTRABAJO With {.DESCRIPCION = "T13 AUXILIAR"}
            Dim t2 As New TIPOSPUESTOSTRABAJO With {.DESCRIPCION = "T13 JEFE"}
            bd.TIPOSPUESTOSTRABAJO.AddObject(t1) : bd.TIPOSPUESTOSTRABAJO.AddObject(t2)
            Dim cambia As New PERSONAS With {.NOMBRE = "CAMBIA", .APELLIDOS = Guid.NewGuid.ToString("N"), .NIF = "13000009J", .IDTIPO = funcionario}
            Dim sigue As New PERSONAS With {.NOMBRE = "SIGUE", .APELLIDOS = Guid.NewGuid.ToString("N"), .NIF = "13000010K", .IDTIPO = funcionario}
            bd.PERSONAS.AddObject(cambia) : bd.PERSONAS.AddObject(sigue)
            bd.SaveChanges()
            ' CAMBIA moves from AUXILIAR to JEFE on 1 April, while SIGUE keeps AUXILIAR in both
            ' posts. Both pairs overlap the range from 1 February to 31 May.
            bd.PUESTOSTRABAJO.AddObject(New PUESTOSTRABAJO With {.IDPERSONA = cambia.IDPERSONA, .IDTIPOPUESTOTRABAJO = t1.IDTIPOPUESTO, .FECHAINICIO = #1/1/2035#, .FECHAFIN = #3/31/2035#})
            bd.PUESTOSTRABAJO.AddObject(New PUESTOSTRABAJO With {.IDPERSONA = cambia.IDPERSONA, .IDTIPOPUESTOTRABAJO = t2.IDTIPOPUESTO, .FECHAINICIO = #4/1/2035#, .FECHAFIN = #12/31/2035#})
            bd.PUESTOSTRABAJO.AddObject(New PUESTOSTRABAJO With {.IDPERSONA = sigue.IDPERSONA, .IDTIPOPUESTOTRABAJO = t1.IDTIPOPUESTO, .FECHAINICIO = #1/1/2035#, .FECHAFIN = #3/31/2035#})
            bd.PUESTOSTRABAJO.AddObject(New PUESTOSTRABAJO With {.IDPERSONA = sigue.IDPERSONA, .IDTIPOPUESTOTRABAJO = t1.IDTIPOPUESTO, .FECHAINICIO = #4/1/2035#, .FECHAFIN = #12/31/2035#})
            bd.SaveChanges()

            ' The result comes back untyped and is cast to a list of posts. It is filtered to the
            ' two test persons because the database may list others.
            Dim l = CType(GestionParlamento.CambiosPuesto.CambioPuesto(#2/1/2035#, #5/31/2035#, bd, "PERSONAL"), List(Of PUESTOSTRABAJO)).
                Where(Function(x) x.IDPERSONA = cambia.IDPERSONA Or x.IDPERSONA = sigue.IDPERSONA).ToList
            ' Both of CAMBIA's posts appear once each, ordered by start date.
            Assert.Equal({#1/1/2035#, #4/1/2035#}, l.Select(Function(x) x.FECHAINICIO.Value))
            ' No post of SIGUE may appear.
            Assert.All(l, Sub(x) Assert.Equal(cambia.IDPERSONA, x.IDPERSONA))
        End Using
    End Sub

    ' PERSONAS.CORREOELECTRONICOLDAP reads the mail of the directory entry whose employeeID is the NIF
    ' (here a stand-in directory on a free local port, named by the program's LDAP.Servidor setting); an unknown
    ' person gives the error text the screens check.
    <Fact>
    Public Sub ElCorreoDelDirectorioSeLeePorElNif()
        ' The server answers for one NIF and is disposed at the end of the block.
        Using ldap As New ServidorLdap(New Dictionary(Of String, String) From {{"13000008H", "nuevo@correo.example"}})
            ' the setting is read once per application domain: a new one with a .config naming the stand-in
            Dim config = IO.Path.Combine(IO.Path.GetTempPath(), "i13" & Guid.NewGuid.ToString("N") & ".config")
            ' The current configuration file is copied with one extra appSettings entry,
            ' LDAP.Servidor, pointing at the local server's address.
            Dim x = XDocument.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
            x.Root.Element("appSettings").Add(New XElement("add", New XAttribute("key", "LDAP.Servidor"), New XAttribute("value", ldap.Ruta)))
            x.Save(config)
            ' The new domain shares the base directory, so the test assemblies load, but it reads
            ' the temporary configuration file.
            Dim dominio = AppDomain.CreateDomain("ldap", Nothing, New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = config})
            Try
                ' LectorLdap derives from MarshalByRefObject, so the instance lives in the new
                ' domain. Calls go through a proxy and run under that domain's settings.
                Dim lector = CType(dominio.CreateInstanceAndUnwrap(GetType(LectorLdap).Assembly.FullName, GetType(LectorLdap).FullName), LectorLdap)
                Assert.Equal("nuevo@correo.example", lector.Lee("13000008H"))
                ' A NIF with no directory entry returns the fixed error text instead of throwing.
                Assert.Equal("** ERROR EN LA LECTURA LDAP **", lector.Lee("13999999Z"))
            Finally
                ' Unload in Finally releases the domain even when an assertion fails.
                AppDomain.Unload(dominio)
            End Try
        End Using
    End Sub

    ' Each certificate PDF on the SFTP store (NIF_SURNAME.pdf in certificadosYYYY) gives a person whose
    ' e-mail is queued with that file as attachment.
    <Fact>
    Public Sub LosCertificadosDeRentaDelSftpSeEnvianPorCorreo()
        Using bd = Conexion(), bdCorreos = Conexion()
            ' Nine uppercase hex characters give a NIF unique to the run, which the file name
            ' below relies on.
            Dim p As New PERSONAS With {.NOMBRE = "RENTA", .APELLIDOS = "CERT", .NIF = Guid.NewGuid.ToString("N").Substring(0, 9).ToUpper, .CORREOELECTRONICO = "renta@correo.example"}
            bd.PERSONAS.AddObject(p)
            bd.SaveChanges()
            ' The year folder certificados1993 sits under a test subfolder of the store.
            Dim carpeta = "retribuciones_diputados/borrame/certificados1993"
            Using sftp = Utilidades.ConectaServidorSftp(bd)
                sftp.Connect()
                ' Each level is checked and created in turn, parent before child, so the year
                ' folder can be made.
                For Each d In {"retribuciones_diputados", "retribuciones_diputados/borrame", carpeta}
                    If Not sftp.Exists(d) Then sftp.CreateDirectory(d)
                Next
                ' PDFs left by earlier runs are deleted, so the only certificate found is this
                ' person's.
                For Each f In sftp.ListDirectory(carpeta).Where(Function(x) x.Name.EndsWith(".pdf"))
                    sftp.DeleteFile(f.FullName)
                Next
                ' A few bytes starting with the PDF header are enough. The file name is
                ' NIF_CERT.pdf, where the NIF selects the person.
                sftp.UploadFile(New IO.MemoryStream(Text.Encoding.ASCII.GetBytes("%PDF-1.4")), carpeta & "/" & p.NIF & "_CERT.pdf")
            End Using
            ' A Hashtable variable starting as Nothing is passed to the call.
            Dim ht As Hashtable = Nothing
            ' Assert.Same shows the returned person is the very instance tracked by bd, found
            ' through the NIF in the file name.
            Dim sel = GestionParlamento.CertificadosRenta.ObtieneCertificados(bd, 1993, ht)
            Assert.Same(p, sel.Single)
            ' The full remote path of the certificate is kept in LibreAlfabetico1 and later
            ' becomes the mail attachment path.
            Assert.EndsWith("/" & carpeta & "/" & p.NIF & "_CERT.pdf", p.LibreAlfabetico1)
            ' Mails are written into bdCorreos, so they are read from there.
            GestionParlamento.CertificadosRenta.GeneraCorreos(bd, bdCorreos, sel, 1993)
            Dim c = bdCorreos.CORREOS.Single(Function(x) x.IDPERSONA = p.IDPERSONA)
            Assert.Equal("Certificado retenciones irpf 1993", c.ASUNTO)
            Assert.Equal(p.LibreAlfabetico1, c.RUTAFICHEROADJUNTO)
            Assert.Equal("renta@correo.example", c.DESTINATARIO)
        End Using
    End Sub


    ' The persons x concepts workbook: one row per person and payroll, one column per concept (by ORDEN),
    ' retributions and deductions in their concept's column.
    <Fact>
    Public Sub ElLibroPersonasPorConceptosPoneCadaImporteEnSuColumna()
        Dim u = Guid.NewGuid.ToString("N").Substring(0, 8)
        ' The trailing "/" is needed because the file name is appended straight to the folder, as
        ' the StartsWith check below shows.
        Dim carpeta = IO.Path.Combine(IO.Path.GetTempPath(), "i13" & u) & "/"
        IO.Directory.CreateDirectory(carpeta)
        Using bd = Conexion()
            Dim tipo = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.FUNCIONARIO").IDENUMERACION
            Dim p As New PERSONAS With {.NOMBRE = "LIBRO", .APELLIDOS = "CONCEPTOS " & u, .NIF = "13" & u}
            Dim n As New NOMINAS With {.DESCRIPCION = "ENERO " & u, .AÑO = 2031, .MES = 1}
            ' Payroll, person and concepts are joined through navigation properties. A single
            ' AddObject of the header inserts the whole graph.
            Dim c As New NOMINATRABAJADORCABECERA With {.NOMINAS = n, .PERSONAS = p, .IDTIPOPERSONA = tipo, .ESLIQUIDACIONDIPUTADO = False}
            Dim sueldo As New CONCEPTOSGENERALES With {.DESCRIPCION = "SUELDO " & u, .ORDEN = 1, .RETRIBUCIONES = True}
            Dim irpf As New CONCEPTOSGENERALES With {.DESCRIPCION = "IRPF " & u, .ORDEN = 2, .DEDUCCIONES = True}
            ' IRPF is added before SUELDO, yet the columns follow ORDEN: SUELDO lands in D and
            ' IRPF in E.
            c.NOMINATRABAJADORLINEA.Add(New NOMINATRABAJADORLINEA With {.CONCEPTOSGENERALES = irpf, .TOTALDEDUCCIONES = 150})
            c.NOMINATRABAJADORLINEA.Add(New NOMINATRABAJADORLINEA With {.CONCEPTOSGENERALES = sueldo, .TOTALRETRIBUCIONES = 1000})
            bd.NOMINATRABAJADORCABECERA.AddObject(c)
            bd.SaveChanges()
            ' IDCONCEPTOGENERAL can only be set to the concept's own key once the insert has
            ' generated it, hence the second save.
            sueldo.IDCONCEPTOGENERAL = sueldo.IDCONCEPTOSGENERALES : irpf.IDCONCEPTOGENERAL = irpf.IDCONCEPTOSGENERALES   ' as the concepts screen saves them
            bd.SaveChanges()
            ' Arguments are the payroll IDs, the output folder and the staff type IDs. The result
            ' is the full path of the written workbook.
            Dim ruta = GestionParlamento.ExcelNomPerConc.GeneraExcel(bd, New List(Of Integer) From {n.IDNOMINAS}, carpeta, New List(Of Integer) From {tipo})
            Assert.StartsWith(carpeta & "resumenpersonaapersona_conceptoaconcepto_ ", ruta)
            Dim libro As New DevExpress.Spreadsheet.Workbook
            ' This workbook is read as XLSX, unlike the XLS sheets of the other tests.
            libro.LoadDocument(IO.File.ReadAllBytes(ruta), DevExpress.Spreadsheet.DocumentFormat.Xlsx)
            Dim h = libro.Worksheets(0)
            ' Row 1 holds the fixed headers and then one header per concept in ORDEN.
            Assert.Equal({"NIF", "APELLIDOS", "NOMINA", sueldo.DESCRIPCION, irpf.DESCRIPCION}, {"A1", "B1", "C1", "D1", "E1"}.Select(Function(x) h.Cells(x).Value.ToString))
            Assert.Equal({p.NIF, n.DESCRIPCION}, {h.Cells("A2").Value.ToString, h.Cells("C2").Value.ToString})
            Assert.Equal(1000.0, h.Cells("D2").Value.NumericValue)
            Assert.Equal(150.0, h.Cells("E2").Value.NumericValue)
        End Using
    End Sub

    ' Active staff with children under the age limit (calendar years), counted per person; deputies left out.
    <Fact>
    Public Sub ElListadoDeHijosMenoresCuentaLosDeMenosDeLaEdadDada()
        Dim u = Guid.NewGuid.ToString("N").Substring(0, 8)
        Using bd = Conexion()
            ' The year comes from the database clock, so the ages below match the routine's own
            ' notion of now.
            Dim año = Utilidades.AhoraOracle(bd).Year
            ' Looks up an enumeration ID by its code.
            Dim tipo = Function(c As String) bd.ENUMERACIONES.First(Function(x) x.CODIGO = c).IDENUMERACION
            Dim p As New PERSONAS With {.NOMBRE = "HIJOS", .APELLIDOS = u, .NIF = "H" & u, .IDTIPO = tipo("TIPPER.FUNCIONARIO")}
            Dim d As New PERSONAS With {.NOMBRE = "HIJOS", .APELLIDOS = u, .NIF = "D" & u, .IDTIPO = tipo("TIPPER.DIPASIG")}
            ' Children are born on 1 June of the current year minus 10, 24 and 30, so their
            ' calendar-year ages are 10, 24 and 30.
            For Each edad In {10, 24, 30}
                p.HIJOS.Add(New HIJOS With {.FECHANACIMIENTO = New Date(año - edad, 6, 1)})
            Next
            ' The deputy's one child of 5 would count if deputies were included.
            d.HIJOS.Add(New HIJOS With {.FECHANACIMIENTO = New Date(año - 5, 6, 1)})
            bd.PERSONAS.AddObject(p) : bd.PERSONAS.AddObject(d)
            bd.SaveChanges()
            ' With a limit of 25, ages 10 and 24 count and 30 does not, which gives 2. The DNI
            ' suffix keeps only the two test persons.
            Dim l = GestionParlamento.Informes.ObtienePersonalConHijosMenores(bd, 25).Where(Function(x) x.DNI.EndsWith(u)).ToList
            Assert.Equal("H" & u, l.Single.DNI)
            Assert.Equal(2, l.Single.NumeroHijos)
            ' With a limit of 11, only the child of 10 counts.
            Assert.Equal(1, GestionParlamento.Informes.ObtienePersonalConHijosMenores(bd, 11).Single(Function(x) x.DNI = p.NIF).NumeroHijos)
        End Using
    End Sub

    ' The seniority sheet: the trienio date less 3 years and 3 per trienio served, then years and months to the base date.
    <Fact>
    Public Sub LaHojaDeAntiguedadRestaLosTrieniosYDaAñosYMeses()
        Dim u = Guid.NewGuid.ToString("N").Substring(0, 8)
        Using bd = Conexion()
            Dim sexo As New ENUMERACIONES With {.CODIGO = "T13.SEXO", .DESCRIPCION = "HOMBRE"}
            ' The trienio date of 15 September 2030 is the starting point for column E.
            Dim p As New PERSONAS With {.NOMBRE = "ANTIGUEDAD", .APELLIDOS = u, .NIF = "A" & u, .SEXO = sexo, .FECHANACIMIENTO = #5/5/1980#,
                .IDTIPO = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.FUNCIONARIO").IDENUMERACION, .FECHACUMPLIMIENTOTRIENIO = #9/15/2030#}
            For Each pr In GetType(PERSONAS).GetProperties().Where(Function(x) x.Name.StartsWith("TRIENIOS") AndAlso x.PropertyType Is GetType(Integer?) AndAlso x.CanWrite)
                pr.SetValue(p, CType(0, Integer?))
            Next
            ' Only two Parlamento B trienios are served; all other counters were set to 0 above.
            p.TRIENIOSPARLAMENTOB = 2
            bd.PERSONAS.AddObject(p)
            bd.SaveChanges()
            ' The routine returns a workbook for base date 31 March 2031.
            Dim h = GestionParlamento.HojaAntiguedad.GeneraHoja(bd, #3/31/2031#).Worksheets(0)
            ' Data rows start at row 11.
            Dim f = Enumerable.Range(11, 500).First(Function(i) h.Cells("A" & i).Value.ToString = p.NIF)
            Assert.Equal("HOMBRE", h.Cells("C" & f).Value.ToString)
            ' 3 years plus 3 × 2 trienios = 9 years, so 15 September 2030 becomes 15 September
            ' 2021.
            Assert.Equal(#9/15/2021#, h.Cells("E" & f).Value.DateTimeValue)
            ' From 15 September 2021 to 31 March 2031 is 9 whole years to 15 September 2030 and 6
            ' months to 15 March 2031. The remaining days are not shown.
            Assert.Equal({9.0, 6.0}, {h.Cells("F" & f).Value.NumericValue, h.Cells("G" & f).Value.NumericValue})
        End Using
    End Sub

    ' Severance sheet: time served in the legislature to the day after its end (years, months, days), months
    ' to pay (3 to 12) and the monthly base (the deputy post's ordinary concepts + trienio amount).
    <Fact>
    Public Sub LaHojaDeCesantiaDaElTiempoYLosMesesAPagar()
        Dim u = Guid.NewGuid.ToString("N").Substring(0, 8)
        Using bd = Conexion()
            ' The open payroll value row (no end date) is reused, or created if missing.
            Dim v = bd.VALORESNOMINA.FirstOrDefault(Function(x) x.FECHAFIN Is Nothing)
            If v Is Nothing Then v = New VALORESNOMINA With {.FECHAINCIO = #1/1/2031#} : bd.VALORESNOMINA.AddObject(v)
            ' Only TRI-named nullable Decimal properties that are still null are set to 0, so
            ' existing rates are kept.
            For Each pr In GetType(VALORESNOMINA).GetProperties().Where(Function(x) x.Name.StartsWith("TRI") AndAlso x.PropertyType Is GetType(Decimal?) AndAlso x.GetValue(v) Is Nothing)
                pr.SetValue(v, CType(0D, Decimal?))
            Next
            Dim l As New LEGISLATURAS With {.NUMERO = 97, .FECHAINICIO = #6/1/2027#}
            ' The administration trienio amount of 100 is added to the monthly base.
            Dim p As New PERSONAS With {.NOMBRE = "CESANTIA", .APELLIDOS = u, .NIF = "C" & u, .IMPORTETRIENIOADMINISTRACION = 100}
            For Each pr In GetType(PERSONAS).GetProperties().Where(Function(x) x.Name.StartsWith("TRIENIOS") AndAlso x.PropertyType Is GetType(Integer?) AndAlso x.CanWrite)
                pr.SetValue(p, CType(0, Integer?))
            Next
            ' The deputy post starts with the legislature, on 1 June 2027.
            Dim puesto As New PUESTOSTRABAJO With {.FECHAINICIO = #6/1/2027#, .TIPOPERSONA = New ENUMERACIONES With {.CODIGO = "T13.DIP", .DESCRIPCION = "DIPUTADOS"}}
            ' The ordinary 3000 counts toward the base; the extra 9999 must not.
            puesto.CONCEPTOSPUESTOSDETRABAJO.Add(New CONCEPTOSPUESTOSDETRABAJO With {.IMPORTE = 3000, .EXTRA = False})
            puesto.CONCEPTOSPUESTOSDETRABAJO.Add(New CONCEPTOSPUESTOSDETRABAJO With {.IMPORTE = 9999, .EXTRA = True})
            p.PUESTOSTRABAJO.Add(puesto)
            bd.PERSONASLEGISLATURAS.AddObject(New PERSONASLEGISLATURAS With {.LEGISLATURAS = l, .PERSONAS = p, .FECHAINICIO = #6/1/2027#})
            bd.SaveChanges()
            ' Arguments are the legislature ID and two dates, both 31 March 2031. Data rows start
            ' at row 7.
            Dim h = GestionParlamento.Cesantia.GeneraCesantia(bd, l.IDLEGISLATURA, #3/31/2031#, #3/31/2031#).Worksheets(0)
            Dim f = Enumerable.Range(7, 500).First(Function(i) h.Cells("A" & i).Value.ToString = p.NIF)
            ' From 1 June 2027 to 1 April 2031, the day after the end, is 3 years, 10 months and 0
            ' days. F is 3000 + 100 = 3100. G and O are fixed by the test at 4 and 1.
            Assert.Equal({3.0, 10.0, 0.0, 3100.0, 4.0, 1.0}, {"C", "D", "E", "F", "G", "O"}.Select(Function(c) h.Cells(c & f).Value.NumericValue))
        End Using
    End Sub

    ' A monthly time-balance notice is queued per person from its type's template (SAHONO for a positive
    ' balance), with month, name, balances and the end of the half-year filled in.
    <Fact>
    Public Sub ElAvisoDeSaldoHorarioSeEncolaConSuPlantilla()
        Using bd = Conexion()
            Dim p As New PERSONAS With {.NOMBRE = "SALDO", .APELLIDOS = Guid.NewGuid.ToString("N")}
            bd.PERSONAS.AddObject(p)
            bd.SaveChanges()
            ' TIPCOR.SALPOS selects the positive-balance template. The month balance is 2:30 and
            ' the half-year balance is 10:15.
            Dim s As New GestionParlamento.EnvioCorreoSaldos With {.TipoCorreo = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.SALPOS").IDENUMERACION,
                .Correo = "saldo@correo.example", .ApellidosNombre = p.APELLIDOS, .Idpersona = p.IDPERSONA, .SaldoMes = New TimeSpan(2, 30, 0), .SaldoSemestre = New TimeSpan(10, 15, 0)}
            ' Arguments are the list, month 3, year 2031, False and Nothing.
            GestionParlamento.CorreosSaldos.GeneraCorreos(bd, New List(Of GestionParlamento.EnvioCorreoSaldos) From {s}, 3, 2031, False, Nothing)
            ' A fresh context reads the queued row from the database.
            Dim c = Conexion().CORREOS.Single(Function(x) x.IDPERSONA = p.IDPERSONA)
            Dim mes = norbeno.Utilidades.MesCastellano(3)
            Assert.Equal("Saldo Mes " & mes & " 2031", c.ASUNTO)
            Assert.StartsWith("Saldo horario de " & mes & " de " & p.APELLIDOS & " (" & mes.ToUpper & "): " & s.SALDOMESSTRING & " " & s.SALDOSEMESTRESTRING, c.CUERPO)
            ' March falls in the first half of the year, so the half-year ends on 30 June 2031.
            Assert.Contains("30 de junio de 2031.", c.CUERPO)
            Assert.Equal("nominas@parlamento.example", c.REMITENTE)
        End Using
    End Sub

    ' The annual RC summary of accumulated payrolls: one sheet per staff type, retributions summed by budget
    ' line (zero lines left out), then the total formula.
    <Fact>
    Public Sub ElResumenRcSumaLasRetribucionesPorAplicacion()
        Using bd = Conexion()
            ' Each call creates a new enumeration row under the shared code T13.RC, told apart
            ' only by description.
            Dim e = Function(d As String) New ENUMERACIONES With {.CODIGO = "T13.RC", .DESCRIPCION = d}
            Dim tipoNom = e("NOMINA"), tipoPer = e("PERSONAL RC")
            ' The payroll carries the ACUMULADA enumeration and the payroll type, on two separate
            ' navigation properties.
            Dim n As New NOMINAS With {.AÑO = 1994, .MES = 5, .DESCRIPCION = "RC", .ENUMERACIONES = e("ACUMULADA"), .ENUMERACIONES1 = tipoNom}
            Dim c As New NOMINATRABAJADORCABECERA With {.NOMINAS = n, .ENUMERACIONES3 = tipoPer, .PERSONAS = New PERSONAS With {.NOMBRE = "RC", .ENUMERACIONES3 = tipoPer}}
            ' Two lines share one budget line (1000 + 500 = 1500). One line of 20 has its own
            ' budget line. The line of 0 must not appear.
            For Each l In {Tuple.Create("123456789012", 1000D), Tuple.Create("123456789012", 500D), Tuple.Create("235.00", 20D), Tuple.Create("999.99", 0D)}
                c.NOMINATRABAJADORLINEA.Add(New NOMINATRABAJADORLINEA With {.APLICACIONPRESUPUESTARIA = l.Item1, .TOTALRETRIBUCIONES = l.Item2})
            Next
            bd.NOMINATRABAJADORCABECERA.AddObject(c)
            bd.SaveChanges()
            ' Year 1994, months 5 to 5, the payroll type, the staff types, 0 and a reference date.
            Dim h = GestionParlamento.ResumenRC.GeneraRC(bd, Nothing, 1994, 5, 5, tipoNom.IDENUMERACION, {tipoPer.IDENUMERACION}, 0, #5/1/1994#).Worksheets(0)
            ' The sheet is named after the staff type description, with padding removed by Trim.
            Assert.Equal("PERSONAL RC", h.Name.Trim)
            ' A budget line without a known description gets the fixed text in column B.
            Assert.Equal({"123456789012", "NO EXISTE DESCRIPCION APLICACION", "235.00"}, {h.Cells("A2").Value.ToString, h.Cells("B2").Value.ToString, h.Cells("A3").Value.ToString})
            ' The zero line produces no row, so the total in C4 covers only C2:C3.
            Assert.EndsWith("(C2:C3)", h.Cells("C4").Formula)
            Assert.Equal({1500.0, 20.0}, {h.Cells("C2").Value.NumericValue, h.Cells("C3").Value.NumericValue})
        End Using
    End Sub
End Class

''' <summary>Reads PERSONAS.CORREOELECTRONICOLDAP inside another application domain (its own settings).</summary>
Public Class LectorLdap
    Inherits MarshalByRefObject
    ''' <summary>
    ''' Builds a detached person holding only the NIF and reads the directory-backed property. The
    ''' lookup runs in whichever domain the object lives in.
    ''' </summary>
    Public Function Lee(Nif As String) As String
        Return New PERSONAS With {.NIF = Nif}.CORREOELECTRONICOLDAP
    End Function
End Class
