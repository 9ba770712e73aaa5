Imports System.IO
Imports System.Linq
Imports System.Text
Imports bdParlamento
Imports ListadosParlamento
Imports Listados = ListadosParlamento.ListadosParlamento
Imports Xunit

''' <summary>
''' Tests the program's listings against a live database: the punches listing that
''' GeneraXHTMLPicadasEF writes from an in-memory template, the error mails it leaves in CORREOS,
''' and the overtime, vacation and absentee listings of ListadosParlamento. Most tests build a new
''' person with NuevaPersona or PersonaConPicadas, save it, run a listing into a temporary file or
''' an object list, and check the text or the computed fields. No transaction is opened here, so
''' saved rows stay in the database. Unique person names and the find-or-create Incidencia keep
''' repeated runs apart. IncumplimientoTests reuses Conexion and PersonaConPicadas.
''' </summary>
Public Class ListadosTests

    ''' <summary>
    ''' Returns the context without opening its connection; a caller that needs a transaction, as
    ''' IncumplimientoTests does, opens the connection itself.
    ''' </summary>
    Friend Shared Function Conexion() As parlamentoEntities
        Return Utilidades.NuevaConexion(Utilidades.ObtieneCBD(), NivelLogs.Normal, "", "")
    End Function

    ''' <summary>A person with a name no other test run uses.</summary>
    Private Shared Function NuevaPersona(bd As parlamentoEntities) As PERSONAS
        ' The first ten hex digits of a new Guid make the name unique to this run, and the
        ' department and shift codes built from it are unique too. The fixed NIF is the one the
        ' non-compliance test expects in the person header.
        Dim p As New PERSONAS With {.NOMBRE = "P" & Guid.NewGuid().ToString("N").Substring(0, 10), .APELLIDOS = "LISTADOS", .NIF = "12345678Z"}
        bd.PERSONAS.AddObject(p)
        Return p
    End Function

    ''' <summary>
    ''' TimeSpan.Parse also accepts a sign and a day part: "-01:00" is minus one hour, and "1.05:30"
    ''' is one day, five hours and thirty minutes.
    ''' </summary>
    Private Shared Function Hora(h As String) As TimeSpan
        Return TimeSpan.Parse(h)
    End Function

    ''' <summary>
    ''' Each block sits between its BLOQUE and FIN markers, and its $ codes are replaced by the
    ''' listing's parameters. In DATOSTOT, Datostot fills $001 with the hours due, $002 with the
    ''' hours worked and $005 with the balance.
    ''' </summary>
    Private Const PlantillaPicadas As String =
        "<html><body><!--BLOQUE LISTHOR--><h1>$002</h1><!--FIN LISTHOR--><!--BLOQUE CABEDEPA--><h2>$001</h2><!--FIN CABEDEPA-->" &
        "<!--BLOQUE CABENOMB--><h3>$001</h3><!--FIN CABENOMB--><!--BLOQUE CABEFECH--><p>$001</p><!--FIN CABEFECH-->" &
        "<!--BLOQUE DATOSHOR--><tr><td>$001</td><td>$002</td><td>$005</td><td>$006</td><td>$009</td><td>$004</td><td>$008</td></tr><!--FIN DATOSHOR-->" &
        "<!--BLOQUE DATOSTOT--><tr><td>TOTAL $001</td><td>$002</td><td>SALDO $005</td></tr><!--FIN DATOSTOT--></body></html>"

    ''' <summary>A listable person of a new department with a 07:00 morning schedule (all of 2031) and punches on Monday 3 and Tuesday 4 March 2031.</summary>
    Friend Shared Function PersonaConPicadas(bd As parlamentoEntities) As PERSONAS
        Dim p = NuevaPersona(bd)
        p.LISTABLEPARAELHORARIO = True
        ' The department is a new enumeration, and its description is what the absentee PDF shows
        ' for the department.
        p.ENUMERACIONES6 = New ENUMERACIONES With {.CODIGO = "DEP." & p.NOMBRE, .DESCRIPCION = "DEPARTAMENTO " & p.NOMBRE}
        Dim horario As New HORARIOS With {.DESCRIPCION = "MAÑANAS " & p.NOMBRE}
        ' This single exception row is a morning-only schedule: obliged presence 09:00 to 14:00
        ' and seven hours due, with every afternoon and extra-section time at zero. Later tests
        ' load the row back and change it.
        horario.EXCEPCIONESHORARIOS.Add(New EXCEPCIONESHORARIOS With {.DESCRIPCION = horario.DESCRIPCION,
            .POSIBLEINICIOMAÑANA = Hora("07:30"), .HABITUALINICIOMAÑANA = Hora("08:00"), .OBLIGADOINICIOMAÑANA = Hora("09:00"),
            .OBLIGADOFINMAÑANA = Hora("14:00"), .HABITUALFINMAÑANA = Hora("15:00"), .POSIBLEFINMAÑANA = Hora("15:30"),
            .HORASTRABAJOMAÑANA = Hora("07:00"), .HORASTRABAJOTARDE = TimeSpan.Zero,
            .POSIBLEINICIOTARDE = TimeSpan.Zero, .HABITUALINICIOTARDE = TimeSpan.Zero, .OBLIGADOINICIOTARDE = TimeSpan.Zero,
            .OBLIGADOFINTARDE = TimeSpan.Zero, .HABITUALFINTARDE = TimeSpan.Zero, .POSIBLEFINTARDE = TimeSpan.Zero,
            .TRAMO1INICIO = TimeSpan.Zero, .TRAMO1FIN = TimeSpan.Zero, .TRAMO2INICIO = TimeSpan.Zero, .TRAMO2FIN = TimeSpan.Zero})
        bd.HORARIOS.AddObject(horario)
        ' The save assigns IDHORARIO, which the next line copies by value.
        bd.SaveChanges()
        p.HORARIOSPERSONAS.Add(New HORARIOSPERSONAS With {.IDHORARIO = horario.IDHORARIO, .FECHAINICIO = #1/1/2031#, .FECHAFIN = #12/31/2031#})
        ' Monday from 08:00 to 15:00 is seven hours, exactly the hours due. Tuesday from 08:30 to
        ' 14:30 is six hours, one short.
        For Each h In {#3/3/2031 8:00:00 AM#, #3/3/2031 3:00:00 PM#, #3/4/2031 8:30:00 AM#, #3/4/2031 2:30:00 PM#}
            p.PICADAS.Add(New PICADAS With {.HORA = h})
        Next
        ' Commits the person, the schedule link and the punches, so IDPERSONA is set for the tests
        ' that look up HORASMES by it.
        bd.SaveChanges()
        Return p
    End Function

    Private Shared Function PlantillaXhtml() As PLANTILLAS
        Return New PLANTILLAS With {.CODIGO = "PICADAS", .FICHEROS = New FICHEROS With {.FICHERO = Encoding.UTF8.GetBytes(PlantillaPicadas)}}
    End Function

    ''' <summary>The punches listing of p from desde to hasta (the month not closed), as XHTML.</summary>
    Private Shared Function Listado(bd As parlamentoEntities, p As PERSONAS, desde As Date, hasta As Date) As String
        Dim fichero = Path.GetTempFileName()
        ' ActualizoMes is False, so no month is closed; the absence test checks that no HORASMES
        ' row is left.
        Call New GeneraXHTMLPicadasEF(PlantillaXhtml()).Generar(bd, desde, hasta, False, New List(Of PERSONAS) From {p}, fichero)
        Dim html = File.ReadAllText(fichero)
        File.Delete(fichero)
        Return html
    End Function

    ''' <summary>Puts p's schedule on a new afternoon shift (an enumeration described "TARDE") and returns it.</summary>
    Private Shared Function TurnoDeTarde(bd As parlamentoEntities, p As PERSONAS) As HORARIOSPERSONAS
        ' The shift is saved first so that IDENUMERACION exists before it is copied to IDTURNO.
        ' The change to the schedule row is left for the caller to save. Single requires exactly
        ' one schedule row, as PersonaConPicadas leaves it.
        Dim turno As New ENUMERACIONES With {.CODIGO = "TUR." & p.NOMBRE, .DESCRIPCION = "TARDE"}
        bd.ENUMERACIONES.AddObject(turno)
        bd.SaveChanges()
        Dim hp = p.HORARIOSPERSONAS.Single()
        hp.IDTURNO = turno.IDENUMERACION
        Return hp
    End Function

    ''' <summary>A new incidence described descripcion whose type (its enumeration) is described tipo.</summary>
    Private Shared Function IncidenciaDeTipo(bd As parlamentoEntities, codigo As String, descripcion As String, tipo As String) As INCIDENCIASCONTROLHORARIO
        ' Saved at once because callers link the incidence by IDINCIDENCIA, not by navigation.
        Dim i As New INCIDENCIASCONTROLHORARIO With {.CODIGO = codigo, .DESCRIPCION = descripcion, .ENUMERACIONES = New ENUMERACIONES With {.CODIGO = "TIPINC." & codigo, .DESCRIPCION = tipo}}
        bd.INCIDENCIASCONTROLHORARIO.AddObject(i)
        bd.SaveChanges()
        Return i
    End Function

    ' The punches listing (ucPicadasEF)
    <Fact>
    Public Sub PicadasDeDosDiasDanLasHorasDelDiaYElSaldoYCierranElMes()
        Dim id As Integer
        Dim fichero = Path.GetTempFileName()
        Using bd = Conexion()
            Dim p = PersonaConPicadas(bd)
            p.ENUMERACIONES6.DESCRIPCION = "ÁREA " & p.NOMBRE
            ' The schedule ends on the last day listed, which still has it.
            p.HORARIOSPERSONAS.Single().FECHAFIN = #3/4/2031#
            ' The id is kept because p belongs to this context, and the month check below uses a
            ' new one.
            id = p.IDPERSONA
            ' ActualizoMes True closes the month. The first element returned is the hours due, 2 ×
            ' 7:00 = 14:00, compared in ticks.
            Dim r = New GeneraXHTMLPicadasEF(PlantillaXhtml()).Generar(bd, #3/3/2031#, #3/4/2031#, True, New List(Of PERSONAS) From {p}, fichero)
            Assert.Equal(Hora("14:00").Ticks, r(0))
        End Using
        Dim html = File.ReadAllText(fichero)
        File.Delete(fichero)
        Assert.Contains("<h3>LISTADOS, P", html)
        ' Accented capitals are written as complete XHTML entities.
        Assert.Contains("<h2>&Aacute;REA P", html)
        Assert.Contains("<tr><td>03/03/2031</td><td>15:00</td><td>07:00</td><td>07:00</td><td></td>", html)
        Assert.Contains("<tr><td>04/03/2031</td><td>14:30</td><td>07:00</td><td>06:00</td><td>-01:00</td>", html)
        ' The totals are 14:00 due and 7:00 + 6:00 = 13:00 worked, so the balance is 13:00 - 14:00
        ' = -1:00, with the hours unpadded as Datostot writes them.
        Assert.Contains("<tr><td>TOTAL 14:00</td><td>13:00</td><td>SALDO -1:00</td></tr>", html)
        Using bd = Conexion()
            ' A new context shows that the closed month was committed, with the balance stored as
            ' ticks in the _D column.
            Dim mes = bd.HORASMES.Single(Function(x) x.IDPERSONA = id)
            Assert.Equal(#3/3/2031#, mes.FECHAINICIO)
            Assert.Equal(Hora("14:00"), mes.HORASJORNADAHABITUAL.Value)
            Assert.Equal(Hora("13:00"), mes.HORASTRABAJADASJORNADAHABITUAL.Value)
            Assert.Equal(Hora("-01:00").Ticks, CLng(mes.SALDOJORNADAHABITUAL_D.Value))
        End Using
    End Sub

    <Fact>
    Public Sub UnDiaLaborableSinPicadasNiAsistenciaSeCuentaAusente()
        Dim html As String
        Using bd = Conexion()
            Dim p = PersonaConPicadas(bd)
            ' Tuesday has six punched hours. Wednesday has no punch and no attendance record.
            html = Listado(bd, p, #3/4/2031#, #3/5/2031#)
            Assert.False(bd.HORASMES.Any(Function(x) x.IDPERSONA = p.IDPERSONA))
        End Using
        Assert.Contains("<td>AUSENTE</td>", html)
        ' Both days are due, 14:00, but only Tuesday's 6:00 is worked, so the balance is 6:00 -
        ' 14:00 = -8:00.
        Assert.Contains("<tr><td>TOTAL 14:00</td><td>6:00</td><td>SALDO -8:00</td></tr>", html)
    End Sub

    <Fact>
    Public Sub UnTurnoDeTardeSinPicadasConAsistenciaEsperaLasHorasDeLaTarde()
        Dim html As String
        Using bd = Conexion()
            Dim p = PersonaConPicadas(bd)
            Dim idHorario = TurnoDeTarde(bd, p).IDHORARIO
            ' The afternoon gets five hours due, while the morning keeps its seven.
            bd.EXCEPCIONESHORARIOS.Single(Function(x) x.IDHORARIO = idHorario).HORASTRABAJOTARDE = Hora("05:00")
            ' An attendance record of a NORMAL-type incidence covers a day that has no punches.
            Asistencia(p, IncidenciaDeTipo(bd, "N" & p.NOMBRE, "NORMAL", "NORMAL"), #3/5/2031#)
            bd.SaveChanges()
            html = Listado(bd, p, #3/5/2031#, #3/5/2031#)
        End Using
        ' The row has no exit time and shows 05:00 due, the afternoon hours of the TARDE shift,
        ' not the morning's 07:00.
        Assert.Contains("<tr><td>05/03/2031</td><td></td><td>05:00</td>", html)
    End Sub

    <Fact>
    Public Sub LasHorasExtrasDeTardeSumanLosDosTramosDelDia()
        Dim html As String
        Using bd = Conexion()
            Dim p = PersonaConPicadas(bd)
            Dim hp = TurnoDeTarde(bd, p)
            hp.APLICAFACTPERSONHAB = True
            hp.HORAINICIOEXTRA1 = TimeSpan.Zero
            hp.HORAINICIOEXTRA2 = TimeSpan.Zero
            Dim idHorario = hp.IDHORARIO
            Dim h = bd.EXCEPCIONESHORARIOS.Single(Function(x) x.IDHORARIO = idHorario)
            ' The afternoon runs 16:00 to 18:00 with two hours due. Extra section one is 18:00 to
            ' 19:00 at factor 1.5, and section two is 19:00 to 21:00 at factor 2.
            h.POSIBLEINICIOTARDE = Hora("15:30") : h.HABITUALINICIOTARDE = Hora("16:00") : h.OBLIGADOINICIOTARDE = Hora("16:00")
            h.OBLIGADOFINTARDE = Hora("17:00") : h.HABITUALFINTARDE = Hora("18:00") : h.POSIBLEFINTARDE = Hora("18:00") : h.HORASTRABAJOTARDE = Hora("02:00")
            h.TRAMO1INICIO = Hora("18:00") : h.TRAMO1FIN = Hora("19:00") : h.TRAMO1FACTOR = 1.5
            h.TRAMO2INICIO = Hora("19:00") : h.TRAMO2FIN = Hora("21:00") : h.TRAMO2FACTOR = 2
            ' Punches at 16:00 and 20:30 put 1:00 in section one (× 1.5 = 1:30) and 1:30 in
            ' section two (× 2 = 3:00). The last column shows their sum, 04:30.
            For Each d In {#3/10/2031 4:00:00 PM#, #3/10/2031 8:30:00 PM#}
                p.PICADAS.Add(New PICADAS With {.HORA = d})
            Next
            bd.SaveChanges()
            html = Listado(bd, p, #3/10/2031#, #3/10/2031#)
        End Using
        Assert.Contains("<td>04:30</td></tr>", html)
    End Sub

    <Fact>
    Public Sub UnasPicadasDeHoraExtraTrasElPrimerTramoSoloCuentanElSegundo()
        Dim html As String
        Using bd = Conexion()
            Dim p = PersonaConPicadas(bd)
            p.HORARIOSPERSONAS.Single().FACTOREXTRA2 = 2
            Dim idHorario = p.HORARIOSPERSONAS.Single().IDHORARIO
            Dim h = bd.EXCEPCIONESHORARIOS.Single(Function(x) x.IDHORARIO = idHorario)
            h.TRAMO1INICIO = Hora("18:00") : h.TRAMO1FIN = Hora("19:00") : h.TRAMO1FACTOR = 1.5
            h.TRAMO2INICIO = Hora("19:00") : h.TRAMO2FIN = Hora("21:00") : h.TRAMO2FACTOR = 2
            ' The incidence's type enumeration is described EXTRA, and it marks the two late
            ' punches as overtime.
            Dim extra = IncidenciaDeTipo(bd, "E" & p.NOMBRE, "PICADA HORA EXTRA", "EXTRA")
            p.PICADAS.Add(New PICADAS With {.HORA = #3/11/2031 8:00:00 AM#})
            p.PICADAS.Add(New PICADAS With {.HORA = #3/11/2031 3:00:00 PM#})
            ' This overtime pair lies wholly inside section two, after section one has ended.
            p.PICADAS.Add(New PICADAS With {.HORA = #3/11/2031 7:30:00 PM#, .IDINCIDENCIA = extra.IDINCIDENCIA})
            p.PICADAS.Add(New PICADAS With {.HORA = #3/11/2031 8:30:00 PM#, .IDINCIDENCIA = extra.IDINCIDENCIA})
            bd.SaveChanges()
            html = Listado(bd, p, #3/11/2031#, #3/11/2031#)
        End Using
        Assert.Contains("<td>03:00</td></tr>", html)
    End Sub

    ' Error mails to support (through the error path of the punches listing)
    <Fact>
    Public Sub CerrarDosVecesElMismoMesFallaYDejaUnCorreoDeAviso()
        Using bd = Conexion()
            Dim p = PersonaConPicadas(bd)
            Dim personas = New List(Of PERSONAS) From {p}
            Dim fichero = Path.GetTempFileName()
            ' The first call closes the month, and its HORASMES row is committed.
            Call New GeneraXHTMLPicadasEF(PlantillaXhtml()).Generar(bd, #3/3/2031#, #3/4/2031#, True, personas, fichero)
            ' The second close of the same month fails. Assert.Throws demands the exact type
            ' Exception, not a subclass.
            Dim ex = Assert.Throws(Of Exception)(Sub() Call New GeneraXHTMLPicadasEF(PlantillaXhtml()).Generar(bd, #3/3/2031#, #3/4/2031#, True, personas, fichero))
            File.Delete(fichero)
            Assert.StartsWith("Existe Horas Mes de " & p.APELLIDOSNOMBRE, ex.Message)
            ' The error path queued a mail whose body holds the person's name. Its subject is
            ' GeneraRegistroCorreoExcepcion's prefix followed by the routine name the listing
            ' passes.
            Dim correo = bd.CORREOS.ToList().Single(Function(x) x.CUERPO.Contains(p.APELLIDOSNOMBRE))
            Assert.Equal("Mensaje Automático. Error en En GeneraXHTMLPicadasEF", correo.ASUNTO)
            Assert.Equal("pruebas@parlamento.example", correo.REMITENTE)
        End Using
    End Sub

    ' Error mails to support
    <Fact>
    Public Sub UnaExcepcionQuedaEnCORREOSConSuPilaParaSoporte()
        Dim marca = Guid.NewGuid().ToString("N")
        Dim ex As Exception
        Try
            ' Throwing gives the outer exception a stack trace. The inner exception is never
            ' thrown, but ex.ToString carries its marker message into the mail body.
            Throw New InvalidOperationException("fuera", New ApplicationException(marca))
        Catch e As Exception
            ex = e
        End Try
        ' This sets shared state: the mail body starts with this user, and the value stays set
        ' after the test.
        Utilidades.Usuario = "Ramiro"
        ' With no context passed, the routine opens its own connection, saves the mail and
        ' disposes the connection, so the new context below can read the mail.
        GeneraXHTMLPicadasEF.GeneraRegistroCorreoExcepcion(Nothing, ex, "ucPrueba")
        Using bd = Conexion()
            Dim correo = bd.CORREOS.ToList().Single(Function(x) x.CUERPO.Contains(marca))
            Assert.Equal("Mensaje Automático. Error en ucPrueba", correo.ASUNTO)
            Assert.Equal("avisos@soporte.example", correo.DESTINATARIO)
            Assert.Equal(bd.CUENTASCORREO.Single(Function(c) c.CODIGO = "JALBEREN").IDCUENTA, correo.IDCUENTA.Value)
            Assert.StartsWith("Usuario: Ramiro", correo.CUERPO)
            Assert.Contains("StackTrace: ", correo.CUERPO)
        End Using
    End Sub

    ' The overtime listing (ucSalHor)
    <Fact>
    Public Sub HorasExtrasDelPeriodoYSaldoNegativo()
        Using bd = Conexion()
            Dim p = NuevaPersona(bd)
            ' The two May records net -2:00 + 0:30 = -1:30; the June record lies after the period.
            p.HORASEXTRAS.Add(New HORASEXTRAS With {.FECHAHORAINICIO = #5/10/2031 9:00:00 AM#, .HORASASUMAR = Hora("-02:00")})
            p.HORASEXTRAS.Add(New HORASEXTRAS With {.FECHAHORAINICIO = #5/20/2031 9:00:00 AM#, .HORASASUMAR = Hora("00:30")})
            p.HORASEXTRAS.Add(New HORASEXTRAS With {.FECHAHORAINICIO = #6/2/2031 9:00:00 AM#, .HORASASUMAR = Hora("00:45")})
            bd.SaveChanges()
        End Using
        Using bd = Conexion()
            ' Finds the person again as the newest row with the surname that NuevaPersona gives.
            Dim p = bd.PERSONAS.OrderByDescending(Function(x) x.IDPERSONA).First(Function(x) x.APELLIDOS = "LISTADOS")
            ' No context is passed; the records are reached through the person's HORASEXTRAS
            ' collection.
            Dim l = Listados.ObtieneHorasExtras(New List(Of PERSONAS) From {p}, #5/1/2031#, #5/31/2031#)
            Assert.Equal(2, l.Count)
            ' LibreAlfabetico2 also counts the later record: -1:30 + 0:45 = -0:45.
            Assert.Equal("-01:30", p.LibreAlfabetico1)
            Assert.Equal("-00:45", p.LibreAlfabetico2)
        End Using
    End Sub

    <Fact>
    Public Sub ElTotalCuentaTodoElUltimoDiaPeroLaListaSoloHastaSuHora()
        ' The person is never saved, so this test does not touch the database.
        Dim p As New PERSONAS
        p.HORASEXTRAS.Add(New HORASEXTRAS With {.FECHAHORAINICIO = #5/10/2031#, .HORASASUMAR = Hora("00:45"), .HORASASUMAR_D = Hora("00:45").Ticks})
        p.HORASEXTRAS.Add(New HORASEXTRAS With {.FECHAHORAINICIO = #5/31/2031 6:00:00 PM#, .HORASASUMAR = Hora("1.05:30"), .HORASASUMAR_D = Hora("1.05:30").Ticks})
        Dim l = Listados.ObtieneHorasExtras(New List(Of PERSONAS) From {p}, #5/1/2031#, #5/31/2031#)
        ' Only the first record is listed, because the second starts at 18:00 on the last day.
        ' Both totals still count it: 0:45 + 29:30 = 30:15.
        Assert.Equal(#5/10/2031#, l.Single().FECHAHORAINICIO.Value)
        Assert.Equal("30:15", p.LibreAlfabetico1)
        Assert.Equal("30:15", p.LibreAlfabetico2)
    End Sub

    ''' <summary>
    ''' Returns an existing saved incidence with this code and creates one only when none exists,
    ''' because these tests commit their data. When the incidence already exists, dias and horas are
    ''' ignored.
    ''' </summary>
    Private Shared Function Incidencia(bd As parlamentoEntities, codigo As String, dias As Integer?, horas As TimeSpan?) As INCIDENCIASCONTROLHORARIO
        Dim i = bd.INCIDENCIASCONTROLHORARIO.FirstOrDefault(Function(x) x.CODIGO = codigo)
        If i Is Nothing Then
            i = New INCIDENCIASCONTROLHORARIO With {.CODIGO = codigo, .DESCRIPCION = codigo, .NUMEROMAXOCURRENCIASDIAS = dias, .NUMEROMAXOCURRENCIASHORAS = horas}
            bd.INCIDENCIASCONTROLHORARIO.AddObject(i)
            bd.SaveChanges()
        End If
        Return i
    End Function

    Private Shared Sub Asistencia(p As PERSONAS, i As INCIDENCIASCONTROLHORARIO, fecha As Date, Optional horas As TimeSpan? = Nothing)
        ' Covers a single day, since FECHAOCURRENCIAFIN stays empty. The hours go to the TimeSpan
        ' column and, as ticks, to the _D column. The caller saves.
        p.ASISTENCIAS.Add(New ASISTENCIAS With {.IDINCIDENCIACONTROLHORARIO = i.IDINCIDENCIA, .FECHAINICIO = fecha, .FECHAOCURRENCIA = fecha,
                          .HORASTRABAJADASMAÑANA = horas, .HORASTRABAJADASMAÑANA_D = If(horas, TimeSpan.Zero).Ticks, .HORASTRABAJADASTARDE_D = 0})
    End Sub

    ' The vacation, personal days and hours listing (ucVaApCo)
    <Fact>
    Public Sub VacacionesAsuntosPropiosYHorasDeConciliacionDelAño()
        Using bd = Conexion()
            Dim va = Incidencia(bd, "VA37", 22, Nothing), ap = Incidencia(bd, "AP37", 6, Nothing)
            Dim conc = Incidencia(bd, "37CONC", Nothing, Hora("10:00")), cfau = Incidencia(bd, "37CFAU", Nothing, Nothing)
            Dim p = NuevaPersona(bd)
            ' Six administration trienios in group A1 and zero in every other group, set by
            ' property name through reflection.
            p.TRIENIOSADMINISTRACIONA1 = 6
            For Each t In {"A2", "C1", "C2", "E"}
                GetType(PERSONAS).GetProperty("TRIENIOSADMINISTRACION" & t).SetValue(p, 0)
            Next
            For Each t In {"A1", "A2", "C1", "C2", "E"}
                GetType(PERSONAS).GetProperty("TRIENIOSPARLAMENTO" & t).SetValue(p, 0)
            Next
            ' Three weekdays and a Saturday.
            For Each d In {#3/2/2037#, #3/3/2037#, #3/4/2037#, #3/7/2037#}
                Asistencia(p, va, d)
            Next
            Asistencia(p, ap, #4/6/2037#)
            Asistencia(p, conc, #4/7/2037#, Hora("01:30"))
            Asistencia(p, cfau, #4/8/2037#, Hora("00:45"))
            bd.SaveChanges()
            Dim r = Listados.ObtieneDatosVacAsPrCon(bd, 2037, New List(Of PERSONAS) From {p}).Single()
            Assert.Equal(p.APELLIDOSNOMBRE, r.LibreAlfabetico10)
            ' Holidays: 3 working days used (the Saturday is left out), 22 + 1 for 6 trienios, 20 left.
            Assert.Equal({"3", "23", "20"}, {r.LibreAlfabetico1, r.LibreAlfabetico2, r.LibreAlfabetico3})
            ' Personal days: 6 + 2 for more than 5 trienios.
            Assert.Equal({"1", "8", "7"}, {r.LibreAlfabetico4, r.LibreAlfabetico5, r.LibreAlfabetico6})
            ' The conciliation hours used add the 37CONC and 37CFAU records: 1:30 + 0:45 = 2:15 of
            ' 10:00, leaving 7:45.
            Assert.Equal({"02:15", "10:00", "07:45"}, {r.LibreAlfabetico7, r.LibreAlfabetico8, r.LibreAlfabetico9})
        End Using
    End Sub

    ' The absentees listing (ucLisAusen)
    <Fact>
    Public Sub ListadoDeAusenciasEnPdfConLaPlantillaLISAUSEN()
        Dim nombre As String
        Using bd = Conexion()
            Dim p = PersonaConPicadas(bd)
            nombre = p.APELLIDOSNOMBRE
            ' The range is Monday to Sunday of one week, and the person has punches on Monday and
            ' Tuesday only.
            Dim lista = Listados.ObtieneAusenciasEF(bd, New List(Of PERSONAS) From {p}, #3/3/2031#, #3/9/2031#)
            Dim ausencias = lista.Single().LisPerAuse.Single().LisAusencias
            ' Monday 3 and Tuesday 4 have punches; the weekend is not a working day.
            Assert.Equal({#3/5/2031#, #3/6/2031#, #3/7/2031#}, ausencias.Select(Function(a) a.Fecha))
            Using pdf = Listados.ObtienePDF(bd.PLANTILLAS.First(Function(x) x.CODIGO = "LISAUSEN"), lista)
                Using doc = UglyToad.PdfPig.PdfDocument.Open(pdf.ToArray())
                    ' The words of every page are joined with single spaces, so each row reads as
                    ' a date followed by its reason.
                    Dim texto = String.Join(" ", doc.GetPages().Select(Function(pg) String.Join(" ", pg.GetWords().Select(Function(w) w.Text))))
                    Assert.Contains("LISTADO DE AUSENCIAS", texto)
                    Assert.Contains("DEPARTAMENTO " & p.NOMBRE, texto)
                    Assert.Contains("05/03/2031 AUSENTE 06/03/2031 AUSENTE 07/03/2031 AUSENTE", texto)
                End Using
            End Using
        End Using
    End Sub

End Class
