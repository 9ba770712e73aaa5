Imports bdParlamento
Imports GestionParlamento
Imports Xunit

Namespace PantallasNominas

    ' Payroll screens' job logic, each test inside a transaction that is rolled back.
    Public Class NominasTests

        ''' <summary>
        ''' Shared by the payroll and maintenance test classes. The connection is opened here so
        ''' that each caller can start its transaction with bd.Connection.BeginTransaction right
        ''' away. The caller owns the context and disposes it with Using.
        ''' </summary>
        Friend Shared Function Conexion() As parlamentoEntities
            Dim bd = Utilidades.NuevaConexion(Utilidades.ObtieneCBD(), NivelLogs.Normal)
            bd.Connection.Open()
            Return bd
        End Function

        ''' <summary>
        ''' Builds a payroll in 2099 for the given month and an ENUMERACIONES type code. First
        ''' throws if that code is not seeded. FECHAFIN is the day before the next month's first:
        ''' month 7 gives 1 Aug minus one day, which is 31 Jul, and month 2 gives 28 Feb because
        ''' 2099 is not a leap year. The payroll is only added to the context, so IDNOMINAS has no
        ''' value until the caller runs SaveChanges.
        ''' </summary>
        Friend Shared Function Nomina(bd As parlamentoEntities, Tipo As String, Mes As Integer) As NOMINAS
            Dim n As New NOMINAS With {.AÑO = 2099, .MES = Mes, .DESCRIPCION = "NOMINA " & Tipo & " " & Mes, .FECHAINICIO = New Date(2099, Mes, 1), .FECHAFIN = New Date(2099, Mes, 1).AddMonths(1).AddDays(-1),
                                       .IDTIPO = bd.ENUMERACIONES.First(Function(x) x.CODIGO = Tipo).IDENUMERACION}
            bd.NOMINAS.AddObject(n)
            Return n
        End Function

        ''' <summary>
        ''' Checks AcumulaNominas in two passes over a March payroll. The first pass covers c1
        ''' alone. It moves p's triennium date on by three years (2099-03-15 to 2102-03-15) and adds
        ''' one to each triennium counter (2 to 3, 5 to 6). It marks the March loan instalment as
        ''' amortised but not April's. The payroll is not yet marked accumulated. The second pass
        ''' covers both payslips. c1 is not counted again, and otra's May triennium date, outside
        ''' March, stays put. The payroll then takes the SITNOM.ACUMULADA situation.
        ''' </summary>
        <Fact>
        Public Sub AcumularMarcaNominasTrieniosYPrestamoYCierraLaNomina()
            Using bd = Conexion(), tx = bd.Connection.BeginTransaction()
                Dim grupo As New ENUMERACIONES With {.CODIGO = "GRUPOFUNCIONARIO.PRUEBA", .DESCRIPCION = "A1"}
                bd.ENUMERACIONES.AddObject(grupo)
                Dim n = Nomina(bd, "TIPONOM.S", 3)
                ' Saved first because p needs the group's generated IDENUMERACION.
                bd.SaveChanges()
                Dim p As New PERSONAS With {.NOMBRE = "TRIENIO", .IDGRUPOFUNCIONARIO = grupo.IDENUMERACION, .FECHACUMPLIMIENTOTRIENIO = New Date(2099, 3, 15), .TRIENIOSPARLAMENTOA1 = 2, .TRIENIOSPARLAMENTOA1A = 5}
                Dim otra As New PERSONAS With {.NOMBRE = "SIN TRIENIO", .FECHACUMPLIMIENTOTRIENIO = New Date(2099, 5, 1)}
                bd.PERSONAS.AddObject(p) : bd.PERSONAS.AddObject(otra)
                ' The loan and its two instalments are wired through navigation properties only,
                ' so they reach the database with p.
                Dim pr As New PRESTAMOS With {.PERSONAS = p}
                Dim cuota As New AMORTIZACIONESPRESTAMOS With {.AÑO = 2099, .MES = 3, .PRESTAMOS = pr}
                Dim siguiente As New AMORTIZACIONESPRESTAMOS With {.AÑO = 2099, .MES = 4, .PRESTAMOS = pr}
                pr.AMORTIZACIONESPRESTAMOS.Add(cuota) : pr.AMORTIZACIONESPRESTAMOS.Add(siguiente)
                p.PRESTAMOS.Add(pr)
                Dim c1 As New NOMINATRABAJADORCABECERA With {.IDNOMINA = n.IDNOMINAS, .NOMINAS = n, .PERSONAS = p}
                Dim c2 As New NOMINATRABAJADORCABECERA With {.IDNOMINA = n.IDNOMINAS, .NOMINAS = n, .PERSONAS = otra}
                bd.NOMINATRABAJADORCABECERA.AddObject(c1) : bd.NOMINATRABAJADORCABECERA.AddObject(c2)
                bd.DetectChanges()
                bd.SaveChanges()

                AccionesNominas.AcumulaNominas(bd, n, New List(Of NOMINATRABAJADORCABECERA) From {c1})
                Assert.True(c1.ACUMULADA)
                Assert.Equal(New Date(2102, 3, 15), p.FECHACUMPLIMIENTOTRIENIO.Value)
                Assert.Equal(3, p.TRIENIOSPARLAMENTOA1) : Assert.Equal(6, p.TRIENIOSPARLAMENTOA1A)
                Assert.True(cuota.AMORTIZADO) : Assert.False(siguiente.AMORTIZADO)
                Assert.NotEqual(41, n.IDSITUACIONNOMINA.GetValueOrDefault)   ' one payslip is left
                Dim acumulada = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "SITNOM.ACUMULADA").IDENUMERACION

                AccionesNominas.AcumulaNominas(bd, n, New List(Of NOMINATRABAJADORCABECERA) From {c1, c2})
                Assert.Equal(3, p.TRIENIOSPARLAMENTOA1)                      ' already accumulated: not counted again
                Assert.Equal(New Date(2099, 5, 1), otra.FECHACUMPLIMIENTOTRIENIO.Value)
                Assert.Equal(acumulada, n.IDSITUACIONNOMINA)
                tx.Rollback()
            End Using
        End Sub

        ''' <summary>
        ''' Checks that CopiarIncidencias inserts a new row in the destination payroll (February)
        ''' and leaves the source row in place. The copy takes the destination's month and dates and
        ''' keeps the amount: 2 × 15.5 = 31.
        ''' </summary>
        <Fact>
        Public Sub CopiarIncidenciasLasInsertaEnLaNominaDestinoYDejaLasDeOrigen()
            Using bd = Conexion(), tx = bd.Connection.BeginTransaction()
                Dim origen = Nomina(bd, "TIPONOM.N", 1), destino = Nomina(bd, "TIPONOM.N", 2)
                Dim p As New PERSONAS With {.NOMBRE = "INCIDENCIAS"}
                bd.PERSONAS.AddObject(p)
                bd.SaveChanges()
                Dim i1 As New INCIDENCIAS With {.IDNOMINA = origen.IDNOMINAS, .AÑONOMINA = 2099, .MESNOMINA = 1, .FECHAINICIO = origen.FECHAINICIO, .IDPERSONA = p.IDPERSONA, .CANTIDAD = 2, .IMPORTE = 15.5D, .TEXTO = "COPIA"}
                bd.INCIDENCIAS.AddObject(i1)
                bd.SaveChanges()
                Dim idOrigen = i1.IDINCIDENCIA

                AccionesNominas.CopiarIncidencias(bd, origen.IDNOMINAS, destino.IDNOMINAS, New List(Of INCIDENCIAS) From {i1})

                Dim idOri = origen.IDNOMINAS, idDes = destino.IDNOMINAS
                Assert.Equal(1, bd.INCIDENCIAS.Count(Function(x) x.IDNOMINA = idOri And x.IDINCIDENCIA = idOrigen))
                ' Materialised before Single, so the test fails unless the destination holds
                ' exactly one incidence.
                Dim copia = bd.INCIDENCIAS.Where(Function(x) x.IDNOMINA = idDes).ToList.Single
                Assert.NotEqual(idOrigen, copia.IDINCIDENCIA)
                Assert.Equal(2, copia.MESNOMINA) : Assert.Equal(2099, copia.AÑONOMINA)
                Assert.Equal({destino.FECHAINICIO, destino.FECHAFIN}, {copia.FECHAINICIO, copia.FECHAFIN})   ' the engine takes it by these
                Assert.Equal(31D, CDec(copia.CANTIDAD * copia.IMPORTE))
                tx.Rollback()
            End Using
        End Sub

        ''' <summary>
        ''' Checks that CopiarIncidenciasAPersonas does the same as CopiarIncidencias but assigns
        ''' the copy to the given person (p2). The copy goes into the May payroll, while p1's April
        ''' row stays.
        ''' </summary>
        <Fact>
        Public Sub CopiarIncidenciasAUnaPersonaLasPoneASuNombreEnLaNominaDestino()
            Using bd = Conexion(), tx = bd.Connection.BeginTransaction()
                Dim origen = Nomina(bd, "TIPONOM.N", 4), destino = Nomina(bd, "TIPONOM.N", 5)
                Dim p1 As New PERSONAS With {.NOMBRE = "ORIGEN"}, p2 As New PERSONAS With {.NOMBRE = "DESTINO"}
                bd.PERSONAS.AddObject(p1) : bd.PERSONAS.AddObject(p2)
                bd.SaveChanges()
                Dim i1 As New INCIDENCIAS With {.IDNOMINA = origen.IDNOMINAS, .AÑONOMINA = 2099, .MESNOMINA = 4, .FECHAINICIO = origen.FECHAINICIO, .IDPERSONA = p1.IDPERSONA, .CANTIDAD = 1, .IMPORTE = 40D}
                bd.INCIDENCIAS.AddObject(i1)
                bd.SaveChanges()

                AccionesNominas.CopiarIncidenciasAPersonas(bd, origen.IDNOMINAS, destino.IDNOMINAS, New List(Of INCIDENCIAS) From {i1}, p2.IDPERSONA)

                Dim idDes = destino.IDNOMINAS, idP1 = p1.IDPERSONA
                Dim copia = bd.INCIDENCIAS.Where(Function(x) x.IDNOMINA = idDes).ToList.Single
                Assert.Equal(p2.IDPERSONA, copia.IDPERSONA) : Assert.Equal(5, copia.MESNOMINA)
                Assert.Equal({destino.FECHAINICIO, destino.FECHAFIN}, {copia.FECHAINICIO, copia.FECHAFIN})
                Assert.Equal(1, bd.INCIDENCIAS.Count(Function(x) x.IDPERSONA = idP1))  ' the origin row stays
                tx.Rollback()
            End Using
        End Sub

        ''' <summary>
        ''' Builds a NIF of "T" plus eight upper-case hex characters from a new GUID. Each run's
        ''' persons therefore have NIFs that no other row should share, and lookups by NIF find only
        ''' them.
        ''' </summary>
        Private Shared Function Nif() As String
            Return "T" & Guid.NewGuid.ToString("N").Substring(0, 8).ToUpper
        End Function

        ''' <summary>
        ''' Checks IncorporaIncidencias on a "NIF;quantity;amount[;text;flag;flag]" file. The first
        ''' line takes its text and flags from the call's arguments. The second line has spaces
        ''' around the NIF that are trimmed, its own text, and "NO;SI", so NOMINANORMAL is off and
        ''' NOMINASEGURIDADSOCIAL is on. A quantity of 0 drops the third line. An unknown NIF on the
        ''' fourth line only adds a warning.
        ''' </summary>
        <Fact>
        Public Sub IncidenciasDesdeFicheroPorNifConTextoYMarcasDeLaLinea()
            Using bd = Conexion(), tx = bd.Connection.BeginTransaction()
                Dim n = Nomina(bd, "TIPONOM.N", 6)
                Dim c As New CONCEPTOSGENERALES With {.NOMBRE = "PRUEBA", .DESCRIPCION = "CONCEPTO PRUEBA", .COTIZAIRPF = True}
                bd.CONCEPTOSGENERALES.AddObject(c)
                Dim nif1 = Nif(), nif2 = Nif()
                Dim p1 As New PERSONAS With {.NOMBRE = "UNO", .NIF = nif1}, p2 As New PERSONAS With {.NOMBRE = "DOS", .NIF = nif2}
                bd.PERSONAS.AddObject(p1) : bd.PERSONAS.AddObject(p2)
                bd.SaveChanges()
                Dim avisos As New List(Of String)
                ' The first line gives nif1 2 × 15 = 30 and the second gives nif2 3 × 10. The
                ' third line is nif1 with 0 × 99, which adds no second row for p1, so Single below
                ' holds.
                Dim fichero = String.Join(vbLf, {nif1 & ";2;15", " " & nif2 & " ;3;10;DEL FICHERO;NO;SI", nif1 & ";0;99", "X0000000;1;1"})

                Dim l = AccionesNominas.IncorporaIncidencias(bd, New IO.StringReader(fichero), n.IDNOMINAS, n, c, c.IDCONCEPTOSGENERALES, "DEL FORMULARIO", True, False, True, False, False, AddressOf avisos.Add)
                bd.SaveChanges()

                Assert.Equal(2, l.Count)                                      ' the 0 x 99 line is dropped
                Assert.Equal({"PERSONA NO ENCONTRADA EN LA BD: X0000000"}, avisos.ToArray)
                Dim a = p1.INCIDENCIAS.Single, b = p2.INCIDENCIAS.Single
                Assert.Equal(30D, CDec(a.CANTIDAD * a.IMPORTE)) : Assert.Equal("DEL FORMULARIO", a.TEXTO)
                Assert.True(a.NOMINANORMAL) : Assert.False(a.NOMINASEGURIDADSOCIAL) : Assert.False(a.IRPFFICHA)
                Assert.Equal("DEL FICHERO", b.TEXTO) : Assert.False(b.NOMINANORMAL) : Assert.True(b.NOMINASEGURIDADSOCIAL)
                Assert.Equal(n.IDNOMINAS, b.IDNOMINA) : Assert.Equal(6, b.MESNOMINA) : Assert.Equal(c.IDCONCEPTOSGENERALES, b.IDCONCEPTOSGENERALES)
                tx.Rollback()
            End Using
        End Sub

        ''' <summary>
        ''' Checks IncorporaHuelgas on a "sequence;NIF;date;hours" file. p already has a strike on
        ''' the 10th with 0 hours, and the first line updates it to 2 from "2 HORAS". The second
        ''' line, with its NIF padded, adds the 11th. The third line's unknown NIF is reported by
        ''' the NIF alone. Both rows end up tied to the payroll and marked for the normal and Social
        ''' Security payrolls.
        ''' </summary>
        <Fact>
        Public Sub HuelgasDesdeFicheroCreaOActualizaLaDelDia()
            Using bd = Conexion(), tx = bd.Connection.BeginTransaction()
                Dim n = Nomina(bd, "TIPONOM.N", 7)
                Dim nif1 = Nif()
                Dim p As New PERSONAS With {.NOMBRE = "HUELGA", .NIF = nif1}
                bd.PERSONAS.AddObject(p)
                Dim dia = New Date(2099, 7, 10)
                p.HUELGAS.Add(New HUELGAS With {.FECHAINICIO = dia, .FECHAFIN = dia, .HORAS = 0})
                bd.DetectChanges() : bd.SaveChanges()
                Dim avisos As New List(Of String)
                ' Dates are written with the current culture's short pattern, so this file matches
                ' whatever date format the import reads under the same culture.
                Dim f = Function(d As Date) d.ToString("d")
                Dim fichero = String.Join(vbLf, {"1;" & nif1 & ";" & f(dia) & ";2 HORAS", "2; " & nif1 & " ;" & f(dia.AddDays(1)) & ";4", "3;X0000000;" & f(dia) & ";2"})

                AccionesNominas.IncorporaHuelgas(bd, n.IDNOMINAS, New IO.StringReader(fichero), AddressOf avisos.Add)
                bd.DetectChanges() : bd.SaveChanges()

                Assert.Equal({"X0000000"}, avisos.ToArray)
                Dim h = p.HUELGAS.OrderBy(Function(x) x.FECHAINICIO).ToList
                ' Two rows where there could have been three show that a line for a day that
                ' already has a strike updates that row instead of adding one.
                Assert.Equal(2, h.Count)                                      ' the 10th is updated, the 11th added
                Assert.Equal(2D, CDec(h(0).HORAS)) : Assert.Equal(0D, CDec(h(1).HORAS))
                Assert.All(h, Sub(x) Assert.Equal(n.IDNOMINAS, x.IDNOMINAAPLICACION))
                Assert.All(h, Sub(x) Assert.True(x.NOMINANORMAL And x.NOMINASEGURIDADSOCIAL))
                tx.Rollback()
            End Using
        End Sub

    End Class
End Namespace
