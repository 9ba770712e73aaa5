Imports bdParlamento
Imports Xunit

' Waits with ucCalculoparapagas (group 13 lines of the test project): ucListadoMatRedPer needs PersonaMatRedPer (group 16).
Public Class PagasTests

    ' The maternity, reduced-day and unpaid-leave periods that touch the range, per person.
    <Fact>
    Public Sub LosPeriodosDeMaternidadReduccionYPermisoQueTocanElRango()
        ' No transaction is opened here, so the rows saved below stay in the database; the GUID
        ' surnames keep each run's people apart.
        Using bd = Utilidades.NuevaConexion(Utilidades.ObtieneCBD(), NivelLogs.Normal)
            Dim a As New PERSONAS With {.NOMBRE = "MATERNIDAD", .APELLIDOS = Guid.NewGuid.ToString("N"), .NIF = "13000001A"}
            Dim b As New PERSONAS With {.NOMBRE = "PERMISO", .APELLIDOS = Guid.NewGuid.ToString("N"), .NIF = "13000002B"}
            Dim c As New PERSONAS With {.NOMBRE = "FUERA", .APELLIDOS = Guid.NewGuid.ToString("N"), .NIF = "13000003C"}
            bd.PERSONAS.AddObject(a) : bd.PERSONAS.AddObject(b) : bd.PERSONAS.AddObject(c)
            ' This first save gives a, b and c their IDPERSONA, which the period rows below set
            ' directly rather than through a navigation property.
            bd.SaveChanges()
            ' The range is 1-30 June 2033, and this maternity (20 May-10 June) overlaps its start,
            ' so it counts; a's reduction (January-February) lies wholly before it, so it does
            ' not.
            bd.MATERNIDADES.AddObject(New bdParlamento.MATERNIDADES With {.IDPERSONA = a.IDPERSONA, .FECHAINICIO = #5/20/2033#, .FECHAFIN = #6/10/2033#})
            bd.REDUCCIONDEJORNADA.AddObject(New REDUCCIONDEJORNADA With {.IDPERSONA = a.IDPERSONA, .FECHAINICIO = #1/1/2033#, .FECHAFIN = #2/1/2033#})
            ' This leave has no FECHAFIN, and the test expects it to be listed because it starts
            ' inside the range.
            bd.PERMISOSSINRETRIBUCION.AddObject(New PERMISOSSINRETRIBUCION With {.IDPERSONA = b.IDPERSONA, .FECHAINICIO = #6/15/2033#})
            ' This maternity starts after the range ends, so person c must not appear at all.
            bd.MATERNIDADES.AddObject(New bdParlamento.MATERNIDADES With {.IDPERSONA = c.IDPERSONA, .FECHAINICIO = #7/1/2033#, .FECHAFIN = #7/31/2033#})
            bd.SaveChanges()

            ' The result is narrowed to the three test ids because the database can hold other
            ' people's periods. Ordering by NOMBRE puts MATERNIDAD at index 0 and PERMISO at index
            ' 1.
            Dim r = GestionParlamento.ucListadoMatRedPer.ObtieneMaternidades(#6/1/2033#, #6/30/2033#, bd).
                Where(Function(x) {a.IDPERSONA, b.IDPERSONA, c.IDPERSONA}.Contains(x.idPersona)).OrderBy(Function(x) x.PERSONA.NOMBRE).ToList
            Assert.Equal({"MATERNIDAD", "PERMISO"}, r.Select(Function(x) x.PERSONA.NOMBRE))
            Assert.Equal(1, r(0).MATERNIDADES.Count)
            ' Person a is listed, but its reduction list is empty, so each list holds only the
            ' periods that touch the range.
            Assert.Empty(r(0).REDUCCIONJORNADA)
            Assert.Equal(1, r(1).PERMISOSSINRETRIBUCION.Count)
        End Using
    End Sub

End Class
