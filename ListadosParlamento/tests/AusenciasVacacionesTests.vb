Imports bdParlamento
Imports Listados = ListadosParlamento.ListadosParlamento
Imports Xunit

' The absentees listing and the vacation, personal days and hours listing, inside a transaction
' that is rolled back.
Public Class AusenciasVacacionesTests

    Private Shared Function Conexion() As parlamentoEntities
        Dim bd = Utilidades.NuevaConexion(Utilidades.ObtieneCBD(), NivelLogs.Normal, "", "")
        bd.Connection.Open()
        Return bd
    End Function

    Private Shared Function Incidencia(bd As parlamentoEntities, codigo As String, dias As Integer?, horas As TimeSpan?) As INCIDENCIASCONTROLHORARIO
        Dim i As New INCIDENCIASCONTROLHORARIO With {.CODIGO = codigo, .DESCRIPCION = codigo, .NUMEROMAXOCURRENCIASDIAS = dias, .NUMEROMAXOCURRENCIASHORAS = horas}
        bd.INCIDENCIASCONTROLHORARIO.AddObject(i)
        Return i
    End Function

    ' April 2041 with the punches of each working day (08:00 and 15:00, only 08:00 on Wednesday 3), Thursday 4 a
    ' holiday, the week of the 8th on vacation (one record as ucAsistencia leaves it: FECHAOCURRENCIA to
    ' FECHAOCURRENCIAFIN, FECHAFIN empty) and the week of the 15th absent: only that week is listed.
    <Fact>
    Public Sub QuienFaltaLaSemanaSiguienteASusVacacionesSaleAusente()
        Using bd = Conexion(), tx = bd.Connection.BeginTransaction()
            Dim p As New PERSONAS With {.NOMBRE = "AUSENTE", .APELLIDOS = "ABRIL", .NIF = "41000000A",
                .ENUMERACIONES6 = New ENUMERACIONES With {.CODIGO = "DEP.AUSENCIAS", .DESCRIPCION = "DEPARTAMENTO AUSENCIAS"}}
            bd.PERSONAS.AddObject(p)
            If Not bd.FIESTAS.Any(Function(x) x.FECHA = #4/4/2041#) Then bd.FIESTAS.AddObject(New FIESTAS With {.FECHA = #4/4/2041#})
            p.ASISTENCIAS.Add(New ASISTENCIAS With {.INCIDENCIASCONTROLHORARIO = Incidencia(bd, "PRUEBA.VA41", 22, Nothing), .FECHAINICIO = #4/8/2041#,
                              .FECHAOCURRENCIA = #4/8/2041#, .FECHAOCURRENCIAFIN = #4/12/2041#, .NUMERODEDIAS = 5})
            For d = 1 To 30
                Dim dia = New Date(2041, 4, d)
                If dia.DayOfWeek = DayOfWeek.Saturday OrElse dia.DayOfWeek = DayOfWeek.Sunday OrElse d = 4 OrElse (d >= 8 AndAlso d <= 19) Then Continue For
                p.PICADAS.Add(New PICADAS With {.HORA = dia.AddHours(8)})
                If d <> 3 Then p.PICADAS.Add(New PICADAS With {.HORA = dia.AddHours(15)})
            Next
            bd.SaveChanges()
            Dim ausencias = Listados.ObtieneAusenciasEF(bd, New List(Of PERSONAS) From {p}, #4/1/2041#, #4/30/2041#).Single().LisPerAuse.Single().LisAusencias
            Assert.Equal({#4/15/2041#, #4/16/2041#, #4/17/2041#, #4/18/2041#, #4/19/2041#}, ausencias.Select(Function(a) a.Fecha))
            tx.Rollback()
        End Using
    End Sub

    ' Conciliation hours over a day print as total hours: 26:00 used of 60:00, 34:00 left.
    <Fact>
    Public Sub LasHorasDeConciliacionDeMasDeUnDiaSeImprimenEnHorasTotales()
        Using bd = Conexion(), tx = bd.Connection.BeginTransaction()
            Incidencia(bd, "VA41", 22, Nothing) : Incidencia(bd, "AP41", 6, Nothing) : Incidencia(bd, "41CFAU", Nothing, Nothing)
            Dim conc = Incidencia(bd, "41CONC", Nothing, TimeSpan.FromHours(60))
            Dim p As New PERSONAS With {.NOMBRE = "CONCILIACION", .APELLIDOS = "HORAS"}
            bd.PERSONAS.AddObject(p)
            For Each d In {#4/2/2041#, #4/3/2041#}
                p.ASISTENCIAS.Add(New ASISTENCIAS With {.INCIDENCIASCONTROLHORARIO = conc, .FECHAINICIO = d, .FECHAOCURRENCIA = d, .FECHAOCURRENCIAFIN = d,
                                  .HORASTRABAJADASMAÑANA_D = TimeSpan.FromHours(13).Ticks, .HORASTRABAJADASTARDE_D = 0})
            Next
            bd.SaveChanges()
            Dim r = Listados.ObtieneDatosVacAsPrCon(bd, 2041, New List(Of PERSONAS) From {p}).Single()
            Assert.Equal({"26:00", "60:00", "34:00"}, {r.LibreAlfabetico7, r.LibreAlfabetico8, r.LibreAlfabetico9})
            tx.Rollback()
        End Using
    End Sub

End Class
