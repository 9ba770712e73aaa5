Imports bdParlamento
Imports GestionParlamento
Imports Xunit

Namespace ControlHorarioPantallas

    ' The punches and overtime screens' records and browse filters, saved as ApCabLin saves (zendaVex.ProcesoEdicion).
    Public Class RegistrosControlHorarioTests

        ''' <summary>
        ''' Inserts a person in the given department and saves at once, so IDPERSONA is generated
        ''' before the record screens need it; a new ENUMERACIONES passed in is inserted together
        ''' with the person.
        ''' </summary>
        Private Shared Function Persona(bd As parlamentoEntities, departamento As ENUMERACIONES) As PERSONAS
            Dim p As New PERSONAS With {.NOMBRE = "CH", .APELLIDOS = "PRUEBA", .ENUMERACIONES6 = departamento}
            bd.PERSONAS.AddObject(p)
            bd.SaveChanges()
            Return p
        End Function

        ''' <summary>
        ''' The test goes on only if ProcesoEdicion.Guardar returns False; whatever it puts in
        ''' errores is never inspected.
        ''' </summary>
        Private Shared Sub Guarda(bd As parlamentoEntities, registro As Object, tabla As String)
            Dim errores As Hashtable = Nothing
            Assert.False(zendaVex.ProcesoEdicion.Guardar(bd, registro, tabla, Nothing, Nothing, errores))
        End Sub

        <Fact>
        Public Sub UnaPicadaManualSeGuardaParaLaPersonaYElListadoFiltraFechasYDepartamento()
            ' Everything runs inside a transaction that is rolled back at the end, so department
            ' codes reused by both tests, DEP.OTRO among them, never clash in the database.
            Using bd = PantallasNominas.NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                Dim dep As New ENUMERACIONES With {.CODIGO = "DEP.PICADAS", .DESCRIPCION = "DEPARTAMENTO PICADAS"}
                Dim p = Persona(bd, dep), otra = Persona(bd, New ENUMERACIONES With {.CODIGO = "DEP.OTRO", .DESCRIPCION = "OTRO"})
                Dim inc As New INCIDENCIASCONTROLHORARIO With {.CODIGO = "PRUEBA.MANUAL", .DESCRIPCION = "PICADA MANUAL"}
                bd.INCIDENCIASCONTROLHORARIO.AddObject(inc)
                ' ucPicada opened from the person (ucPersonaControlHorario: New ucPicada With {.IDPERSONA}) for a new punch
                Dim manual = RegistrosControlHorario.ObtienePicada(bd, Nothing, p.IDPERSONA)
                ' The punch sits exactly on the lower bound of the first filter below, so that
                ' filter matches it only if the start bound is inclusive.
                manual.HORA = #3/1/2099 9:00:00 AM#
                manual.INCIDENCIASCONTROLHORARIO = inc
                Guarda(bd, manual, "PICADAS")
                Dim guardada = RegistrosControlHorario.ObtienePicada(bd, manual.IDPICADA, Nothing)
                Assert.Equal(p.IDPERSONA, guardada.IDPERSONA)
                Assert.Equal(inc.IDINCIDENCIA, guardada.IDINCIDENCIA)
                ' Two more punches: one for the same person on the next day, and one for the other
                ' department an hour after the manual one.
                p.PICADAS.Add(New PICADAS With {.HORA = #3/2/2099#})
                otra.PICADAS.Add(New PICADAS With {.HORA = #3/1/2099 10:00:00 AM#})
                bd.SaveChanges()
                ' ucPicadas: both bounds inclusive; department 0 = all
                Assert.Equal({manual.IDPICADA}, RegistrosControlHorario.ObtienePicadas(bd, #3/1/2099 9:00:00 AM#, #3/1/2099 11:59:59 PM#, dep.IDENUMERACION).Select(Function(x) x.IDPICADA))
                ' Same day, all departments: the manual punch plus the other department's punch,
                ' 2.
                Assert.Equal(2, RegistrosControlHorario.ObtienePicadas(bd, #3/1/2099#, #3/1/2099 11:59:59 PM#, 0).Count)
                ' With no end bound the next-day punch is counted as well, 3.
                Assert.Equal(3, RegistrosControlHorario.ObtienePicadas(bd, #3/1/2099#, Nothing, 0).Count)
                ' Undoes every insert made through bd, including those saved through Guarda.
                tx.Rollback()
            End Using
        End Sub

        <Fact>
        Public Sub HorasExtrasDentroDelPeriodoYDepartamentoYSaldosSemestralesEnJunioYDiciembre()
            Using bd = PantallasNominas.NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                Dim dep As New ENUMERACIONES With {.CODIGO = "DEP.HORAS", .DESCRIPCION = "DEPARTAMENTO HORAS"}
                Dim p = Persona(bd, dep), otra = Persona(bd, New ENUMERACIONES With {.CODIGO = "DEP.OTRO", .DESCRIPCION = "OTRO"})
                ' ucHoraExtra: a new overtime record of the person
                Dim dentro = RegistrosControlHorario.ObtieneHoraExtra(bd, Nothing, p.IDPERSONA)
                ' A two-hour overtime from 16:00 to 18:00, wholly inside the day that is filtered
                ' below.
                dentro.FECHAHORAINICIO = #5/10/2099 4:00:00 PM# : dentro.FECHAHORAFIN = #5/10/2099 6:00:00 PM# : dentro.HORASASUMAR = TimeSpan.FromHours(2)
                Guarda(bd, dentro, "HORASEXTRAS")
                Assert.Equal(p.IDPERSONA, RegistrosControlHorario.ObtieneHoraExtra(bd, dentro.IDHORASEXTRA, Nothing).IDPERSONA)
                ' one ends after the period, one of another department
                p.HORASEXTRAS.Add(New HORASEXTRAS With {.FECHAHORAINICIO = #5/10/2099 10:00:00 PM#, .FECHAHORAFIN = #5/11/2099 1:00:00 AM#})
                otra.HORASEXTRAS.Add(New HORASEXTRAS With {.FECHAHORAINICIO = #5/10/2099 4:00:00 PM#, .FECHAHORAFIN = #5/10/2099 5:00:00 PM#})
                bd.SaveChanges()
                ' uchorasextras: start and end inside the day
                Assert.Equal({dentro.IDHORASEXTRA}, RegistrosControlHorario.ObtieneHorasExtras(bd, #5/10/2099#, #5/10/2099 11:59:59 PM#, dep.IDENUMERACION).Select(Function(x) x.IDHORASEXTRA))
                ' All departments: the two records that start at 16:00, 2; the one ending after
                ' midnight stays out.
                Assert.Equal(2, RegistrosControlHorario.ObtieneHorasExtras(bd, #5/10/2099#, #5/10/2099 11:59:59 PM#, 0).Count)
                ' With no end bound the record that runs past midnight counts, and the department
                ' filter keeps this person's two records, 2.
                Assert.Equal(2, RegistrosControlHorario.ObtieneHorasExtras(bd, #5/10/2099#, Nothing, dep.IDENUMERACION).Count)
                ' ucHoraMensual: a new month of the person; the half-year balances show only in June and December
                Dim mes = RegistrosControlHorario.ObtieneHoraMensual(bd, Nothing, p.IDPERSONA)
                mes.FECHAINICIO = #6/1/2099# : mes.NOMBREMES = "06-Junio"
                Guarda(bd, mes, "HORASMES")
                Dim leido = RegistrosControlHorario.ObtieneHoraMensual(bd, mes.IDHORAMES, Nothing)
                Assert.Equal(p.IDPERSONA, leido.IDPERSONA)
                ' The June record read back gives True; the other cases use unsaved HORASMES
                ' objects, since the call takes only the record and no context.
                Assert.True(RegistrosControlHorario.MuestraSaldosSemestre(leido))
                Assert.True(RegistrosControlHorario.MuestraSaldosSemestre(New HORASMES With {.NOMBREMES = "12-Diciembre"}))
                Assert.False(RegistrosControlHorario.MuestraSaldosSemestre(New HORASMES With {.NOMBREMES = "05-Mayo"}))
                tx.Rollback()
            End Using
        End Sub

    End Class

End Namespace
