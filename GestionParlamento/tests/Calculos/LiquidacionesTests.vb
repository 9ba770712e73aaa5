Imports System.Linq
Imports bdParlamento
Imports GestionParlamento.Calculos
Imports Xunit

' Deputies' settlements and the payroll export's import of other retributions, on rows made here.
Public Class LiquidacionesTests

    ''' <summary>
    ''' Eight hex characters, drawn once per test run and shared by both tests. They are appended to
    ''' surnames, NIFs, concept names and descriptions so that rows left in the shared database by
    ''' earlier runs never match these queries. The space before the suffix lets Split(" "c)(0)
    ''' recover the bare concept word.
    ''' </summary>
    Private Shared ReadOnly Sufijo As String = Guid.NewGuid.ToString("N").Substring(0, 8)

    ' CalculosTests' class constructor takes the Mono failure of the first IVentanaProgreso class laid out.
    Shared Sub New()
        ' A class constructor runs at most once per application domain. Forcing it here makes it
        ' run before any test of this class, whatever order the tests run in.
        Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(GetType(CalculosTests).TypeHandle)
    End Sub

    Private Shared Function Conexion() As parlamentoEntities
        ' Each call opens a new context. Every Using block therefore reads back what was saved,
        ' not entities cached by an earlier block.
        Return bdParlamento.Utilidades.NuevaConexion(bdParlamento.Utilidades.ObtieneCBD(), NivelLogs.NINGUNO, "", "")
    End Function

    Private Shared Function Concepto(bd As parlamentoEntities, nombre As String) As CONCEPTOSGENERALES
        Dim c As New CONCEPTOSGENERALES With {.NOMBRE = nombre, .DESCRIPCION = nombre, .RETRIBUCIONES = True, .COTIZAIRPF = True, .ORDEN = 5, .PERTENECELIQUIDACIONES = True}
        bd.CONCEPTOSGENERALES.AddObject(c)
        ' The identity IDCONCEPTOSGENERALES exists only after this save. The copy into
        ' IDCONCEPTOGENERAL is persisted by the caller's next SaveChanges on the same context.
        bd.SaveChanges()
        c.IDCONCEPTOGENERAL = c.IDCONCEPTOSGENERALES   ' as the concepts screen saves a new one
        Return c
    End Function

    Private Shared Function Diputado(bd As parlamentoEntities, nombre As String, nomina As bdParlamento.NOMINAS, dieta As CONCEPTOSGENERALES) As PERSONAS
        ' The NIF is the name's first letter plus the suffix, so COMPENSA, RENUNCIA and ZCOMISION
        ' get distinct NIFs. The 150 km, the 150 stay and the 3.5 toll feed the expected lines of
        ' the first test.
        Dim p As New PERSONAS With {.NOMBRE = nombre, .APELLIDOS = "LIQ " & Sufijo, .NIF = nombre.Substring(0, 1) & Sufijo, .KILOMETROS = 150D, .ESTANCIAYMANUTENCION = 150D,
                                    .PEAJESAUTOPISTA = 3.5D, .SEGUROACCIDENTE = 300D, .NIVEL = 0, .IDTIPO = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.DIPUTADO").IDENUMERACION}
        ' The nomina reaches the database through this incidence's navigation property, since the
        ' first test never adds it to the context. Every deputy gets one settlement incidence of 1
        ' x 50.
        p.INCIDENCIAS.Add(New INCIDENCIAS With {.NOMINAS = nomina, .ESDELIQUIDACION = True, .CONCEPTOSGENERALES = dieta, .CANTIDAD = 1D, .IMPORTE = 50D, .IRPFFICHA = True, .TEXTO = ""})
        bd.PERSONAS.AddObject(p)
        ' Nothing is saved here; the caller saves once all three deputies are built.
        Return p
    End Function

    <Fact>
    Public Sub LaLiquidacionDeUnDiputadoPagaEstanciaKilometrosPeajesEIncidencias()
        Dim idNomina, idCompensa, idRenuncia, idComision As Integer
        ' Rates: KMS1 per km (and stay up to 100 km), KMS2 stay from 100 to 200 km (the deputy's own 150 prevails).
        Dim tarifas As New Dictionary(Of String, Decimal?)
        Using bd = Conexion()
            ' The old rates are kept in tarifas before they are overwritten. They are only
            ' persisted by the SaveChanges below, so a failure before it changes nothing.
            For Each t In {New With {.Codigo = "DIETAS.KMS1", .Valor = 0.26D}, New With {.Codigo = "DIETAS.KMS2", .Valor = 100D}}
                Dim tarifa = bd.ENUMERACIONES.First(Function(x) x.CODIGO = t.Codigo)
                tarifas(t.Codigo) = tarifa.VALORNUMERICO1
                tarifa.VALORNUMERICO1 = t.Valor
            Next
            Dim nomina As New bdParlamento.NOMINAS With {.AÑO = 2026, .MES = 6, .FECHAINICIO = #6/1/2026#, .FECHAFIN = #6/30/2026#, .DESCRIPCION = "LIQUIDACION " & Sufijo}
            Dim dieta = Concepto(bd, "DIETA " & Sufijo)
            Dim p = Diputado(bd, "COMPENSA", nomina, dieta)
            Dim renuncia = Diputado(bd, "RENUNCIA", nomina, dieta)
            renuncia.RENUNCIADIETA = True
            Dim comision = Diputado(bd, "ZCOMISION", nomina, dieta)
            ' The CA session type is what the final asserts expect to remove mileage and tolls.
            comision.TIPOSSESIONES.Add(New TIPOSSESIONES With {.IDTIPOSESION = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPSES.CA").IDENUMERACION})
            Dim pleno = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPSES.PL").IDENUMERACION
            ' Each pass builds a new SESIONES, so every deputy gets its own three sessions, nine
            ' in all. The 2nd and 3rd of June count as one trip and the 16th as another.
            For Each dia In {#6/2/2026 10:00#, #6/3/2026 10:00#, #6/16/2026 10:00#}
                For Each persona In {p, renuncia, comision}
                    persona.ASISTENCIASSESIONES.Add(New ASISTENCIASSESIONES With {.IDTIPOSESION = pleno, .SESIONES = New SESIONES With {.FECHAHORAINICIO = dia, .DESCRIPCION = "PLENO " & Sufijo}})
                Next
            Next
            bd.SaveChanges()
            idNomina = nomina.IDNOMINAS : idCompensa = p.IDPERSONA : idRenuncia = renuncia.IDPERSONA : idComision = comision.IDPERSONA
        End Using

        ' The Finally puts the rates back even when generation fails, and the result checks below
        ' only run after they are restored.
        Try
            ' Generated twice, as the screen does it (progress reported): the second run replaces the first.
            For i = 1 To 2
                Dim liq As New GestionParlamento.Calculos.liquidaciones(idNomina, New List(Of Integer) From {idCompensa, idRenuncia, idComision}, bdParlamento.Utilidades.ObtieneCBD(), True)
                liq.IniciarTareas(New ComponentModel.BackgroundWorker With {.WorkerReportsProgress = True})
                ' No captured exception after each run, and one result for each of the three
                ' deputies.
                Assert.Null(CType(liq, zendaVex.IVentanaProgreso).ex)
                Assert.Equal(3, liq.ResultadoCalculo.Count)
            Next
        Finally
            Using bd = Conexion()
                For Each t In tarifas
                    bd.ENUMERACIONES.First(Function(x) x.CODIGO = t.Key).VALORNUMERICO1 = t.Value
                Next
                bd.SaveChanges()
            End Using
        End Try

        Using bd = Conexion()
            ' Single fails if the second run left a second header beside the first, so this also
            ' checks the replacement.
            Dim nc = bd.NOMINATRABAJADORCABECERA.Single(Function(x) x.IDPERSONA = idCompensa AndAlso x.IDNOMINA = idNomina)
            ' Each line becomes "WORD=quantity x total". The invariant culture keeps '.' as the
            ' decimal mark, and "0.##" drops trailing zeros, so 600.00 km prints as 600.
            Dim lineas = nc.NOMINATRABAJADORLINEA.OrderBy(Function(x) x.ORDEN).Select(Function(x) x.DESCRIPCIONCONCEPTO.Split(" "c)(0) & "=" & x.CANTIDAD.ToString("0.##", Globalization.CultureInfo.InvariantCulture) & "x" & x.TOTALRETRIBUCIONES.ToString("0.00", Globalization.CultureInfo.InvariantCulture)).ToList
            ' Four weeks (Sundays of June 2026) of stay at the deputy's 150; 3 sessions in 2 trips = 4 legs of 150 km
            ' at the KMS1 rate and 4 tolls of 3.50; the settlement incidence of 50.
            Assert.Equal({"ESTANCIA=4x600.00", "KILOMETROS=600x156.00", "PEAJE=4x14.00", "DIETA=1x50.00"}, lineas)
            Assert.True(nc.ESLIQUIDACIONDIPUTADO)
            Assert.Equal(4, nc.NUMERODEDESPLAZAMIENTOS)
            Assert.Equal("   02/06   03/06   16/06", nc.SESIONES)
            ' 600 stay + 156 mileage (600 km x 0.26) + 14 tolls (4 x 3.50) + 50 incidence = 820.
            Assert.Equal(820D, nc.TOTALDEVENGADO)
            Assert.Equal(820D, nc.TOTALLIQUIDO.Value)
            ' Of the 820, only the 50 of the incidence is expected among the haberes.
            Assert.Equal(50D, nc.TOTALHABERES.Value)
            ' No contribution: no SILTRA periods, bases zero; the incidence is tied to the settlement.
            Assert.Empty(nc.PERIODOSSILTRA)
            Assert.Equal(0D, nc.BASESEGURIDADSOCIAL100X100.Value)
            ' The single incidence now points to this settlement's header.
            Assert.Equal(nc.IDNOMINATRABAJADOR, nc.PERSONAS.INCIDENCIAS.Single.IDNOMINACABECERA)

            ' A deputy who renounced the allowances gets only the settlement incidences.
            Dim r = bd.NOMINATRABAJADORCABECERA.Single(Function(x) x.IDPERSONA = idRenuncia AndAlso x.IDNOMINA = idNomina)
            Assert.True(r.ESLIQUIDACIONDIPUTADO)
            ' The whole line list is that one incidence; no stay, mileage or toll lines.
            Assert.Equal("DIETA " & Sufijo, r.NOMINATRABAJADORLINEA.Single.DESCRIPCIONCONCEPTO)
            Assert.Equal(50D, r.TOTALLIQUIDO.Value)

            ' A deputy with the CA session type is paid no mileage and no tolls.
            Dim ca = bd.NOMINATRABAJADORCABECERA.Single(Function(x) x.IDPERSONA = idComision AndAlso x.IDNOMINA = idNomina)
            ' The CA deputy keeps the stay line, and only mileage and tolls are dropped.
            Assert.Equal({"ESTANCIA", "DIETA"}, ca.NOMINATRABAJADORLINEA.OrderBy(Function(x) x.ORDEN).Select(Function(x) x.DESCRIPCIONCONCEPTO.Split(" "c)(0)))
        End Using
    End Sub

    <Fact>
    Public Sub LaExportacionDeLaNominaIncorporaLasOtrasRetribucionesDelMesComoIncidencias()
        Dim idNomina, idPersona, idConcepto As Integer
        Using bd = Conexion()
            ' The nomina is open and covers March 2041; only retributions of that year and month
            ' should be imported.
            Dim nomina As New bdParlamento.NOMINAS With {.AÑO = 2041, .MES = 3, .FECHAINICIO = #3/1/2041#, .FECHAFIN = #3/31/2041#, .DESCRIPCION = "MARZO " & Sufijo, .ABIERTA = True}
            bd.NOMINAS.AddObject(nomina)
            Dim comidas = Concepto(bd, "COMIDAS " & Sufijo)
            Dim p As New PERSONAS With {.NOMBRE = "OTRAS", .APELLIDOS = "RET " & Sufijo, .NIF = "O" & Sufijo}
            bd.PERSONAS.AddObject(p)
            bd.SaveChanges()
            ' Only the first row both falls in March and names an existing concept. The second has
            ' no concept of that name, and the third belongs to April.
            For Each o In {New OTRASRETRIBUCIONES With {.DESCRIPCION = "COMIDAS " & Sufijo, .IMPORTE = 80D, .AÑO = 2041, .MES = 3},
                           New OTRASRETRIBUCIONES With {.DESCRIPCION = "SIN CONCEPTO " & Sufijo, .IMPORTE = 30D, .AÑO = 2041, .MES = 3},
                           New OTRASRETRIBUCIONES With {.DESCRIPCION = "COMIDAS " & Sufijo, .IMPORTE = 90D, .AÑO = 2041, .MES = 4}}
                ' The person's identity is known only after the save above.
                o.IDPERSONA = p.IDPERSONA
                bd.OTRASRETRIBUCIONES.AddObject(o)
            Next
            bd.SaveChanges()
            idNomina = nomina.IDNOMINAS : idPersona = p.IDPERSONA : idConcepto = comidas.IDCONCEPTOSGENERALES
        End Using

        ' Exported twice: the second export brings nothing new.
        For i = 1 To 2
            ' Each export runs on its own new context, as two separate runs of the screen would.
            Using bd = Conexion()
                GrabacionFicheroNominas.Generar(bd, idNomina)
            End Using
        Next

        Using bd = Conexion()
            ' Single proves the second export added no duplicate, and that neither the unmatched
            ' nor the April retribution was imported.
            Dim i = bd.INCIDENCIAS.Where(Function(x) x.IDPERSONA = idPersona).ToList.Single
            Assert.Equal({idNomina, idConcepto}, {i.IDNOMINA.Value, i.IDCONCEPTOSGENERALES.Value})
            Assert.Equal({1D, 80D}, {i.CANTIDAD.Value, i.IMPORTE.Value})
            Assert.False(i.ESDELIQUIDACION)
            ' The incidence takes the nomina's start date.
            Assert.Equal(#3/1/2041#, i.FECHAINICIO.Value)
        End Using
    End Sub

End Class
