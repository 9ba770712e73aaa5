Imports bdParlamento
Imports GestionParlamento
Imports Xunit

Namespace PantallasNominas

    ' ucNomina: the payroll's rows its grids show and the defaults of the rows added in them.
    Public Class NominaPantallaTests

        ''' <summary>
        ''' Checks what ObtieneNomina fills for an existing payroll and what the grids' add helpers
        ''' write. Payroll n is July 2099. Three payslips are added, and the one marked
        ''' ESLIQUIDACIONDIPUTADO is left out. Of the two incidences, only the one that is not a
        ''' settlement is returned. Of the other retributions, only the one for July is returned. Of
        ''' the sick leaves, the open one begun on 20 June is returned, while the one closed on 30
        ''' June and the one begun on 1 August are not.
        ''' </summary>
        <Fact>
        Public Sub LaNominaMuestraSusFilasYLasNuevasLlevanSuAñoMesYTipo()
            Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                Dim n = NominasTests.Nomina(bd, "TIPONOM.N", 7)
                Dim zeta As New PERSONAS With {.NOMBRE = "Z", .APELLIDOS = "ZETA"}, alfa As New PERSONAS With {.NOMBRE = "A", .APELLIDOS = "ALFA"}
                bd.PERSONAS.AddObject(zeta) : bd.PERSONAS.AddObject(alfa)
                ' The persons are saved here so that their generated IDPERSONA values exist before
                ' the sick-leave rows below copy them.
                bd.SaveChanges()
                For Each c In {New NOMINATRABAJADORCABECERA With {.PERSONAS = zeta}, New NOMINATRABAJADORCABECERA With {.PERSONAS = alfa},
                               New NOMINATRABAJADORCABECERA With {.PERSONAS = alfa, .ESLIQUIDACIONDIPUTADO = True}}
                    c.IDNOMINA = n.IDNOMINAS : c.NOMINAS = n
                    bd.NOMINATRABAJADORCABECERA.AddObject(c)
                Next
                Dim normal As New INCIDENCIAS With {.IDNOMINA = n.IDNOMINAS, .TEXTO = "NORMAL"}
                bd.INCIDENCIAS.AddObject(normal)
                bd.INCIDENCIAS.AddObject(New INCIDENCIAS With {.IDNOMINA = n.IDNOMINAS, .ESDELIQUIDACION = True, .TEXTO = "LIQUIDACION"})
                Dim julio As New OTRASRETRIBUCIONES With {.AÑO = 2099, .MES = 7}
                bd.OTRASRETRIBUCIONES.AddObject(julio) : bd.OTRASRETRIBUCIONES.AddObject(New OTRASRETRIBUCIONES With {.AÑO = 2099, .MES = 8})
                Dim abierta As New bdParlamento.ENFERMEDADES With {.IDPERSONA = zeta.IDPERSONA, .FECHAINICIO = #6/20/2099#}
                Dim junio As New bdParlamento.ENFERMEDADES With {.IDPERSONA = zeta.IDPERSONA, .FECHAINICIO = #6/1/2099#, .FECHAFIN = #6/30/2099#}
                Dim agosto As New bdParlamento.ENFERMEDADES With {.IDPERSONA = alfa.IDPERSONA, .FECHAINICIO = #8/1/2099#}
                For Each e In {abierta, junio, agosto} : bd.ENFERMEDADES.AddObject(e) : Next
                bd.DetectChanges()
                bd.SaveChanges()

                Dim cabeceras As List(Of NOMINATRABAJADORCABECERA) = Nothing, incidencias As List(Of INCIDENCIAS) = Nothing
                Dim otras As List(Of OTRASRETRIBUCIONES) = Nothing, enfermedades As List(Of bdParlamento.ENFERMEDADES) = Nothing
                ' Assert.Same proves that the payroll comes back as the instance this context
                ' already tracks, not as a new copy.
                Assert.Same(n, AccionesNominas.ObtieneNomina(bd, n.IDNOMINAS, False, cabeceras, incidencias, otras, enfermedades))
                ' ZETA was added first but ALFA comes first, so the payslips are sorted by
                ' APELLIDOSNOMBRE. There are only two entries because alfa's settlement payslip is
                ' excluded.
                Assert.Equal({"ALFA, A", "ZETA, Z"}, cabeceras.Select(Function(x) x.PERSONAS.APELLIDOSNOMBRE))
                Assert.Equal({"NORMAL"}, incidencias.Select(Function(x) x.TEXTO))
                Assert.Equal({julio.IDOTRASRETRIBUCIONES}, otras.Select(Function(x) x.IDOTRASRETRIBUCIONES))
                Assert.Contains(abierta, enfermedades) : Assert.DoesNotContain(junio, enfermedades) : Assert.DoesNotContain(agosto, enfermedades)

                ' The rows added in the incidences and other retributions grids
                AccionesNominas.NuevaIncidencia(n, True)
                ' The count of 2 below for 2099/7 is julio plus this new row, so
                ' NuevaOtraRetribucion takes its year and month from the payroll.
                AccionesNominas.NuevaOtraRetribucion(bd, n)
                bd.SaveChanges()
                Dim id = n.IDNOMINAS
                ' The existing settlement incidence has the TEXTO "LIQUIDACION". The one
                ' NuevaIncidencia(n, True) creates is therefore the only settlement row with no
                ' text.
                Dim nueva = bd.INCIDENCIAS.Single(Function(x) x.IDNOMINA = id And x.ESDELIQUIDACION And x.TEXTO Is Nothing)
                Assert.Equal({2099, 7}, {nueva.AÑONOMINA.Value, nueva.MESNOMINA.Value})
                ' with the payroll's dates, by which the payroll engine takes a person's incidences (Calculos/Nominas.Incidencias)
                Assert.Equal({#7/1/2099#, #7/31/2099#}, {nueva.FECHAINICIO.Value, nueva.FECHAFIN.Value})
                ' Besides the payroll's year, month and dates, a new incidence starts with a
                ' quantity of 1.
                Assert.Equal(1D, nueva.CANTIDAD)
                Assert.Equal(2, bd.OTRASRETRIBUCIONES.Count(Function(x) x.AÑO = 2099 And x.MES = 7))

                ' A new payroll: this month, open, added to the context
                Dim nuevaNomina = AccionesNominas.ObtieneNomina(bd, Nothing, False, cabeceras, incidencias, otras, enfermedades)
                ' With no id, a new payroll is built for the current year and month, so this
                ' expectation follows the clock.
                Assert.Equal({Today.Year, Today.Month}, {nuevaNomina.AÑO.Value, nuevaNomina.MES.Value})
                Assert.True(nuevaNomina.ABIERTA)
                ' The new payroll is only added to the context, never saved, and the rollback
                ' discards it. The ByRef lists are refilled for it, which is why they come back
                ' empty.
                Assert.Equal(Data.Entity.EntityState.Added, bd.ObjectStateManager.GetObjectStateEntry(nuevaNomina).State)
                Assert.Empty(cabeceras)
                tx.Rollback()
            End Using
        End Sub

    End Class

End Namespace
