Imports System.IO
Imports System.Text
Imports System.Xml.Linq
Imports bdParlamento
Imports GestionParlamento
Imports Xunit

Namespace PantallasNominas

    ' ucNomina's payslip grid, the regularisation and the export, on the builders of NominasTests and NominasTrabajosTests
    ' (each inside a transaction that is rolled back).
    Public Class NominaRejillaRegularizacionExportacionTests

        ' The columns of ucNomina's payslip grid (gcNominas) read the payslip's person and its own days and totals.
        <Fact>
        Public Sub LaRejillaDeNominasLeeLaPersonaYLosDiasDeCadaNomina()
            Dim x = XNamespace.Get("http://schemas.microsoft.com/winfx/2006/xaml")
            Dim xaml = XDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "src", "ucNomina.xaml"))
            Dim columnas = xaml.Descendants.First(Function(e) CStr(e.Attribute(x + "Name")) = "gcNominas").Descendants.Where(Function(e) e.Name.LocalName = "GridColumn").
                ToDictionary(Function(e) CStr(e.Attribute(x + "Name")))
            Dim c As New NOMINATRABAJADORCABECERA With {.DIASENFERMOS = 3D, .DIASPERMISOSSINRETRIBUIR = 2D, .PRORRATAPRODUCTIVIDAD = 40D,
                .MUTUA = New ENUMERACIONES With {.DESCRIPCION = "MUTUA"},
                .PERSONAS = New PERSONAS With {.APELLIDOS = "ALFA", .NOMBRE = "ANA", .NIF = "12345678Z", .NOMBREPARTIDOPOLITICOACTUAL = "GRUPO", .PERTENECEAMESA = True,
                                               .FECHAALTA = #1/2/2020#, .FECHABAJA = #3/4/2024#, .TIPOPERSONALDESCRIPCION = "FUNCIONARIO"}}
            Dim valor = Function(ruta As String) ruta.Replace("Row.", "").Split("."c).Aggregate(CObj(c), Function(o, p) If(o Is Nothing, Nothing, o.GetType.GetProperty(p)?.GetValue(o)))

            Dim nombre = columnas("Nombre").Descendants.Where(Function(e) e.Name.LocalName = "Binding").Select(Function(e) valor(CStr(e.Attribute("Path")))).ToArray
            Assert.Equal("ALFA, ANA", String.Format("{0}, {1}", nombre))
            For Each esperado In New Object()() {({"NIF", "12345678Z"}), ({"NombrePartidoActual", "GRUPO"}), ({"PerteneceAMesa", True}), ({"FechaAlta", #1/2/2020#}),
                                                 ({"FechaBaja", #3/4/2024#}), ({"TipoPersona", "FUNCIONARIO"}), ({"DiasEnfermos", 3D}), ({"DiasPermisosSinRetribuir", 2D}),
                                                 ({"ProrrataProductividad", 40D}), ({"Mutua", "MUTUA"})}
                Assert.Equal(esperado(1), valor(CStr(columnas(CStr(esperado(0))).Attribute("FieldName"))))
            Next
        End Sub

        ' The CM quota of a worker of the monthly payroll differs from the closing payroll's. A: the band-500 bases differ
        ' (no sick leave); B: a sick-leave period (the seeded TIPPERTRAM.ENF) in the closing payroll; C: not in the closing
        ' payroll; D: as A, a deputy in temporary allowance. A and B get the RESS incidence of closing - monthly; C and D none.
        ' The persons' type and group are written by id, as the person file writes them, and their descriptions read back.
        <Fact>
        Public Sub RegularizacionPorBase500ConBajaYSinNominaDeCierre()
            Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                Dim concepto = Function(Nombre As String) If(bd.CONCEPTOSGENERALES.FirstOrDefault(Function(y) y.NOMBRE = Nombre), NominasTrabajosTests.Concepto(bd, Nombre))
                Dim ress = concepto("RESS") : concepto("PREECOITACOM") : concepto("PREPORDIRREENIT")
                Dim cm = NominasTrabajosTests.Concepto(bd, "CUOTA PRUEBA", "CM")
                Dim origen = NominasTests.Nomina(bd, "TIPONOM.N", 8), cierre = NominasTests.Nomina(bd, "TIPONOM.S", 8), destino = NominasTests.Nomina(bd, "TIPONOM.N", 9)
                Dim t500 = bd.TIPOSTRAMOS.First(Function(y) y.CODIGO = "500")
                Dim tipo = Function(Codigo As String) bd.ENUMERACIONES.First(Function(y) y.CODIGO = Codigo)
                Dim cabecera = Function(n As NOMINAS, p As PERSONAS, Cuota As Decimal, Periodo As String, Base500 As Decimal)
                                   Dim cab = NominasTrabajosTests.Cabecera(n, p, 1000D, NominasTrabajosTests.Linea(cm, 0, Cuota))
                                   cab.TOTALSEGURIDADSOCIAL = Cuota
                                   Dim pe As New PERIODOSSILTRA With {.FECHAINICIO = New Date(2099, 8, 1), .FECHAFIN = New Date(2099, 8, 31), .TIPOPERIODOSTRAMOS = tipo(Periodo)}
                                   pe.TRAMOSSILTRA.Add(New TRAMOSSILTRA With {.IDTIPOTRAMO = t500.IDTIPOTRAMOS, .TIPOSTRAMOS = t500, .IMPORTE = Base500})
                                   cab.PERIODOSSILTRA.Add(pe)
                                   Return cab
                               End Function
                Dim a = NominasTrabajosTests.Persona(bd, "A"), b = NominasTrabajosTests.Persona(bd, "B"), c = NominasTrabajosTests.Persona(bd, "C")
                Dim d = NominasTrabajosTests.Persona(bd, "D", "TIPPER.DIPASIG")
                For Each p In {a, b, c, d}
                    p.IDMUTUA = tipo("MUT.SS").IDENUMERACION
                    cabecera(origen, p, 95.25D, "TIPPERTRAM.ACTI", 1000D)
                Next
                cabecera(cierre, a, 80D, "TIPPERTRAM.ACTI", 900D)
                cabecera(cierre, b, 80D, "TIPPERTRAM.ENF", 1000D)
                cabecera(cierre, d, 80D, "TIPPERTRAM.ACTI", 900D)
                bd.DetectChanges() : bd.SaveChanges()
                Assert.Equal({"FUNCIONARIOS", "A1", "ASIGNACION TEMPORAL"}, {a.TIPOPERSONALDESCRIPCION, a.GRUPOFUNCIONARIODESCRIPCION, d.TIPOPERSONALDESCRIPCION})
                Dim cadena = ""

                Dim l = AccionesNominas.RegularizaNomina(bd, origen.IDNOMINAS, destino.IDNOMINAS, cadena)

                Assert.Equal({a.IDPERSONA, b.IDPERSONA}, l.Select(Function(y) y.PERSONAS.IDPERSONA).OrderBy(Function(y) y))
                Assert.All(l, Sub(i)
                                  Assert.Equal(-15.25D, i.IMPORTE)
                                  Assert.Same(ress, i.CONCEPTOSGENERALES)
                                  Assert.Equal({destino.FECHAINICIO, destino.FECHAFIN}, {i.FECHAINICIO, i.FECHAFIN})   ' the engine takes it by these
                              End Sub)
                tx.Rollback()
            End Using
        End Sub

        ' The export of the file type GESTION ECONOMICA (combo value 0) writes the economic-management records of the
        ' payroll's payslips of the chosen staff (PERSONAL = 1: not the senior post); without a staff choice, all of them.
        <Fact>
        Public Sub ExportarGestionEconomicaEscribeLosRegistrosDelColectivo()
            Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                Dim n = NominasTests.Nomina(bd, "TIPONOM.N", 3)
                Dim sueldo = NominasTrabajosTests.Concepto(bd, "SUELDO EXPORTAR")
                Dim linea = Function(Importe As Decimal)
                                Dim li = NominasTrabajosTests.Linea(sueldo, Importe)
                                li.APLICACIONPRESUPUESTARIA = "01.01.121.00.12000"
                                Return li
                            End Function
                NominasTrabajosTests.Cabecera(n, NominasTrabajosTests.Persona(bd, "FUNCIONARIO"), 1111.11D, linea(1111.11D)).ENUMERACIONES3 = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.FUNCIONARIO")
                NominasTrabajosTests.Cabecera(n, NominasTrabajosTests.Persona(bd, "ALTO CARGO"), 2222.22D, linea(2222.22D)).ENUMERACIONES3 = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.ALTOCARGO")
                bd.DetectChanges() : bd.SaveChanges()
                Dim f = Path.GetTempFileName()
                Dim texto = Function(TipoPersona As Object)
                                FicheroGestionEconomica.ExportaFichero(bd, n, 0, TipoPersona, f)
                                Return File.ReadAllText(f, Encoding.GetEncoding("ISO-8859-1"))
                            End Function

                Dim personal = texto(1)
                Assert.Contains("00111111", personal) : Assert.DoesNotContain("00222222", personal)
                Assert.Contains("00222222", texto(Nothing))
                File.Delete(f)
                tx.Rollback()
            End Using
        End Sub

    End Class

End Namespace
