Imports bdParlamento
Imports GestionParlamento
Imports Xunit

Namespace InformesPantallas

    ' Report jobs through the modules their screens call, each inside a transaction that is rolled back.
    Public Class InformesPantallasTests

        ''' <summary>
        ''' Every test here uses the same connection factory as the payroll tests, and each one
        ''' opens its own transaction on it.
        ''' </summary>
        Private Shared Function Conexion() As parlamentoEntities
            Return PantallasNominas.NominasTests.Conexion()
        End Function

        ''' <summary>A new empty folder made the working folder while Accion runs (the code writes "c:\tmp\..." there).</summary>
        Private Shared Function EnCarpeta(Accion As Action) As String
            ' A new "i16a" + GUID folder for each call keeps repeated runs from reading another
            ' run's output.
            Dim carpeta = IO.Path.Combine(IO.Path.GetTempPath(), "i16a" & Guid.NewGuid.ToString("N"))
            IO.Directory.CreateDirectory(carpeta)
            ' Environment.CurrentDirectory belongs to the whole process, so the previous value is
            ' kept to be restored.
            Dim anterior = Environment.CurrentDirectory
            Try
                Environment.CurrentDirectory = carpeta
                Accion()
            Finally
                ' The restore sits in Finally, so it happens even when Accion throws; otherwise
                ' later tests would resolve relative paths inside this folder.
                Environment.CurrentDirectory = anterior
            End Try
            ' The folder is returned so the caller can read the job's output from it and delete it
            ' afterwards.
            Return carpeta
        End Function

        Private Shared Function Enumeracion(bd As parlamentoEntities, Descripcion As String) As ENUMERACIONES
            ' Codes are "I16A." plus eight GUID hex characters, so they are unique per call. The
            ' row gets no group.
            Dim e As New ENUMERACIONES With {.CODIGO = "I16A." & Guid.NewGuid.ToString("N").Substring(0, 8), .DESCRIPCION = Descripcion}
            bd.ENUMERACIONES.AddObject(e)
            ' The row is only added; its IDENUMERACION is set by the caller's next SaveChanges.
            Return e
        End Function

        ''' <summary>The given trienio counters of a person, every other one 0 (the sheets multiply them all).</summary>
        Private Shared Sub Trienios(p As PERSONAS)
            ' Reflection picks every writable Integer? property whose name starts with TRIENIOS,
            ' so a trienio counter added to PERSONAS is reset too.
            For Each pr In GetType(PERSONAS).GetProperties().Where(Function(x) x.Name.StartsWith("TRIENIOS") AndAlso x.PropertyType Is GetType(Integer?) AndAlso x.CanWrite)
                ' The counters are set to 0 rather than left as Nothing; callers then set the
                ' counters they need, as the yearly sheet test does with one of each kind.
                pr.SetValue(p, CType(0, Integer?))
            Next
        End Sub

        ' The letter lists, per payroll, each employer account whose Social Security payslips total non-zero
        ' (L03 for a complementary payroll), with the IBAN of the chosen account and the months covered.
        <Fact>
        Public Sub LaCartaListaLasCuentasConImporteYElIban()
            ' The transaction is rolled back at the end, which undoes both the new rows and the
            ' edits to seeded rows such as CABFD.DEST1.
            Using bd = Conexion(), tx = bd.Connection.BeginTransaction()
                ' This destination text must start the expected letter line, just before the IBAN.
                bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CABFD.DEST1").VALORALFABETICOLARGO = "TESORERIA GENERAL"
                Dim cuenta = Enumeracion(bd, "CUENTA I16A")
                ' The account's key is its code & "X", and the IBAN row below is coded key &
                ' ".IBAN", giving the ES76... IBAN expected in the letter.
                cuenta.VALORALFABETICO1 = cuenta.CODIGO & "X"
                bd.ENUMERACIONES.AddObject(New ENUMERACIONES With {.CODIGO = cuenta.CODIGO & "X.IBAN", .VALORALFABETICO1 = "ES7620770024003102575766"})
                Dim tipo = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.FUNCIONARIO").IDENUMERACION
                Dim ss = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "MUT.SS").IDENUMERACION
                ' Two employer accounts are created; pA's should be listed, while pB's should be
                ' left out because its 998 total is zero.
                Dim ccA As New CUENTASCOTIZACIONPATRONAL With {.CODIGO = "28/1111111/16"}
                Dim ccB As New CUENTASCOTIZACIONPATRONAL With {.CODIGO = "28/2222222/16"}
                bd.CUENTASCOTIZACIONPATRONAL.AddObject(ccA) : bd.CUENTASCOTIZACIONPATRONAL.AddObject(ccB)
                Dim marzo = PantallasNominas.NominasTests.Nomina(bd, "TIPONOM.S", 3)
                Dim abril = PantallasNominas.NominasTests.Nomina(bd, "TIPONOM.S", 4)
                ' The expected letter marks this payroll "Liquidación: L03" and the March one
                ' "L00".
                abril.DESCRIPCION = "COMPLEMENTARIA ABRIL"
                bd.SaveChanges()
                Dim pA As New PERSONAS With {.NOMBRE = "CARTA A", .IDCUENTACOTIZACIONPATRONAL = ccA.IDCUENTACOTIZACIONPATRONAL}
                Dim pB As New PERSONAS With {.NOMBRE = "CARTA B", .IDCUENTACOTIZACIONPATRONAL = ccB.IDCUENTACOTIZACIONPATRONAL}
                bd.PERSONAS.AddObject(pA) : bd.PERSONAS.AddObject(pB)
                ' The persons must be saved before Linea reads p.IDPERSONA.
                bd.SaveChanges()
                Dim Linea = Function(n As NOMINAS, p As PERSONAS)
                                ' Each payslip is built from ids only, with the civil servant type
                                ' (the same id as in the type list given to GeneraCarta) and the
                                ' Social Security mutual.
                                Dim c As New NOMINATRABAJADORCABECERA With {.IDNOMINA = n.IDNOMINAS, .IDPERSONA = p.IDPERSONA, .IDTIPOPERSONA = tipo, .IDMUTUA = ss}
                                bd.NOMINATRABAJADORCABECERA.AddObject(c)
                                Return c
                            End Function
                Dim c1 = Linea(marzo, pA), c2 = Linea(marzo, pB), c3 = Linea(abril, pA)
                ' the 998 totals come from the 998 bands (IMPORTEGLOBAL) of the payslip month's periods, as the SILTRA
                ' screen works them out; pB has only a band of another type
                Dim t998 = bd.TIPOSTRAMOS.FirstOrDefault(Function(x) x.CODIGO = "998")
                ' The seeded 998 band type is reused when it exists, and a new one is created only
                ' when it is missing.
                If t998 Is Nothing Then t998 = New TIPOSTRAMOS With {.CODIGO = "998", .DESCRIPCION = "TOTAL"}
                Dim otro As New TIPOSTRAMOS With {.CODIGO = "I16A", .DESCRIPCION = "OTRO"}
                ' Tramo sets the payslip's year and month to the payroll's, then adds a period
                ' over the payroll's dates holding one band of the given type and amount.
                Dim Tramo = Sub(c As NOMINATRABAJADORCABECERA, n As NOMINAS, Clase As TIPOSTRAMOS, Importe As Decimal)
                                c.AÑONOMINA = n.AÑO : c.MESNOMINA = n.MES
                                Dim p As New PERIODOSSILTRA With {.FECHAINICIO = n.FECHAINICIO, .FECHAFIN = n.FECHAFIN}
                                p.TRAMOSSILTRA.Add(New TRAMOSSILTRA With {.TIPOSTRAMOS = Clase, .IMPORTEGLOBAL = Importe})
                                c.PERIODOSSILTRA.Add(p)
                            End Sub
                ' For March, pA sums 1000 + 234.5 = 1234.5 on ccA. pB's only band is of type I16A,
                ' so ccB totals 0 and must not be listed. For April, pA has 50.
                Tramo(c1, marzo, t998, 1000D) : Tramo(c1, marzo, t998, 234.5D) : Tramo(c2, marzo, otro, 99D) : Tramo(c3, abril, t998, 50D)
                bd.SaveChanges()

                Dim carpeta = IO.Path.Combine(IO.Path.GetTempPath(), "i16a" & Guid.NewGuid.ToString("N"))
                IO.Directory.CreateDirectory(carpeta)
                ' The folder is passed with a trailing separator, since the letter's file name is
                ' expected straight inside it.
                CartaTransferenciaSS.GeneraCarta(bd, carpeta & IO.Path.DirectorySeparatorChar, New List(Of NOMINAS) From {marzo, abril}, New List(Of Integer) From {tipo}, cuenta.IDENUMERACION)

                Dim t = InformesCombinacion.CombinacionTests.Texto(IO.File.ReadAllBytes(IO.Path.Combine(carpeta, "CARTA A SEGURIDAD SOCIAL.pdf")))
                Assert.Contains("TESORERIA GENERAL ES7620770024003102575766 de los meses de MARZO a ABRIL de 2099", t)
                ' CStr(1234.5D) formats with the current culture, matching how the amount is
                ' expected in the PDF.
                Assert.Contains(marzo.DESCRIPCION & " 28/1111111/16 " & CStr(1234.5D) & " Liquidación: L00", t)
                Assert.Contains("COMPLEMENTARIA ABRIL 28/1111111/16 50 Liquidación: L03", t)
                Assert.DoesNotContain("28/2222222/16", t)
                ' The folder is deleted before the rollback because files on disk are not part of
                ' the transaction.
                IO.Directory.Delete(carpeta, True)
                tx.Rollback()
            End Using
        End Sub

        ' The summary gets the payroll's senior-official payslips (not settlements) of the persons whose party on the
        ' payslip's date is the chosen one; template RESNOMPAPO renders them as Informes.ResumenNominasPartidoPolitico asks.
        <Fact>
        Public Sub ElResumenLlevaLasNominasDelPartidoEnLaFechaDeLaNomina()
            Using bd = Conexion(), tx = bd.Connection.BeginTransaction()
                Dim partido As New PARTIDOSPOLITICOS With {.NOMBRE = "PARTIDO I16A"}
                Dim otro As New PARTIDOSPOLITICOS With {.NOMBRE = "OTRO I16A"}
                bd.PARTIDOSPOLITICOS.AddObject(partido) : bd.PARTIDOSPOLITICOS.AddObject(otro)
                Dim n = PantallasNominas.NominasTests.Nomina(bd, "TIPONOM.S", 5)
                Dim p1 As New PERSONAS With {.NOMBRE = "DIPUTADO 1"}
                Dim p2 As New PERSONAS With {.NOMBRE = "DIPUTADO 2"}
                bd.PERSONAS.AddObject(p1) : bd.PERSONAS.AddObject(p2)
                bd.SaveChanges()
                ' p1 changed party in 2099; p2 is of the other party
                bd.PERSONASLEGISLATURAS.AddObject(New PERSONASLEGISLATURAS With {.IDPERSONA = p1.IDPERSONA, .IDPARTIDOPOLITICO = otro.IDPARTIDOPOLITICO, .FECHAINICIO = #1/1/2095#, .FECHAFIN = #12/31/2098#})
                bd.PERSONASLEGISLATURAS.AddObject(New PERSONASLEGISLATURAS With {.IDPERSONA = p1.IDPERSONA, .IDPARTIDOPOLITICO = partido.IDPARTIDOPOLITICO, .FECHAINICIO = #1/1/2099#})
                ' p2 stays in the other party with no end date, so p2's payslip must be excluded.
                bd.PERSONASLEGISLATURAS.AddObject(New PERSONASLEGISLATURAS With {.IDPERSONA = p2.IDPERSONA, .IDPARTIDOPOLITICO = otro.IDPARTIDOPOLITICO, .FECHAINICIO = #1/1/2095#})
                Dim altoCargo = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.ALTOCARGO").IDENUMERACION
                Dim Linea = Function(p As PERSONAS, Liquidacion As Boolean)
                                ' All three headers use the senior-official type and the date
                                ' 31/5/2099; only the settlement flag and the person differ.
                                Dim c As New NOMINATRABAJADORCABECERA With {.IDNOMINA = n.IDNOMINAS, .IDPERSONA = p.IDPERSONA, .IDTIPOPERSONA = altoCargo, .FECHA = #5/31/2099#, .ESLIQUIDACIONDIPUTADO = Liquidacion}
                                bd.NOMINATRABAJADORCABECERA.AddObject(c)
                                Return c
                            End Function
                Dim nomina = Linea(p1, False)
                ' p1's settlement (ESLIQUIDACIONDIPUTADO True) and p2's payslip are the two that
                ' must not appear.
                Linea(p1, True) : Linea(p2, False)
                bd.SaveChanges()

                Dim l = ResumenPartidoPolitico.NominasDelPartido(bd, n.IDNOMINAS, partido.IDPARTIDOPOLITICO)
                ' The comparison is against a one-element sequence, so it checks both that exactly
                ' one payslip is returned and which one it is.
                Assert.Equal({nomina.IDNOMINATRABAJADOR}, l.Select(Function(x) x.IDNOMINATRABAJADOR))
                ' The parameter nomioliqui = "NOMINAS" is passed to the template together with the
                ' filtered list.
                Dim pdf = bdParlamento.Utilidades.ObtieneImpreso(bd, bd.PLANTILLAS.First(Function(x) x.CODIGO = "RESNOMPAPO"), l, New Hashtable From {{"nomioliqui", "NOMINAS"}})
                Assert.Contains("RESUMEN DE NÓMINAS POR PARTIDO POLÍTICO", InformesCombinacion.CombinacionTests.Texto(pdf))
                tx.Rollback()
            End Using
        End Sub

        ' The year's sheet (template PLARETFON): one row per person in service, with the 1 July post (12 ordinary + 2
        ' extra amounts) and both trienio kinds at the rates of VALORESNOMINA of 1 January of the next year. Year 1985
        ' keeps other tests' persons out.
        <Fact>
        Public Sub LaHojaSumaElPuestoDeJulioYLosTrienios()
            ' No persons from other tests have a 1985 post, so the sheet should hold only the
            ' person created here.
            Const Año = 1985
            Using bd = Conexion(), tx = bd.Connection.BeginTransaction()
                For Each d In {"PRODUCTIVIDAD", "FONDO ACCION SOCIAL"}
                    ' Each concept is added only when none with that DESCRIPCION exists, so a
                    ' seeded one is not duplicated.
                    If Not bd.CONCEPTOSGENERALES.Any(Function(x) x.DESCRIPCION = d) Then bd.CONCEPTOSGENERALES.AddObject(New CONCEPTOSGENERALES With {.DESCRIPCION = d})
                Next
                ' The rates start on 1 January 1986, the year after the year reported.
                Dim v As New VALORESNOMINA With {.FECHAINCIO = New Date(Año + 1, 1, 1)}
                ' Every Decimal? rate is zeroed first, so only the four rates set next add to the
                ' trienio columns.
                For Each pr In GetType(VALORESNOMINA).GetProperties().Where(Function(x) x.PropertyType Is GetType(Decimal?))
                    pr.SetValue(v, CType(0D, Decimal?))
                Next
                v.TRIADMA1 = 40 : v.TRIADMA1X = 30 : v.TRIPARA1 = 20 : v.TRIPARA1X = 10
                bd.VALORESNOMINA.AddObject(v)
                Dim sexo = Enumeracion(bd, "HOMBRE"), tipo = Enumeracion(bd, "FUNCIONARIO"), grupo = Enumeracion(bd, "A1")
                bd.SaveChanges()
                ' FECHAALTA is 1/1/1984, before the reported year, so the person is in service
                ' throughout 1985.
                Dim p As New PERSONAS With {.NOMBRE = "COBRADAS", .APELLIDOS = "I16A", .NIF = "16000001A", .FECHAALTA = New Date(Año - 1, 1, 1), .IMPORTETRIENIOADMINISTRACION = 0,
                    .IDSEXO = sexo.IDENUMERACION, .IDTIPO = tipo.IDENUMERACION, .IDGRUPOFUNCIONARIO = grupo.IDENUMERACION}
                Trienios(p)
                ' Two administration trienios give I2 = 2 × (40 × 12 + 30 × 2) = 1080; one
                ' Parliament trienio gives J2 = 1 × (20 × 12 + 10 × 2) = 260.
                p.TRIENIOSADMINISTRACIONA1 = 2 : p.TRIENIOSPARLAMENTOA1 = 1
                bd.PERSONAS.AddObject(p)
                bd.SaveChanges()
                ' The post starts on 1 July 1985; the 1000 ordinary and 500 extra concepts give G2
                ' = 12 × 1000 + 2 × 500 = 13000.
                Dim puesto As New PUESTOSTRABAJO With {.IDPERSONA = p.IDPERSONA, .FECHAINICIO = New Date(Año, 7, 1)}
                puesto.CONCEPTOSPUESTOSDETRABAJO.Add(New CONCEPTOSPUESTOSDETRABAJO With {.IMPORTE = 1000, .EXTRA = False})
                puesto.CONCEPTOSPUESTOSDETRABAJO.Add(New CONCEPTOSPUESTOSDETRABAJO With {.IMPORTE = 500, .EXTRA = True})
                bd.PUESTOSTRABAJO.AddObject(puesto)
                bd.SaveChanges()

                ' The job runs with the working directory moved to a new temporary folder, and the
                ' returned folder is where its output is looked for.
                Dim carpeta = EnCarpeta(Sub() RetribucionesCobradas.RetribucionesTotales2017(bd, Año))

                Dim libro As New DevExpress.Spreadsheet.Workbook
                libro.LoadDocument(IO.File.ReadAllBytes(IO.Path.Combine(carpeta, "c:\tmp\RETRIBUCIONESPARAELFONDO2017.xls")), DevExpress.Spreadsheet.DocumentFormat.Xls)
                Dim h = libro.Worksheets(0)
                ' The expected sheet name has two spaces after RETRIBUCIONES and no space before
                ' the year.
                Assert.Equal("RETRIBUCIONES  AÑO1985", h.Name)
                Assert.Equal("16000001A", h.Cells("A2").Value.ToString)
                Assert.Equal("HOMBRE", h.Cells("C2").Value.ToString)
                Assert.Equal(12 * 1000 + 2 * 500, h.Cells("G2").Value.NumericValue)
                Assert.Equal(2 * 40 * 12 + 2 * 30 * 2, h.Cells("I2").Value.NumericValue)
                Assert.Equal(20 * 12 + 10 * 2, h.Cells("J2").Value.NumericValue)
                ' An empty A3 shows that the sheet has no second row.
                Assert.True(h.Cells("A3").Value.IsEmpty)
                IO.Directory.Delete(carpeta, True)
                tx.Rollback()
            End Using
        End Sub

        ' One row per chosen person from row 3 (template CUARET): salary x12 and its extra x2, destination and specific
        ' complements x14, "PAGA" incidences, accident insurance, the total formula, and a note when not in the Social Security.
        ' The person's official group, written by id, prints as its description (A1) and prorates the triennium completed on
        ' 1 July: round(40 x 12 x 184 / 365, 2) + one A1 extra-pay rate of 10.
        <Fact>
        Public Sub ElCuadroAnualizaLosConceptosDelUltimoPuesto()
            Using bd = Conexion(), tx = bd.Connection.BeginTransaction()
                ' the routine reads the values with no end: other tests' committed ones end here (rolled back)
                For Each v In bd.VALORESNOMINA.Where(Function(x) x.FECHAFIN Is Nothing) : v.FECHAFIN = #12/31/2098# : Next
                ' Only TRIPARA1 = 40 and TRIADMA1X = 10 are set; these two produce L3.
                bd.VALORESNOMINA.AddObject(New VALORESNOMINA With {.FECHAINCIO = #1/1/2099#, .TRIPARA1 = 40, .TRIADMA1X = 10})
                Dim tp As New TIPOSPUESTOSTRABAJO With {.DESCRIPCION = "TECNICO I16A"}
                bd.TIPOSPUESTOSTRABAJO.AddObject(tp)
                ' The trienio completes on 1 July 2099, and 1 July to 31 December is 184 days, so
                ' L3 = round(40 × 12 × 184 / 365, 2) + 10 = 241.97 + 10 = 251.97.
                Dim p As New PERSONAS With {.NOMBRE = "CUADRO", .APELLIDOS = "I16A", .NIF = "16000002B", .NIVEL = 22, .FECHACUMPLIMIENTOTRIENIO = #7/1/2099#,
                    .IDGRUPOFUNCIONARIO = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "GRUPOFUNCIONARIO.A1").IDENUMERACION,
                    .SEGUROACCIDENTE = 12.5D, .ENUMERACIONES6 = Enumeracion(bd, "INFORMATICA")}
                bd.PERSONAS.AddObject(p)
                bd.SaveChanges()
                ' The 2098 post, with a 9999 salary, must be ignored, since only the latest post's
                ' concepts are annualised.
                Dim antiguo As New PUESTOSTRABAJO With {.IDPERSONA = p.IDPERSONA, .FECHAINICIO = #1/1/2098#, .IDTIPOPUESTOTRABAJO = tp.IDTIPOPUESTO}
                antiguo.CONCEPTOSPUESTOSDETRABAJO.Add(New CONCEPTOSPUESTOSDETRABAJO With {.DESCRIPCION = "SUELDO", .IMPORTE = 9999})
                Dim puesto As New PUESTOSTRABAJO With {.IDPERSONA = p.IDPERSONA, .FECHAINICIO = #1/1/2099#, .IDTIPOPUESTOTRABAJO = tp.IDTIPOPUESTO}
                ' Expected: G3 = 1000 × 12 = 12000, H3 = 600 × 2 = 1200, I3 = 300 × 14 = 4200, J3
                ' = 200 × 14 = 2800.
                puesto.CONCEPTOSPUESTOSDETRABAJO.Add(New CONCEPTOSPUESTOSDETRABAJO With {.DESCRIPCION = "SUELDO", .IMPORTE = 1000})
                puesto.CONCEPTOSPUESTOSDETRABAJO.Add(New CONCEPTOSPUESTOSDETRABAJO With {.DESCRIPCION = "SUELDO EXTRA", .IMPORTE = 600, .EXTRA = True})
                puesto.CONCEPTOSPUESTOSDETRABAJO.Add(New CONCEPTOSPUESTOSDETRABAJO With {.DESCRIPCION = "COMPLEMENTO DESTINO", .IMPORTE = 300})
                puesto.CONCEPTOSPUESTOSDETRABAJO.Add(New CONCEPTOSPUESTOSDETRABAJO With {.DESCRIPCION = "COMPLEMENTO ESPECIFICO", .IMPORTE = 200})
                bd.PUESTOSTRABAJO.AddObject(antiguo) : bd.PUESTOSTRABAJO.AddObject(puesto)
                ' The PAGA incidence gives M3 = 2 × 40 = 80.
                bd.INCIDENCIAS.AddObject(New INCIDENCIAS With {.IDPERSONA = p.IDPERSONA, .CLASIFICACION = "PAGA", .CANTIDAD = 2, .IMPORTE = 40})
                bd.SaveChanges()

                Dim fichero = IO.Path.Combine(IO.Path.GetTempPath(), "i16a" & Guid.NewGuid.ToString("N") & ".xlsx")
                ' The output is written to the path given, and the test deletes it at the end.
                CuadroRetribuciones.CuadroRetribuciones100x100(bd, New List(Of Integer) From {p.IDPERSONA}, fichero)

                Dim libro As New DevExpress.Spreadsheet.Workbook
                libro.LoadDocument(IO.File.ReadAllBytes(fichero), DevExpress.Spreadsheet.DocumentFormat.Xlsx)
                Dim h = libro.Worksheets(0)
                Assert.Equal("INFORMATICA", h.Cells("A3").Value.ToString)
                Assert.Equal("TECNICO I16A", h.Cells("D3").Value.ToString)
                Assert.Equal("A1", h.Cells("E3").Value.ToString)
                Assert.Equal(251.97, h.Cells("L3").Value.NumericValue)
                Assert.Equal(12000.0, h.Cells("G3").Value.NumericValue)
                Assert.Equal(1200.0, h.Cells("H3").Value.NumericValue)
                Assert.Equal(4200.0, h.Cells("I3").Value.NumericValue)
                Assert.Equal(2800.0, h.Cells("J3").Value.NumericValue)
                Assert.Equal(80.0, h.Cells("M3").Value.NumericValue)
                Assert.Equal(12.5, h.Cells("N3").Value.NumericValue)
                ' O3 holds a live formula over G to N, not a stored total. K3 is not checked here.
                Assert.Equal("=G3+H3+I3+J3+K3+L3+M3+N3", h.Cells("O3").Formula)
                Assert.Equal("16000002B", h.Cells("Q3").Value.ToString)
                Assert.Equal("* No tiene Seguridad Social", h.Cells("T3").Value.ToString)
                IO.File.Delete(fichero)
                tx.Rollback()
            End Using
        End Sub

        ' Per member of the legislature (by name), the NIF and name, then every term served (number as two digits,
        ' start, end if any), oldest first, and a blank row before the next member.
        <Fact>
        Public Sub LaHojaListaCadaDiputadoConTodasSusLegislaturas()
            Using bd = Conexion(), tx = bd.Connection.BeginTransaction()
                ' Two legislatures are created; the sheet is generated for number 8.
                Dim l7 As New LEGISLATURAS With {.NUMERO = 7}
                Dim l8 As New LEGISLATURAS With {.NUMERO = 8}
                bd.LEGISLATURAS.AddObject(l7) : bd.LEGISLATURAS.AddObject(l8)
                Dim a As New PERSONAS With {.NIF = "16000003C", .APELLIDOS = "I16A AAA", .NOMBRE = "UNO"}
                Dim b As New PERSONAS With {.NIF = "16000004D", .APELLIDOS = "I16A BBB", .NOMBRE = "DOS"}
                bd.PERSONAS.AddObject(a) : bd.PERSONAS.AddObject(b)
                bd.SaveChanges()
                ' b is added first, yet the sheet is ordered by name, so "I16A AAA" (a) must come
                ' before "I16A BBB" (b).
                bd.PERSONASLEGISLATURAS.AddObject(New PERSONASLEGISLATURAS With {.IDPERSONA = b.IDPERSONA, .IDLEGISLATURA = l8.IDLEGISLATURA, .FECHAINICIO = #6/1/2099#})
                bd.PERSONASLEGISLATURAS.AddObject(New PERSONASLEGISLATURAS With {.IDPERSONA = a.IDPERSONA, .IDLEGISLATURA = l8.IDLEGISLATURA, .FECHAINICIO = #6/1/2099#})
                ' a also served in term 7, with an end date, so a's rows list term 7 and then term
                ' 8 even though only term 8 is requested.
                bd.PERSONASLEGISLATURAS.AddObject(New PERSONASLEGISLATURAS With {.IDPERSONA = a.IDPERSONA, .IDLEGISLATURA = l7.IDLEGISLATURA, .FECHAINICIO = #6/1/2095#, .FECHAFIN = #5/31/2099#})
                bd.SaveChanges()

                Dim carpeta = EnCarpeta(Sub() DiputadosLegislatura.GeneraFichero(bd, l8.IDLEGISLATURA))

                Dim libro As New DevExpress.Spreadsheet.Workbook
                libro.LoadDocument(IO.File.ReadAllBytes(IO.Path.Combine(carpeta, "c:\tmp\DiputadosLegislatura.xlsx")), DevExpress.Spreadsheet.DocumentFormat.Xlsx)
                Dim h = libro.Worksheets(0)
                ' Row 1 holds a's NIF and "APELLIDOS, NOMBRE"; rows 2 and 3 hold a's terms, oldest
                ' first.
                Assert.Equal({"16000003C", "I16A AAA, UNO"}, {h.Cells("A1").Value.ToString, h.Cells("B1").Value.ToString})
                ' The term number is written as two-digit text, so 7 becomes "07".
                Assert.Equal("07", h.Cells("A2").Value.ToString)
                Assert.Equal(#6/1/2095#, h.Cells("B2").Value.DateTimeValue)
                Assert.Equal(#5/31/2099#, h.Cells("C2").Value.DateTimeValue)
                Assert.Equal("08", h.Cells("A3").Value.ToString)
                ' An empty C3 shows that an open term writes no end date.
                Assert.True(h.Cells("C3").Value.IsEmpty)
                ' Row 4 is left blank before the next member, b, whose NIF is in row 5 and whose
                ' single term is in row 6.
                Assert.True(h.Cells("A4").Value.IsEmpty)
                Assert.Equal("16000004D", h.Cells("A5").Value.ToString)
                Assert.Equal("08", h.Cells("A6").Value.ToString)
                IO.Directory.Delete(carpeta, True)
                tx.Rollback()
            End Using
        End Sub

    End Class

End Namespace
