Imports System.IO
Imports System.Xml.Linq
Imports bdParlamento
Imports GestionParlamento
Imports Xunit

Namespace ControlHorarioAsistencias

    ' Attendance records, the punches listing from the menu and the schedule copy, on a
    ' person with a 08:00-15:00 schedule and the punches of April 2041, inside a transaction that is rolled back.
    Public Class AsistenciasHorariosTests

        Private Shared Function Hora(h As String) As TimeSpan
            Return TimeSpan.Parse(h)
        End Function

        ''' <summary>An incidence of the seeded type "NORMAL" (group TICH, as ucIncidenciaControlHorario's combo offers it; the
        ''' listing reads its type) that counts the schedule's hours as worked.</summary>
        Private Shared Function Incidencia(bd As parlamentoEntities, codigo As String, descripcion As String) As INCIDENCIASCONTROLHORARIO
            Return New INCIDENCIASCONTROLHORARIO With {.CODIGO = codigo, .DESCRIPCION = descripcion, .COMPENSAHORASHORARIO = True,
                .ENUMERACIONES = bd.ENUMERACIONES.First(Function(x) x.GRUPOSENUMERACIONES.GRUPO = "TICH" AndAlso x.DESCRIPCION = "NORMAL")}
        End Function

        ''' <summary>
        ''' A listable person of the department dep with a 08:00-15:00 schedule (all of 2041) and the punches of April 2041
        ''' (08:00 and 15:00 each working day) but for: Wednesday 3 with only the 08:00 punch, Thursday 4 a holiday, the week
        ''' of the 8th on vacation (one record a day, as the copy action leaves them) and the week of the 15th absent.
        ''' </summary>
        Private Shared Function PersonaDeAbril(bd As parlamentoEntities, dep As ENUMERACIONES, vacaciones As INCIDENCIASCONTROLHORARIO) As PERSONAS
            Dim p As New PERSONAS With {.NOMBRE = "ABRIL", .APELLIDOS = "HORARIO", .NIF = "41000000A", .LISTABLEPARAELHORARIO = True, .ENUMERACIONES6 = dep}
            bd.PERSONAS.AddObject(p)
            Dim h As New HORARIOS With {.DESCRIPCION = "MAÑANAS 08:00-15:00"}
            Dim z = TimeSpan.Zero
            h.EXCEPCIONESHORARIOS.Add(New EXCEPCIONESHORARIOS With {.DESCRIPCION = h.DESCRIPCION,
                .POSIBLEINICIOMAÑANA = Hora("07:30"), .HABITUALINICIOMAÑANA = Hora("08:00"), .OBLIGADOINICIOMAÑANA = Hora("09:00"),
                .OBLIGADOFINMAÑANA = Hora("14:00"), .HABITUALFINMAÑANA = Hora("15:00"), .POSIBLEFINMAÑANA = Hora("15:30"),
                .HORASTRABAJOMAÑANA = Hora("07:00"), .HORASTRABAJOTARDE = z, .POSIBLEINICIOTARDE = z, .HABITUALINICIOTARDE = z, .OBLIGADOINICIOTARDE = z,
                .OBLIGADOFINTARDE = z, .HABITUALFINTARDE = z, .POSIBLEFINTARDE = z, .TRAMO1INICIO = z, .TRAMO1FIN = z, .TRAMO2INICIO = z, .TRAMO2FIN = z})
            bd.HORARIOS.AddObject(h)
            If Not bd.FIESTAS.Any(Function(x) x.FECHA = #4/4/2041#) Then bd.FIESTAS.AddObject(New FIESTAS With {.FECHA = #4/4/2041#})
            bd.SaveChanges()
            p.HORARIOSPERSONAS.Add(New HORARIOSPERSONAS With {.IDHORARIO = h.IDHORARIO, .FECHAINICIO = #1/1/2041#})
            For d = 1 To 30
                Dim dia = New Date(2041, 4, d)
                If dia.DayOfWeek = DayOfWeek.Saturday OrElse dia.DayOfWeek = DayOfWeek.Sunday OrElse d = 4 OrElse (d >= 15 AndAlso d <= 19) Then Continue For
                If d >= 8 AndAlso d <= 12 Then
                    p.ASISTENCIAS.Add(New ASISTENCIAS With {.INCIDENCIASCONTROLHORARIO = vacaciones,
                                      .FECHAOCURRENCIA = dia, .FECHAOCURRENCIAFIN = dia, .NUMERODEDIAS = 1})
                    Continue For
                End If
                p.PICADAS.Add(New PICADAS With {.HORA = dia.AddHours(8)})
                If d <> 3 Then p.PICADAS.Add(New PICADAS With {.HORA = dia.AddHours(15)})
            Next
            bd.SaveChanges()
            Return p
        End Function

        ' A new attendance record saved as ApCabLin saves it, then ucAsistencia's after-save step logs it as
        ' "ACEPTADA" (the seeded state) by the session's user, in the column the screen's states grid shows.
        <Fact>
        Public Sub UnaAsistenciaGuardadaQuedaAceptadaPorElUsuario()
            Using bd = PantallasNominas.NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                Dim p As New PERSONAS With {.NOMBRE = "ASISTENCIA", .APELLIDOS = "ACEPTADA"}
                Dim i As New INCIDENCIASCONTROLHORARIO With {.CODIGO = "PRUEBA.VA41", .DESCRIPCION = "VACACIONES PRUEBA"}
                bd.PERSONAS.AddObject(p) : bd.INCIDENCIASCONTROLHORARIO.AddObject(i)
                bd.SaveChanges()
                Dim ra As New ASISTENCIAS With {.PERSONAS = p, .INCIDENCIASCONTROLHORARIO = i, .FECHA = #4/1/2041#,
                    .FECHAOCURRENCIA = #4/8/2041#, .FECHAOCURRENCIAFIN = #4/12/2041#, .NUMERODEDIAS = 5}
                Dim errores As Hashtable = Nothing
                Assert.False(zendaVex.ProcesoEdicion.Guardar(bd, ra, "ASISTENCIAS", Nothing, Nothing, errores))
                Utilidades.dsc.idUsuario = 1
                RegistrosControlHorario.AñadeEstadoAceptada(bd, ra)
                Dim estado = ra.ESTADOSASISTENCIA.Single
                Assert.True(estado.IDESTADOASISTENCIA > 0)
                Assert.Equal(bd.TIPOSESTADOSASISTENCIA.First(Function(x) x.ESTADO = "ACEPTADA").IDTIPOESTADOASISTENCIA, estado.IDTIPOESTADOASISTENCIA.Value)
                Assert.Equal(bd.USUARIOS.First(Function(x) x.IDUSUARIO = 1).NOMBRE, estado.USUARIO)
                tx.Rollback()
            End Using
        End Sub

        ' The view binds the record's own property names, and the fields ucAsistencia.Eventos reacts to (incidence, start and
        ' end dates) are editors in a tsLayoutItem whose binding reports its updates (ApCabLin's CampoActualizado).
        <Fact>
        Public Sub LaVistaDeLaAsistenciaEditaLosCamposQueElCodigoLee()
            Dim xaml = XDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "src", "ucAsistencia.xaml"))
            Dim editores = xaml.Descendants().Where(Function(e) CStr(e.Attribute("EditValue")) Like "{Binding *").ToList
            Dim campos = editores.Select(Function(e) CStr(e.Attribute("EditValue")).Substring(9).Split(","c, "}"c)(0).Trim).ToList
            Assert.All(campos, Sub(c) Assert.NotNull(GetType(ASISTENCIAS).GetProperty(c)))
            For Each c In {"IDINCIDENCIACONTROLHORARIO", "FECHAOCURRENCIA", "FECHAOCURRENCIAFIN"}
                Dim e = editores(campos.IndexOf(c))
                Assert.Equal("tsLayoutItem", e.Parent.Name.LocalName)
                Assert.Contains("NotifyOnSourceUpdated=True", CStr(e.Attribute("EditValue")))
            Next
            Dim incidencia = editores(campos.IndexOf("IDINCIDENCIACONTROLHORARIO"))
            Assert.NotNull(GetType(INCIDENCIASCONTROLHORARIO).GetProperty(CStr(incidencia.Attribute("ValueMember"))))
        End Sub

        ' The punches listing from the menu: the seeded PICADAS template and the listable persons with a department, by department and name;
        ' a course record on a punched day (HORASDURACION read as a flag) no longer stops the listing.
        <Fact>
        Public Sub ElListadoDePicadasDesdeElMenuTomaLaPlantillaYLasPersonas()
            Dim fichero = Path.GetTempFileName()
            Using bd = PantallasNominas.NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                Dim dep As New ENUMERACIONES With {.CODIGO = "DEP.ABRIL", .DESCRIPCION = "ZZ DEPARTAMENTO ABRIL"}
                Dim p = PersonaDeAbril(bd, dep, Incidencia(bd, "PRUEBA.VA41", "VACACIONES PRUEBA"))
                p.ASISTENCIAS.Add(New ASISTENCIAS With {.INCIDENCIASCONTROLHORARIO = Incidencia(bd, "PRUEBA.CURSO", "CURSO PRUEBA"),
                                  .FECHAOCURRENCIA = #4/2/2041#, .FECHAOCURRENCIAFIN = #4/2/2041#})
                ' Another of the department, with no punches, and four the listing leaves out
                Dim otras = {"ANTES", "BAJA", "NOLISTABLE", "SINHORARIO", "SINDEPARTAMENTO"}.Select(Function(n) New PERSONAS With {.NOMBRE = n, .APELLIDOS = "AAA",
                    .LISTABLEPARAELHORARIO = n <> "NOLISTABLE", .ENUMERACIONES6 = If(n = "SINDEPARTAMENTO", Nothing, dep), .FECHABAJA = If(n = "BAJA", #3/31/2041#, CType(Nothing, Date?))}).ToList
                For Each o In otras
                    If o.NOMBRE <> "SINHORARIO" Then o.HORARIOSPERSONAS.Add(New HORARIOSPERSONAS With {.IDHORARIO = p.HORARIOSPERSONAS.Single.IDHORARIO, .FECHAINICIO = #1/1/2041#, .FECHAFIN = #12/31/2041#})
                    bd.PERSONAS.AddObject(o)
                Next
                bd.SaveChanges()
                Dim personas = RegistrosControlHorario.PersonasListadoPicadas(bd, #4/1/2041#)
                Assert.Equal({otras(0).IDPERSONA, p.IDPERSONA}, personas.Where(Function(x) x.IDDEPARTAMENTO = dep.IDENUMERACION).Select(Function(x) x.IDPERSONA))
                Assert.DoesNotContain(otras(4), personas)
                ' The screen's call (8 arguments), on this department's persons, in the program's culture (the listing
                ' reads back the dates it writes as dd/MM/yyyy)
                Dim pl = bd.PLANTILLAS.First(Function(x) x.CODIGO = "PICADAS")
                Dim cultura = Threading.Thread.CurrentThread.CurrentCulture
                Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
                Try
                    Call New ListadosParlamento.GeneraXHTMLPicadasEF(pl).Generar(bd, #4/1/2041#, #4/30/2041#, False,
                        personas.Where(Function(x) x.IDDEPARTAMENTO = dep.IDENUMERACION).ToList, fichero, True, False)
                Finally
                    Threading.Thread.CurrentThread.CurrentCulture = cultura
                End Try
                tx.Rollback()
            End Using
            Dim html = File.ReadAllText(fichero)
            File.Delete(fichero)
            Assert.Contains("LISTADO DE PICADAS DEL 01-Abril-2041 al 30-Abril-2041", html)
            Assert.True(html.IndexOf("AAA, ANTES") < html.IndexOf("<th colspan=""13"">HORARIO, ABRIL - 41000000A</th>"))
            Assert.Contains("<td>01/04/2041</td><td>15:00</td><td>15:00</td><td>07:00</td><td>07:00</td>", html)
            Assert.Matches("<td>03/04/2041</td><td>08:00</td>(<td[^>]*>[^<]*</td>)*<td>FALTA PICADAS</td></tr>", html)
            Assert.DoesNotContain("<td>04/04/2041</td>", html)
            Assert.Contains("<td>08/04/2041</td><td></td><td></td><td>07:00</td><td>07:00</td>", html)
            Assert.Matches("<td>15/04/2041</td>(<td[^>]*>[^<]*</td>)*<td>AUSENTE</td></tr>", html)
            ' 21 working days of 07:00; 10 punched in full and 5 of vacation
            Assert.Contains("<td>147:00</td><td>105:00</td><td>0:00</td><td>SALDO -42:00</td>", html)
        End Sub

        ' "COPIAR HORARIO ENTRE FECHAS" copies the person's schedule assignment to the dates given, once.
        <Fact>
        Public Sub CopiarElHorarioEntreFechasLoAsignaALasFechasUnaVez()
            Using bd = PantallasNominas.NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                Dim p = PersonaDeAbril(bd, New ENUMERACIONES With {.CODIGO = "DEP.ABRIL", .DESCRIPCION = "DEPARTAMENTO ABRIL"},
                                       Incidencia(bd, "PRUEBA.VA41", "VACACIONES PRUEBA"))
                Dim origen = p.HORARIOSPERSONAS.Single
                origen.FACTORVIESABDOM = 1.5D
                bd.SaveChanges()
                Assert.Equal(1, Comun.CopiaHorarioEntreFechas(bd, origen, #1/1/2042#, #6/30/2042#))
                Dim copia = bd.HORARIOSPERSONAS.Single(Function(x) x.IDPERSONA = p.IDPERSONA And x.IDHORARIOPERSONA <> origen.IDHORARIOPERSONA)
                Assert.Equal(origen.IDHORARIO, copia.IDHORARIO)
                Assert.Equal(1.5D, copia.FACTORVIESABDOM)
                Assert.Equal({#1/1/2042#, #6/30/2042#}, {copia.FECHAINICIO, copia.FECHAFIN.Value})
                Assert.Equal(0, Comun.CopiaHorarioEntreFechas(bd, origen, #1/1/2042#, #6/30/2042#))
                Assert.False(origen.FECHAFIN.HasValue)
                tx.Rollback()
            End Using
        End Sub

    End Class

End Namespace
