Imports System.IO
Imports System.Linq
Imports bdParlamento
Imports GestionParlamento.Calculos
Imports Xunit

' Payroll and IRPF engines on MariaDB rows made here (names unique per run).
Public Class CalculosTests

    ''' <summary>
    ''' Eight hex characters of a new GUID, fixed for the whole run and shared by every test in the
    ''' class. Appending it to names, NIFs and descriptions keeps this run's rows apart from rows
    ''' left by earlier runs. It also means that Concepto("SUELDO " &amp; Sufijo) returns the same
    ''' row in every test of the run.
    ''' </summary>
    Private Shared ReadOnly Sufijo As String = Guid.NewGuid.ToString("N").Substring(0, 8)

    ' Under Mono (no WPF) the first class implementing IVentanaProgreso to be laid out fails on the
    ' WPF type in the interface's signatures and the later ones load; this class takes that failure.
    Private Class Sacrificio
        Implements zendaVex.IVentanaProgreso
        Private Property VentanaProgreso As zendaVex.VentanaProgreso Implements zendaVex.IVentanaProgreso.VentanaProgreso
        Private Property ex As Exception Implements zendaVex.IVentanaProgreso.ex
        ''' <summary>
        ''' The members do nothing and return False, because the class is never instantiated; the
        ''' shared constructor only inspects its type.
        ''' </summary>
        Private Function Iniciar() As Boolean Implements zendaVex.IVentanaProgreso.Iniciar
            Return False
        End Function
        Private Function Cancelar() As Boolean Implements zendaVex.IVentanaProgreso.Cancelar
            Return False
        End Function
        Private Sub IniciarTareas(Worker As ComponentModel.BackgroundWorker) Implements zendaVex.IVentanaProgreso.IniciarTareas
        End Sub
    End Class

    ''' <summary>
    ''' Runs once, before the class is first used, so the failing layout happens before any test
    ''' touches the interface. Only TypeLoadException is swallowed: any other exception still
    ''' propagates. Where the type loads normally, the returned methods are simply discarded.
    ''' </summary>
    Shared Sub New()
        Try
            GetType(Sacrificio).GetMethods()
        Catch ex As TypeLoadException
        End Try
    End Sub

    ''' <summary>
    ''' Each call opens a fresh context on the configured connection string with logging off, and
    ''' callers dispose it. Tests close the seeding context and open a new one to read results, so
    ''' they see what the engine wrote rather than entities cached from seeding.
    ''' </summary>
    Friend Shared Function Conexion() As parlamentoEntities
        Return bdParlamento.Utilidades.NuevaConexion(bdParlamento.Utilidades.ObtieneCBD(), NivelLogs.NINGUNO, "", "")
    End Function

    ''' <summary>
    ''' Gets or creates the enumeration by code. When it creates one, it saves at once so that
    ''' IDENUMERACION is assigned before callers copy it into foreign keys. These codes carry no
    ''' suffix, so the rows are shared across runs and tests. If several rows share a code, the
    ''' first match is used.
    ''' </summary>
    Friend Shared Function Enumeracion(bd As parlamentoEntities, codigo As String) As ENUMERACIONES
        Dim e = bd.ENUMERACIONES.FirstOrDefault(Function(x) x.CODIGO = codigo)
        If e Is Nothing Then
            e = New ENUMERACIONES With {.CODIGO = codigo, .DESCRIPCION = codigo, .ACTIVO = True}
            bd.ENUMERACIONES.AddObject(e)
            bd.SaveChanges()
        End If
        Return e
    End Function

    Friend Shared Function Concepto(bd As parlamentoEntities, nombre As String) As CONCEPTOSGENERALES
        Dim c = bd.CONCEPTOSGENERALES.FirstOrDefault(Function(x) x.NOMBRE = nombre)
        If c Is Nothing Then
            ' The defaults apply only when the concept is created; an existing row is returned
            ' untouched, which is why a test can later change its budget fields and save them.
            c = New CONCEPTOSGENERALES With {.NOMBRE = nombre, .DESCRIPCION = nombre, .RETRIBUCIONES = True, .COTIZAIRPF = True, .COTIZASEGURIDADSOCIAL = True,
                                             .CONCEPTOAPLICACIONPRESUPUESTARIA = "1", .APLICACIONPRESUPUESTARIAFUNCIONARIOA1 = "12000", .ORDEN = 1, .PERTENECENOMINA = True}
            bd.CONCEPTOSGENERALES.AddObject(c)
            ' The first save assigns the identity IDCONCEPTOSGENERALES. It is then copied into
            ' IDCONCEPTOGENERAL, and that change needs the second save.
            bd.SaveChanges()
            c.IDCONCEPTOGENERAL = c.IDCONCEPTOSGENERALES
            bd.SaveChanges()
        End If
        Return c
    End Function

    ''' <summary>What the engine reads by code or id before it generates: the ACTI period type, the two IT
    ''' concepts, and the band types it names by id (as liquidaciones does).</summary>
    Private Shared Sub TiposTramoYConceptosDelMotor(bd As parlamentoEntities)
        Enumeracion(bd, "TIPPERTRAM.ACTI")
        Concepto(bd, "PREECOITACOM") : Concepto(bd, "PREPORDIRREENIT")
        ' The engine looks these band types up by id rather than by code, so they are inserted
        ' with explicit ids through raw SQL. The codes come from the id: 1 → "01", 10 → "10". The
        ' Any check makes repeated calls and repeated runs harmless.
        For Each id In {1, 10, 11}
            If Not bd.TIPOSTRAMOS.Any(Function(x) x.IDTIPOTRAMOS = id) Then bd.ExecuteStoreCommand("INSERT INTO TIPOSTRAMOS (IDTIPOTRAMOS, CODIGO, COTIZACIONTRABAJADORDYFP, COTIZATRABAJADORCC, MODIFICABLE, RESTAENACUMULADO) VALUES ({0}, {1}, 0, 0, 0, 0)", id, id.ToString("00"))
        Next
    End Sub

    ''' <summary>The person's payslip of the payroll, generated (one) and read back through bd.</summary>
    Private Shared Function Generada(bd As parlamentoEntities, idNomina As Integer, idPersona As Integer) As NOMINATRABAJADORCABECERA
        Assert.Single(AltasEIncidenciasTests.Genera(idNomina, idPersona))
        ' Single throws if there is no header for the person and payroll, or more than one, so
        ' regeneration must replace the existing header rather than add a second.
        Return bd.NOMINATRABAJADORCABECERA.Single(Function(x) x.IDPERSONA = idPersona AndAlso x.IDNOMINA = idNomina)
    End Function

    ''' <summary>A civil servant with a job post paying the given monthly and extra-pay amounts.</summary>
    Friend Shared Function Persona(bd As parlamentoEntities, nombre As String, mensual As Decimal, extra As Decimal) As PERSONAS
        ' Nothing is saved here. The person, contract, IRPF situation and post are only attached
        ' to bd, so the caller must call SaveChanges before reading IDPERSONA.
        Dim sueldo = Concepto(bd, "SUELDO " & Sufijo)
        Dim p As New PERSONAS With {.NOMBRE = nombre, .APELLIDOS = "PRUEBA " & Sufijo, .NIF = "T" & Sufijo, .FECHAALTA = #1/1/2020#, .FECHANACIMIENTO = #5/1/1980#,
                                    .IDTIPO = Enumeracion(bd, "TIPPER.FUNCIONARIO").IDENUMERACION}
        ' The 4.7% worker share of common contingencies drives every expected Social Security
        ' figure below, e.g. 4.70% of 1700 = 79.90.
        p.CONTRATOS = New CONTRATOS With {.DESCRIPCION = "C " & Sufijo, .CONTINGENCIASCOMUNESPORCENTAJETRABAJADOR = 4.7D}
        ' The applied and the calculated rate both start at 15%, which is the withholding the
        ' payroll tests expect.
        p.SITUACIONACTUALIRPF = New SITUACIONACTUALIRPF With {.TIPODERETENCIONAAPLICAR = 15D, .TIPODERETENCIONCALCULADO = 15D}
        ' The post takes the person's type id, which was already resolved from TIPPER.FUNCIONARIO
        ' on the line above.
        Dim puesto As New PUESTOSTRABAJO With {.FECHAINICIO = #1/1/2020#, .GRUPOTARIFA = 1, .EPIGRAFE = "A", .IDTIPO = p.IDTIPO,
                                               .CENTROCOSTES = New CENTROCOSTES With {.IMPUTACION = "S"},
                                               .TIPOSPUESTOSTRABAJO = New TIPOSPUESTOSTRABAJO With {.DESCRIPCION = "TIPO " & Sufijo}}
        puesto.CONCEPTOSPUESTOSDETRABAJO.Add(New CONCEPTOSPUESTOSDETRABAJO With {.IDCONCEPTOGENERAL = sueldo.IDCONCEPTOSGENERALES, .DESCRIPCION = "SUELDO BASE", .IMPORTE = mensual})
        ' An extra-pay line is added only for a non-zero amount and is flagged EXTRA. It uses the
        ' same salary concept as the monthly line, so the two lines differ only in the flag, the
        ' description and the amount.
        If extra <> 0 Then puesto.CONCEPTOSPUESTOSDETRABAJO.Add(New CONCEPTOSPUESTOSDETRABAJO With {.IDCONCEPTOGENERAL = sueldo.IDCONCEPTOSGENERALES, .DESCRIPCION = "PAGA EXTRA", .IMPORTE = extra, .EXTRA = True})
        p.PUESTOSTRABAJO.Add(puesto)
        bd.PERSONAS.AddObject(p)
        Return p
    End Function

    <Fact>
    Public Sub NominaConPuestoIncidenciaYBajaDaTotalesLineasYPeriodosSiltra()
        Dim idPersona, idNomina As Integer
        Using bd = Conexion()
            For Each codigo In {"TIPPERTRAM.ACTI", "TIPPERTRAM.ENF", "TIPENF.EC", "TIPONOM.N"}
                Enumeracion(bd, codigo)
            Next
            TiposTramoYConceptosDelMotor(bd)
            Dim gratificacion = Concepto(bd, "GRATIFICACION " & Sufijo)
            ' June 2026 has 30 days, the divisor used in every pro-rated figure of this test.
            Dim nomina As New bdParlamento.NOMINAS With {.AÑO = 2026, .MES = 6, .FECHAINICIO = #6/1/2026#, .FECHAFIN = #6/30/2026#, .DESCRIPCION = "JUNIO " & Sufijo,
                                            .IDTIPO = Enumeracion(bd, "TIPONOM.N").IDENUMERACION}
            bd.NOMINAS.AddObject(nomina)
            Dim p = Persona(bd, "NOMINA", 1500D, 0D)
            ' The incidence spans the whole month, so it is pro-rated like salary: 200 / 30 × 20 =
            ' 133.33 for the days at work.
            p.INCIDENCIAS.Add(New INCIDENCIAS With {.NOMINAS = nomina, .FECHAINICIO = #6/1/2026#, .FECHAFIN = #6/30/2026#, .IDCONCEPTOSGENERALES = gratificacion.IDCONCEPTOSGENERALES,
                                                    .CANTIDAD = 1D, .IMPORTE = 200D, .COTIZASEGURIDADSOCIAL = True, .IRPFFICHA = True, .TEXTO = ""})
            ' Days 11 to 20 inclusive, i.e. 10 sick days, which splits the month into three SILTRA
            ' periods.
            p.ENFERMEDADES.Add(New bdParlamento.ENFERMEDADES With {.FECHAINICIO = #6/11/2026#, .FECHAFIN = #6/20/2026#, .TIPOENFERMEDADESID = Enumeracion(bd, "TIPENF.EC").IDENUMERACION})
            bd.SaveChanges()
            ' The ids are read only after SaveChanges has assigned them. The context is then
            ' disposed, so the engine works on its own connection.
            idPersona = p.IDPERSONA : idNomina = nomina.IDNOMINAS
        End Using

        ' Generated twice: the second run replaces the first payslip.
        For i = 1 To 2
            ' Assert.Single requires exactly one result from each run, including the second one
            ' that replaces the first payslip.
            Assert.Single(GestionParlamento.Calculos.Nominas.GenerarNominas(Nothing, idNomina, New List(Of Integer) From {idPersona}, bdParlamento.Utilidades.ObtieneCBD(), True, True, False))
        Next

        Using bd = Conexion()
            Dim nc = bd.NOMINATRABAJADORCABECERA.Single(Function(x) x.IDPERSONA = idPersona AndAlso x.IDNOMINA = idNomina)
            ' Each line becomes "description=net" with two decimals in the invariant culture, so
            ' the expected strings do not depend on the machine's locale. Deductions show as
            ' negatives.
            Dim lineas = nc.NOMINATRABAJADORLINEA.OrderBy(Function(x) x.DESCRIPCIONCONCEPTO).Select(Function(x) x.DESCRIPCIONCONCEPTO.Trim & "=" & (x.TOTALRETRIBUCIONES - x.TOTALDEDUCCIONES).Value.ToString("0.00", Globalization.CultureInfo.InvariantCulture)).ToList
            ' The 20 days at work keep 1000 of salary and 133.33 of incidence; the 10 sick days go to the IT
            ' complement (566.67, with no subsidy base in the leave's first days).
            Assert.Equal({"COTIZACION SEGURIDAD SOCIAL=-79.90", "GRATIFICACION " & Sufijo & "=133.33", "IRPF 15%=-255.00", "PRESTACIONES ECONÓMICAS POR IT A COMPENSAR=566.67", "SUELDO BASE=1000.00"}, lineas)
            ' 1500 of salary + 200 of incidence; 4.70% of 1700 and 15% IRPF of 1700 withheld.
            Assert.Equal(1700D, nc.TOTALDEVENGADO)
            Assert.Equal(79.9D, nc.TOTALSEGURIDADSOCIAL)
            Assert.Equal(255D, nc.TOTALIRPF)
            ' 79.90 of Social Security plus 255.00 of IRPF.
            Assert.Equal(334.9D, nc.TOTALDEDUCCIONES.Value)
            ' 1700 accrued less 334.90 deducted.
            Assert.Equal(1365.1D, nc.TOTALLIQUIDO.Value)
            Assert.Equal(1700D, nc.TOTALSEGURIDADSOCIALCONCEPTO.Value)
            Assert.Equal(10D, nc.DIASENFERMOS.Value)
            ' 20 effective days plus 10 sick days cover June's 30 days.
            Assert.Equal(20D, nc.DIASEFECTIVOS.Value)
            ' Days 1-10 and 21-30 at work, 11-20 on sick leave; each base is 1700 / 30 × 10.
            Dim periodos = nc.PERIODOSSILTRA.OrderBy(Function(x) x.FECHAINICIO).ToList
            Assert.Equal({"TIPPERTRAM.ACTI", "TIPPERTRAM.ENF", "TIPPERTRAM.ACTI"}, periodos.Select(Function(x) x.TIPOPERIODOSTRAMOS.CODIGO))
            Assert.Equal({10D, 10D, 10D}, periodos.Select(Function(x) x.DIAS.Value))
            Assert.Equal(#6/11/2026#, periodos(1).FECHAINICIO.Value)
            ' Band type 1 is one of the ids seeded by TiposTramoYConceptosDelMotor; each period
            ' must have one, or First throws.
            Assert.All(periodos, Sub(x) Assert.Equal(566.67D, x.TRAMOSSILTRA.First(Function(t) t.IDTIPOTRAMO = 1).IMPORTE.Value))
            ' Only the sick-leave period, the second one by start date, is checked for IRPF.
            Assert.Equal(340D, periodos(1).IMPORTEIRPF.Value)
        End Using
    End Sub

    ' Only the leaves, accidents, maternities, unpaid permits and reductions that reach into the month count: those that
    ' ended in an earlier month add no days and no SILTRA period, and a sick leave still open is paid.
    <Fact>
    Public Sub SoloCuentanLasBajasYReduccionesQueLleganAlMes()
        Dim idPersona, idNomina As Integer
        Using bd = Conexion()
            ' The accident, maternity and reduction period codes are seeded too, so the zero
            ' counts below cannot come from a missing enumeration.
            For Each codigo In {"TIPPERTRAM.ACTI", "TIPPERTRAM.ENF", "TIPPERTRAM.ACC", "TIPPERTRAM.MAT", "TIPPERTRAM.RJOR", "TIPENF.EC", "TIPENF.AT", "TIPONOM.N"}
                Enumeracion(bd, codigo)
            Next
            TiposTramoYConceptosDelMotor(bd)
            Dim nomina As New bdParlamento.NOMINAS With {.AÑO = 2026, .MES = 7, .FECHAINICIO = #7/1/2026#, .FECHAFIN = #7/31/2026#, .DESCRIPCION = "JULIO " & Sufijo,
                                            .IDTIPO = Enumeracion(bd, "TIPONOM.N").IDENUMERACION}
            bd.NOMINAS.AddObject(nomina)
            Dim p = Persona(bd, "PASADAS", 1500D, 0D)
            ' Maternity, the accident leave and the reduction all end in March at the latest,
            ' before the July payroll.
            p.MATERNIDADES.Add(New bdParlamento.MATERNIDADES With {.FECHAINICIO = #1/1/2026#, .FECHAFIN = #3/31/2026#, .PORCENTAJEREDUCCIONJORNADA = 100D})
            p.ENFERMEDADES.Add(New bdParlamento.ENFERMEDADES With {.FECHAINICIO = #1/1/2026#, .FECHAFIN = #1/31/2026#, .TIPOENFERMEDADESID = Enumeracion(bd, "TIPENF.AT").IDENUMERACION})
            ' No FECHAFIN, so the leave is still open. From 22 to 31 July it gives the 10 sick
            ' days asserted below.
            p.ENFERMEDADES.Add(New bdParlamento.ENFERMEDADES With {.FECHAINICIO = #7/22/2026#, .TIPOENFERMEDADESID = Enumeracion(bd, "TIPENF.EC").IDENUMERACION})
            p.REDUCCIONDEJORNADA.Add(New REDUCCIONDEJORNADA With {.FECHAINICIO = #1/1/2026#, .FECHAFIN = #3/31/2026#, .PORCENTAJEDEREDUCCION = 50D, .CENTROCOSTES = New CENTROCOSTES With {.IMPUTACION = "S"}})
            Dim enero As New bdParlamento.NOMINAS With {.AÑO = 2026, .MES = 1, .FECHAINICIO = #1/1/2026#, .FECHAFIN = #1/31/2026#, .DESCRIPCION = "ENERO " & Sufijo, .IDTIPO = nomina.IDTIPO}
            bd.NOMINAS.AddObject(enero)
            ' January's payroll is saved first so its id exists for the permit's
            ' IDNOMINAAPLICACION and IDNOMINAORIGENDEDATOS.
            bd.SaveChanges()
            p.PERMISOSSINRETRIBUCION.Add(New PERMISOSSINRETRIBUCION With {.FECHAINICIO = #1/12/2026#, .FECHAFIN = #1/16/2026#, .IDNOMINAAPLICACION = enero.IDNOMINAS, .IDNOMINAORIGENDEDATOS = enero.IDNOMINAS})
            bd.SaveChanges()
            idPersona = p.IDPERSONA : idNomina = nomina.IDNOMINAS
        End Using

        Using bd = Conexion()
            Dim nc = Generada(bd, idNomina, idPersona)
            Assert.Equal(0D, nc.DIASMATERNIDAD.Value)
            Assert.Equal(0D, nc.DIASACCIDENTES.Value)
            Assert.Equal(0D, nc.DIASPERMISOSSINRETRIBUIR.Value)
            ' 22 July to 31 July inclusive is 10 days.
            Assert.Equal(10D, nc.DIASENFERMOS.Value)
            ' At work from the 1st to the 21st, on sick leave from the 22nd.
            Dim periodos = nc.PERIODOSSILTRA.OrderBy(Function(x) x.FECHAINICIO).ToList
            Assert.Equal({"TIPPERTRAM.ACTI", "TIPPERTRAM.ENF"}, periodos.Select(Function(x) x.TIPOPERIODOSTRAMOS.CODIGO))
            Assert.Equal({#7/1/2026#, #7/22/2026#}, periodos.Select(Function(x) x.FECHAINICIO.Value))
        End Using
    End Sub

    ' The June extra pay counts only the reductions, unpaid permits, departures and strikes of December to May:
    ' a reduction from 16 June, a permit in July, a parliamentary post left in 2019 and a 2024 strike take
    ' nothing off, and it is paid once though June has two stretches. Half time from January to March and 5
    ' permit days at that half leave (90 × 50 + 92 × 100 - 5 × 50) / 182 / 100 of the 1000, less the 7 hours
    ' (one day, 1 / 182) of the March strike.
    <Fact>
    Public Sub LaPagaExtraSoloCuentaReduccionesPermisosSalidasYHuelgasDelSemestre()
        Dim idPersona, idNomina As Integer
        Using bd = Conexion()
            TiposTramoYConceptosDelMotor(bd)
            ' FECHAFIN is the day before the first of the next month, e.g. m = 2 gives 28 Feb
            ' 2026; m + 1 never exceeds 8, so the Date stays valid. Only June is flagged
            ' PAGAEXTRA.
            Dim nominas = {2, 6, 7}.Select(Function(m) New bdParlamento.NOMINAS With {.AÑO = 2026, .MES = m, .FECHAINICIO = New Date(2026, m, 1), .FECHAFIN = New Date(2026, m + 1, 1).AddDays(-1),
                                                .DESCRIPCION = "EXTRA " & m & " " & Sufijo, .IDTIPO = Enumeracion(bd, "TIPONOM.N").IDENUMERACION, .PAGAEXTRA = (m = 6)}).ToList
            nominas.ForEach(Sub(n) bd.NOMINAS.AddObject(n))
            Dim p = Persona(bd, "PAGA EXTRA", 1500D, 1000D)
            ' This save assigns the payroll ids before the permits below reference them.
            bd.SaveChanges()
            For Each r In {(#1/1/2026#, #3/31/2026#), (#6/16/2026#, #8/31/2026#)}
                p.REDUCCIONDEJORNADA.Add(New REDUCCIONDEJORNADA With {.FECHAINICIO = r.Item1, .FECHAFIN = r.Item2, .PORCENTAJEDEREDUCCION = 0.5D, .CENTROCOSTES = New CENTROCOSTES With {.IMPUTACION = "S"}})
            Next
            ' Each permit is tied to the payroll of its own month: February's falls in the
            ' semester, July's does not.
            For Each r In {(#2/2/2026#, #2/6/2026#, nominas(0)), (#7/6/2026#, #7/10/2026#, nominas(2))}
                p.PERMISOSSINRETRIBUCION.Add(New PERMISOSSINRETRIBUCION With {.FECHAINICIO = r.Item1, .FECHAFIN = r.Item2, .IDNOMINAAPLICACION = r.Item3.IDNOMINAS, .IDNOMINAORIGENDEDATOS = r.Item3.IDNOMINAS})
            Next
            ' Both the post and its parliamentary post ended in 2019, long before the December–May
            ' window.
            p.PUESTOSTRABAJO.Add(New PUESTOSTRABAJO With {.FECHAINICIO = #1/1/2018#, .FECHAFIN = #6/30/2019#, .CENTROCOSTES = New CENTROCOSTES With {.IMPUTACION = "S"}, .CARGOSPARLAMENTARIOS = New CARGOSPARLAMENTARIOS With {.FECHABAJA = #6/30/2019#}})
            ' The first strike has no hours and spans the whole semester; the 2024 strike has 2
            ' hours; the March 2026 strike has 7.
            For Each h In {(#12/1/2025#, #5/31/2026#, CType(Nothing, Decimal?)), (#3/10/2024#, #3/10/2024#, 2D), (#3/10/2026#, #3/10/2026#, 7D)}
                p.HUELGAS.Add(New HUELGAS With {.FECHAINICIO = h.Item1, .FECHAFIN = h.Item2, .HORAS = h.Item3})
            Next
            bd.SaveChanges()
            idPersona = p.IDPERSONA : idNomina = nominas(1).IDNOMINAS
        End Using

        Using bd = Conexion()
            Dim nc = Generada(bd, idNomina, idPersona)
            ' June's 750 + 375 (half time from the 16th) and the extra pay.
            Assert.Equal(1125D + 733.52D, nc.TOTALDEVENGADO)
        End Using
    End Sub

    ' A concept paid under two budget applications is summed per application: each group's summary line
    ' carries only its own lines, so nothing is paid twice.
    <Fact>
    Public Sub UnConceptoEnDosAplicacionesSeSumaPorAplicacion()
        Dim idPersona, idNomina As Integer
        Using bd = Conexion()
            TiposTramoYConceptosDelMotor(bd)
            Dim nomina As New bdParlamento.NOMINAS With {.AÑO = 2026, .MES = 6, .FECHAINICIO = #6/1/2026#, .FECHAFIN = #6/30/2026#, .DESCRIPCION = "AGRUPA " & Sufijo,
                                            .IDTIPO = Enumeracion(bd, "TIPONOM.N").IDENUMERACION}
            bd.NOMINAS.AddObject(nomina)
            Dim p = Persona(bd, "AGRUPA", 1000D, 0D)
            Dim sueldo = Concepto(bd, "SUELDO " & Sufijo)
            Dim puesto = p.PUESTOSTRABAJO.First
            puesto.CONCEPTOSPUESTOSDETRABAJO.Add(New CONCEPTOSPUESTOSDETRABAJO With {.IDCONCEPTOGENERAL = sueldo.IDCONCEPTOSGENERALES, .DESCRIPCION = "COMPLEMENTO", .IMPORTE = 500D})
            puesto.CONCEPTOSPUESTOSDETRABAJO.Add(New CONCEPTOSPUESTOSDETRABAJO With {.IDCONCEPTOGENERAL = sueldo.IDCONCEPTOSGENERALES, .DESCRIPCION = "OTRA APLICACION", .IMPORTE = 300D,
                                                                                    .CONCEPTOAPLPRES = "01", .APLICACIONPRESUPUESTARIA = "99999"})
            bd.SaveChanges()
            idPersona = p.IDPERSONA : idNomina = nomina.IDNOMINAS
        End Using

        Using bd = Conexion()
            Dim nc = Generada(bd, idNomina, idPersona)
            ' 1000 + 500 + 300, each counted once. If one group's summary line also carried the
            ' other group's lines, the total would be higher.
            Assert.Equal(1800D, nc.TOTALDEVENGADO)
        End Using
    End Sub

    ' The economic-management file of a payroll the engine computed: the contribution and IRPF lines carry the
    ' budget applications of the seeded CSS and IRPF concepts (kept by the staff) into their deduction records.
    <Fact>
    Public Sub ElFicheroDeGestionEconomicaDeUnaNominaCalculadaLlevaSusDeducciones()
        Dim idPersona, idNomina As Integer
        Using bd = Conexion()
            TiposTramoYConceptosDelMotor(bd)
            For Each c In {Concepto(bd, "SUELDO " & Sufijo), Concepto(bd, "CSS"), Concepto(bd, "IRPF")}
                ' The CSS and IRPF concepts carry no suffix, so this change is saved into shared
                ' rows that later runs also read.
                c.CONCEPTOAPLICACIONPRESUPUESTARIA = "01.01" : c.APLICACIONPRESUPUESTARIAFUNCIONARIOA1 = If(c.NOMBRE = "CSS", "160.00", If(c.NOMBRE = "IRPF", "190.00", "121.00.12000"))
            Next
            Dim nomina As New bdParlamento.NOMINAS With {.AÑO = 2027, .MES = 3, .FECHAINICIO = #3/1/2027#, .FECHAFIN = #3/31/2027#, .DESCRIPCION = "MARZO " & Sufijo,
                                                         .IDTIPO = Enumeracion(bd, "TIPONOM.N").IDENUMERACION}
            bd.NOMINAS.AddObject(nomina)
            Dim p = Persona(bd, "GESTION ECONOMICA", 1500D, 0D)
            bd.SaveChanges()
            idPersona = p.IDPERSONA : idNomina = nomina.IDNOMINAS
        End Using
        ' The result is not checked here; the exported file below is what gets asserted.
        GestionParlamento.Calculos.Nominas.GenerarNominas(Nothing, idNomina, New List(Of Integer) From {idPersona}, bdParlamento.Utilidades.ObtieneCBD(), True, True, False)

        Dim f = Path.GetTempFileName()
        Using bd = Conexion()
            GestionParlamento.FicheroGestionEconomica.ExportaFichero(bd, bd.NOMINAS.First(Function(x) x.IDNOMINAS = idNomina), 0, Nothing, f)
        End Using
        ' The file is read as ISO-8859-1 and deleted before any assertion runs, so a failed
        ' assertion leaves no temp file behind.
        Dim l = File.ReadAllLines(f, Text.Encoding.GetEncoding("ISO-8859-1"))
        File.Delete(f)
        ' 4.70% and 15% of 1500: 70.50 and 225.00, in cents after the application without dots
        Dim deduccion = Function(Aplicacion As String, Centimos As String) "HAB1        R" & "".PadLeft(18) & "3     " & Aplicacion.PadRight(15) & Centimos
        ' "01.01" and "160.00" without dots give "010116000"; 70.50 is 7050 cents, zero-padded to
        ' 8 digits.
        Assert.Contains(l, Function(x) x.StartsWith(deduccion("010116000", "00007050")))
        ' "190.00" gives "19000"; 225.00 becomes "00022500".
        Assert.Contains(l, Function(x) x.StartsWith(deduccion("010119000", "00022500")))
    End Sub

    <Fact>
    Public Sub TipoDeRetencionConYSinHijos()
        Dim sinHijos, conHijos As Integer
        Using bd = Conexion()
            Dim a = Persona(bd, "IRPF SIN HIJOS", 2000D, 2000D)
            Dim b = Persona(bd, "IRPF CON HIJOS", 2000D, 2000D)
            ' The earlier calculation is dated yesterday in the current year. The child was born
            ' in June of last year, so it is under 3 whenever the test runs.
            Dim anterior As New HISTORICOIRPF With {.FECHACALCULO = Date.Today.AddDays(-1), .ANNO = Date.Today.Year}
            anterior.HIJOSHISTORICOIRPF.Add(New HIJOSHISTORICOIRPF With {.FECHANACIMIENTO = New Date(Date.Today.Year - 1, 6, 1), .ENTEROIRPF = True})
            b.HISTORICOIRPF.Add(anterior)
            bd.SaveChanges()
            sinHijos = a.IDPERSONA : conHijos = b.IDPERSONA
        End Using
        Dim fichero = Path.GetTempFileName()

        ' The results come back in the order of the ids passed in: index 0 is the childless person
        ' and index 1 the one with a child.
        Dim generados = IRPF.GenerarIRPFs(Nothing, New List(Of Integer) From {sinHijos, conHijos}, bdParlamento.Utilidades.ObtieneCBD(), fichero)

        ' 28000 a year (12 × 2000 + 2 extra pays), 1316 of contributions, 2000 of other expenses:
        ' base 24684. Quota = scale(24684) 5570.70 - scale(5550) 1054.50 = 4516.20 → 16.13%.
        ' A child under 3 counted whole adds 2400 + 2800 to the minimum: 3528.20 → 12.60%.
        Assert.Equal(16.13D, generados(0).TIPODERETENCIONCALCULADO.Value)
        ' The child lowers the quota by 988, i.e. 19% of 5200, and 3528.20 / 28000 = 12.60%.
        Assert.Equal(12.6D, generados(1).TIPODERETENCIONCALCULADO.Value)
        Using bd = Conexion()
            ' The computed rate is also stored as the rate to apply.
            Assert.Equal(16.13D, bd.PERSONAS.First(Function(x) x.IDPERSONA = sinHijos).SITUACIONACTUALIRPF.TIPODERETENCIONAAPLICAR.Value)
            ' The newest history row, by id, carries the child forward from the earlier
            ' calculation.
            Assert.Equal(1, bd.PERSONAS.First(Function(x) x.IDPERSONA = conHijos).HISTORICOIRPF.OrderByDescending(Function(x) x.IDHISTORICOIRPF).First.HIJOSHISTORICOIRPF.Count)
        End Using
        ' The XML written to the file shows the rate with two decimals.
        Assert.Contains("<TipoRetencionCalculado>12.60</TipoRetencionCalculado>", File.ReadAllText(fichero))
    End Sub

    <Fact>
    Public Sub CotizacionAdicionalDeSolidaridadPorEncimaYPorDebajoDelTope()
        Dim encima, debajo, idNomina As Integer
        Dim tope As ENUMERACIONES
        Dim topeAnterior As Decimal?
        Using bd = Conexion()
            Enumeracion(bd, "TIPONOM.N")
            TiposTramoYConceptosDelMotor(bd)
            For Each codigo In {"497", "498", "499"}
                ' Bands 497 to 499 are found by code, not id. New ones are saved together with the
                ' payroll below.
                If Not bd.TIPOSTRAMOS.Any(Function(x) x.CODIGO = codigo) Then bd.TIPOSTRAMOS.AddObject(New TIPOSTRAMOS With {.CODIGO = codigo, .DESCRIPCION = "SOLIDARIDAD " & codigo})
            Next
            Dim nomina As New bdParlamento.NOMINAS With {.AÑO = 2025, .MES = 6, .FECHAINICIO = #6/1/2025#, .FECHAFIN = #6/30/2025#, .DESCRIPCION = "JUNIO 2025 " & Sufijo,
                                                         .IDTIPO = Enumeracion(bd, "TIPONOM.N").IDENUMERACION}
            bd.NOMINAS.AddObject(nomina)
            Dim a = Persona(bd, "SOLIDARIDAD ENCIMA", 6000D, 0D)
            Dim b = Persona(bd, "SOLIDARIDAD DEBAJO", 1700D, 0D)
            tope = Enumeracion(bd, "NOM.TMXSS")
            ' The ceiling row is shared, so its old value is kept here and restored in the Finally
            ' block, even if generation throws.
            topeAnterior = tope.VALORNUMERICO1
            tope.VALORNUMERICO1 = 4909.5D
            bd.SaveChanges()
            encima = a.IDPERSONA : debajo = b.IDPERSONA : idNomina = nomina.IDNOMINAS
        End Using
        Try
            GestionParlamento.Calculos.Nominas.GenerarNominas(Nothing, idNomina, New List(Of Integer) From {encima, debajo}, bdParlamento.Utilidades.ObtieneCBD(), True, True, False)
        Finally
            Using bd = Conexion()
                ' Only tope's id is reused; the value is set again through the new context.
                bd.ENUMERACIONES.First(Function(x) x.IDENUMERACION = tope.IDENUMERACION).VALORNUMERICO1 = topeAnterior
                bd.SaveChanges()
            End Using
        End Try

        Using bd = Conexion()
            ' 6000 exceeds the 4909.50 ceiling by 1090.50: 490.95 (10% of the ceiling) in the first
            ' band at 0.77 + 0.15%, the other 599.55 in the second at 0.83 + 0.17%.
            Dim nc = bd.NOMINATRABAJADORCABECERA.Single(Function(x) x.IDPERSONA = encima AndAlso x.IDNOMINA = idNomina)
            ' Only the solidarity bands that carry a worker percentage, ordered by code.
            Dim tramos = nc.PERIODOSSILTRA.SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.PORCENTAJETRABAJADOR.HasValue AndAlso x.TIPOSTRAMOS.CODIGO.StartsWith("49")).OrderBy(Function(x) x.TIPOSTRAMOS.CODIGO).ToList
            ' 490.95 + 599.55 = 1090.50, the excess over the ceiling.
            Assert.Equal({490.95D, 599.55D}, tramos.Select(Function(x) x.IMPORTE.Value))
            ' 490.95 × 0.15% = 0.74 and 599.55 × 0.17% = 1.02, which together make the 1.76 below.
            Assert.Equal({0.74D, 1.02D}, tramos.Select(Function(x) x.IMPORTETRABAJADOR.Value))
            ' 490.95 × 0.77% = 3.78 and 599.55 × 0.83% = 4.98.
            Assert.Equal({3.78D, 4.98D}, tramos.Select(Function(x) x.IMPORTEEMPRESA.Value))
            Assert.Equal(0.15D, nc.CONCEPTO497PORCENTAJETRABAJADOR.Value)
            ' Common contingencies on the ceiling (4.70% of 4909.50) plus the worker's 1.76.
            Assert.Equal(232.51D, nc.TOTALSEGURIDADSOCIAL)
            Dim nd = bd.NOMINATRABAJADORCABECERA.Single(Function(x) x.IDPERSONA = debajo AndAlso x.IDNOMINA = idNomina)
            Assert.False(nd.PERIODOSSILTRA.SelectMany(Function(x) x.TRAMOSSILTRA).Any(Function(x) x.PORCENTAJETRABAJADOR.HasValue))
            ' 1700 is below the ceiling, so there are no solidarity bands and only 4.70% of 1700 =
            ' 79.90.
            Assert.Equal(79.9D, nd.TOTALSEGURIDADSOCIAL)
        End Using
    End Sub

End Class
