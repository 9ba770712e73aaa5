Imports System.IO
Imports bdParlamento
Imports GestionParlamento
Imports Xunit

Namespace Personal

    ''' <summary>The person file's data work: rows the tests insert themselves, unique per run.</summary>
    Public Class PersonalTests

        ''' <summary>
        ''' No transaction is opened in this class, so every SaveChanges commits. The random NIFs
        ''' and descriptions keep the rows of different runs apart.
        ''' </summary>
        Private Shared Function Conexion() As parlamentoEntities
            Return Utilidades.NuevaConexion(Utilidades.ObtieneCBD(), NivelLogs.Normal)
        End Function

        Private Shared Function NuevaPersona(bd As parlamentoEntities) As PERSONAS
            ' Same NIF scheme as the other test class: "T" plus eight upper-case hex characters.
            Dim p As New PERSONAS With {.NIF = "T" & Guid.NewGuid.ToString("N").Substring(0, 8).ToUpper, .APELLIDOS = "PRUEBA PERSONAL", .NOMBRE = "T"}
            bd.PERSONAS.AddObject(p)
            Return p
        End Function

        <Fact>
        Public Sub LaAmortizacionDeUnPrestamoSeRehaceMesAMesYSoloSeEliminaLoNoAmortizado()
            Using bd = Conexion()
                Dim p = NuevaPersona(bd)
                Dim n As New NOMINAS With {.DESCRIPCION = "PRUEBA PRESTAMO", .AÑO = 2031, .MES = 11}
                bd.NOMINAS.AddObject(n)
                bd.SaveChanges()
                Dim pr As New PRESTAMOS With {.IMPORTE = 1000, .SALDO = 1000, .MESES = 3, .FECHAINICIO = New Date(2031, 11, 1), .IDNOMINAINICIO = n.IDNOMINAS}
                p.PRESTAMOS.Add(pr)
                ' A stale amortization for 2000/1 is added first. It is expected to be gone once
                ' the schedule is rebuilt, since only three rows remain.
                pr.AMORTIZACIONESPRESTAMOS.Add(New AMORTIZACIONESPRESTAMOS With {.AÑO = 2000, .MES = 1})
                bd.SaveChanges()

                AccionesPersonas.GeneraAmortizaciones(bd, pr)
                ' The query below reads from the database, so the generated rows are saved first.
                bd.SaveChanges()
                Dim interes = CDbl(bd.ENUMERACIONES.First(Function(x) x.CODIGO = "NOM.PIBE").VALORNUMERICO1)
                Dim a = bd.AMORTIZACIONESPRESTAMOS.Where(Function(x) x.IDPRESTAMO = pr.IDPRESTAMOS).OrderBy(Function(x) x.IDAMORTIZACIONESPRESTAMOS).ToList
                ' 1000 over 3 months is 333.33, 333.33, then 1000 − 666.66 = 333.34, so the last
                ' month takes the rounding remainder.
                Assert.Equal({"2031/11 333.33", "2031/12 333.33", "2032/1 333.34"}, a.Select(Function(x) x.AÑO & "/" & x.MES & " " & x.CANTIDADAMORTIZADA.Value.ToString("0.00", Globalization.CultureInfo.InvariantCulture)))
                Assert.Equal({666.67D, 333.34D, 0D}, a.Select(Function(x) x.SALDORESTANTE.Value))
                ' The first month's in-kind payment is the monthly interest on 1000, rounded to
                ' two places away from zero.
                Assert.Equal(CDec(Math.Round(1000 * interes / 100 / 12, 2, MidpointRounding.AwayFromZero)), a(0).IMPORTEPAGOESPECIE.Value)

                ' Once the first row is marked as amortized, its delete is refused. The
                ' unamortized third row is deleted, which leaves two.
                a(0).AMORTIZADO = True
                Assert.False(AccionesPersonas.EliminaAmortizacion(bd, a(0)))
                Assert.True(AccionesPersonas.EliminaAmortizacion(bd, a(2)))
                bd.SaveChanges()
                Assert.Equal(2, bd.AMORTIZACIONESPRESTAMOS.Count(Function(x) x.IDPRESTAMO = pr.IDPRESTAMOS))
            End Using
        End Sub

        <Fact>
        Public Sub LosSegurosDeAccidenteYLasProductividadesSeLeenDeFicheroPorNif()
            Using bd = Conexion()
                Dim p = NuevaPersona(bd)
                bd.SaveChanges()
                Dim noEncontradas As New List(Of String)
                Dim f = Path.GetTempFileName()
                ' The spaces around the NIF are expected to be trimmed. Fields are separated by
                ' ";".
                File.WriteAllLines(f, {" " & p.NIF & " ;123.5", "NOEXISTE0;1"})
                AccionesPersonas.ImportaSegurosAccidente(bd, f, Sub(v) noEncontradas.Add(v))
                ' Both lines use the same NIF, year and month. A single productivity of 2400 is
                ' expected, with 200 a month (2400 / 12) and nothing paid yet.
                File.WriteAllLines(f, {p.NIF & ";2031;3;1200", p.NIF & ";2031;3;2400", "NOEXISTE1;2031;3;1"})
                AccionesPersonas.ImportaProductividades(bd, f, Sub(v) noEncontradas.Add(v))
                File.Delete(f)

                ' A second context reads the saved values from the database rather than from bd's
                ' tracked objects.
                Using bd2 = Conexion()
                    Dim q = bd2.PERSONAS.First(Function(x) x.IDPERSONA = p.IDPERSONA)
                    Assert.Equal(123.5D, q.SEGUROACCIDENTE.Value)
                    Dim pr = Assert.Single(q.PRODUCTIVIDAD)
                    Assert.Equal({2400D, 200D, 0D}, {pr.IMPORTETOTAL.Value, pr.IMPORTEMES.Value, pr.IMPORTEPAGADO.Value})
                End Using
                ' The unmatched NIFs from both imports are reported in file order.
                Assert.Equal({"NOEXISTE0", "NOEXISTE1"}, noEncontradas)
            End Using
        End Sub

        <Fact>
        Public Sub LaCausaDeRegularizacionDejaMarcadaSoloLaElegida()
            Using bd = Conexion()
                Dim p = NuevaPersona(bd)
                p.SITUACIONACTUALIRPF = New SITUACIONACTUALIRPF With {.CAUSAREGULARIZACION1 = True, .CAUSAREGULARIZACION11 = True}
                bd.SaveChanges()
                ' Cause "3" is expected to set CAUSAREGULARIZACION3 and clear the others that were
                ' set.
                AccionesPersonas.EstableceCausaRegularizacion(bd, {p}.ToList, New ENUMERACIONES With {.VALORALFABETICO1 = "3"})
                Using bd2 = Conexion()
                    Dim s = bd2.PERSONAS.First(Function(x) x.IDPERSONA = p.IDPERSONA).SITUACIONACTUALIRPF
                    Assert.Equal({False, True, False}, {s.CAUSAREGULARIZACION1, s.CAUSAREGULARIZACION3, s.CAUSAREGULARIZACION11})
                End Using
                ' A cause with no matching field is expected to throw.
                Assert.ThrowsAny(Of Exception)(Sub() AccionesPersonas.EstableceCausaRegularizacion(bd, {p}.ToList, New ENUMERACIONES With {.VALORALFABETICO1 = "99"}))
            End Using
        End Sub

        <Fact>
        Public Sub ElIrpfVuelveALaSituacionAnterior()
            Using bd = Conexion()
                Dim p = NuevaPersona(bd)
                ' The current situation matches the latest history entry (15/16). The earlier
                ' entry holds 11/12.
                p.SITUACIONACTUALIRPF = New SITUACIONACTUALIRPF With {.TIPODERETENCIONCALCULADO = 15, .TIPODERETENCIONAAPLICAR = 16}
                p.HISTORICOIRPF.Add(New HISTORICOIRPF With {.ANNO = 2031, .FECHACALCULO = New Date(2031, 1, 10), .TIPODERETENCIONCALCULADO = 11, .TIPODERETENCIONAAPLICAR = 12})
                Dim ultimo As New HISTORICOIRPF With {.ANNO = 2031, .FECHACALCULO = New Date(2031, 6, 10), .TIPODERETENCIONCALCULADO = 15, .TIPODERETENCIONAAPLICAR = 16}
                ultimo.HIJOSHISTORICOIRPF.Add(New HIJOSHISTORICOIRPF With {.FECHANACIMIENTO = New Date(2020, 1, 1)})
                p.HISTORICOIRPF.Add(ultimo)
                bd.SaveChanges()

                ' The latest entry is expected to be removed together with its child row, and the
                ' current situation to take the earlier entry's rates.
                p.EstableceSituacionIRPFAnterior(bd)
                bd.SaveChanges()
                Using bd2 = Conexion()
                    Dim q = bd2.PERSONAS.First(Function(x) x.IDPERSONA = p.IDPERSONA)
                    Assert.Equal({11D, 12D}, {q.SITUACIONACTUALIRPF.TIPODERETENCIONCALCULADO.Value, q.SITUACIONACTUALIRPF.TIPODERETENCIONAAPLICAR.Value})
                    Assert.Equal(New Date(2031, 1, 10), Assert.Single(q.HISTORICOIRPF).FECHACALCULO.Value)
                End Using
                ' With one history entry left there is no previous situation, so a second call
                ' throws.
                Assert.Throws(Of InvalidOperationException)(Sub() p.EstableceSituacionIRPFAnterior(bd))
            End Using
        End Sub

        <Fact>
        Public Sub ElTipoDePuestoSeCreaEnVariasPersonasCerrandoSuPuestoAbierto()
            Using bd = Conexion()
                Dim tp As New TIPOSPUESTOSTRABAJO With {.DESCRIPCION = "PUESTO PRUEBA " & Guid.NewGuid.ToString("N").Substring(0, 6), .NIVEL = 22, .GRUPOTARIFA = 1}
                tp.CONCEPTOSTIPOSPUESTOSTRABAJO.Add(New CONCEPTOSTIPOSPUESTOSTRABAJO With {.NOMBRE = "SUELDO", .IMPORTE = 1500, .EXTRA = False})
                bd.TIPOSPUESTOSTRABAJO.AddObject(tp)
                Dim personas = {NuevaPersona(bd), NuevaPersona(bd)}.ToList
                For Each p In personas
                    p.PUESTOSTRABAJO.Add(New PUESTOSTRABAJO With {.FECHAINICIO = New Date(2020, 1, 1), .NIVEL = 10})
                Next
                bd.SaveChanges()

                ' Each person's open post is expected to end the day before the new date:
                ' 10/03/2031 gives 09/03/2031.
                AccionesPersonas.CreaPuestosTrabajo(bd, personas, tp.IDTIPOPUESTO, New Date(2031, 3, 10))
                Using bd2 = Conexion()
                    For Each p In personas
                        Dim puestos = bd2.PUESTOSTRABAJO.Where(Function(x) x.IDPERSONA = p.IDPERSONA).OrderBy(Function(x) x.FECHAINICIO).ToList
                        Assert.Equal(New Date(2031, 3, 9), puestos(0).FECHAFIN.Value)
                        ' The new post takes NIVEL, GRUPOTARIFA and its concepts from the post
                        ' type, not from the old post's NIVEL 10.
                        Assert.Equal(tp.IDTIPOPUESTO, puestos(1).IDTIPOPUESTOTRABAJO)
                        Assert.Equal({22, 1}, {puestos(1).NIVEL.Value, puestos(1).GRUPOTARIFA.Value})
                        Assert.Equal(1500D, Assert.Single(puestos(1).CONCEPTOSPUESTOSDETRABAJO).IMPORTE.Value)
                    Next
                End Using
            End Using
        End Sub

        <Fact>
        Public Sub LaListaDePersonasDejaFueraBajasYDiputadosSalvoQueSePidan()
            Using bd = Conexion()
                Dim alta = NuevaPersona(bd)
                Dim baja = NuevaPersona(bd)
                baja.FECHABAJA = New Date(2001, 1, 1)
                Dim diputado = NuevaPersona(bd)
                diputado.IDTIPO = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.ALTOCARGO").IDENUMERACION
                bd.SaveChanges()
                ' The first flag adds persons with a leave date, and the second adds persons of
                ' the ALTOCARGO type.
                Dim ids = Function(b As Boolean, d As Boolean) AccionesPersonas.ObtienePersonas(bd, b, d).Select(Function(x) x.IDPERSONA).ToList
                Assert.Contains(alta.IDPERSONA, ids(False, False))
                Assert.DoesNotContain(baja.IDPERSONA, ids(False, False))
                Assert.DoesNotContain(diputado.IDPERSONA, ids(False, False))
                Assert.Contains(baja.IDPERSONA, ids(True, False))
                Assert.Contains(diputado.IDPERSONA, ids(False, True))
            End Using
        End Sub

    End Class

End Namespace
