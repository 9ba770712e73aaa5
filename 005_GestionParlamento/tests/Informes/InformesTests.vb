Imports bdParlamento
Imports Xunit

Public Class InformesTests

    Private Shared Function Conexion() As parlamentoEntities
        Return Utilidades.NuevaConexion(Utilidades.ObtieneCBD(), NivelLogs.Normal)
    End Function

    Private Shared Function Plantilla(bd As parlamentoEntities, Codigo As String, Layout As String) As bdParlamento.PLANTILLAS
        Dim f As New bdParlamento.FICHEROS With {.DESCRIPCION = Codigo, .NOMBREFICHERO = Codigo & ".xml", .FICHERO = Text.Encoding.UTF8.GetBytes(Layout)}
        Dim p As New bdParlamento.PLANTILLAS With {.CODIGO = Codigo, .DESCRIPCION = Codigo, .FICHEROS = f}
        bd.PLANTILLAS.AddObject(p)
        bd.SaveChanges()
        Return p
    End Function

    ' J51: an unhandled screen error is queued as a CORREOS row for support (account JALBEREN).
    <Fact>
    Public Sub UnErrorNoControladoQuedaEnLaColaDeCorreosDeSoporte()
        Dim rutina = "Prueba" & Guid.NewGuid.ToString("N")
        Dim ex As Exception
        Try
            Throw New InvalidOperationException("fallo interno", New ArgumentException("causa"))
        Catch e As Exception
            ex = e
        End Try
        GestionParlamento.Comun.GeneraRegistroCorreoExcepcion(Nothing, ex, rutina)
        Using bd = Conexion()
            Dim c = bd.CORREOS.ToList.Single(Function(x) x.ASUNTO = "Mensaje Automático. Error en " & rutina)
            Assert.Equal("soporte@correo.example", c.DESTINATARIO)
            Assert.Equal(bd.CUENTASCORREO.First(Function(x) x.CODIGO = "JALBEREN").IDCUENTA, c.IDCUENTA)
            Assert.Contains("fallo interno", c.CUERPO)
            Assert.Contains("causa", c.CUERPO)
        End Using
    End Sub

    ' Bank letter mail merge: the merge record carries the amount in words, the dates and the staff wording.
    <Fact>
    Public Sub LaCartaAlBancoLlevaElImporteEnLetrasYLasFechas()
        Dim ns As New List(Of NOMINAS) From {New NOMINAS With {.AÑO = 2031, .MES = 3, .FECHAINICIO = #3/1/2031#}}
        Dim c = GestionParlamento.CombinacionCorrespondencia.Utilidades.ObtieneCCCartasBanco(ns, Nothing, False, 1234.5, "TIPPER.ALTOCARGO", #3/28/2031#, #3/31/2031#, "ES9121000418450200051332").Single
        Assert.Equal("MIL DOSCIENTOS TREINTA Y CUATRO EUROS CON CINCUENTA CÉNTIMOS", c.ImporteLetra)
        Assert.Equal("MARZO de 2031", c.MesNomina)
        Assert.Equal("28 marzo de 2031", c.FechaEmision)
        Assert.Equal("31 marzo", c.FechaEjecucion)
        Assert.Equal(" diputados de este Parlamento de Welbeno", c.TipoPersonal)
        ' a settlement ignores the staff type; 21 euros is "veintiún"
        Dim l = GestionParlamento.CombinacionCorrespondencia.Utilidades.ObtieneCCCartasBanco(ns, Nothing, True, 21, "TIPPER.ALTOCARGO", #3/28/2031#, #3/31/2031#, "").Single
        Assert.Equal("indemnizaciones de diputados ", l.TipoPersonal)
        Assert.Equal("VEINTIÚN EUROS", l.ImporteLetra)
    End Sub

    ' Payroll summary with its comparison (Informes.ResumenNomina -> Comun.MuestraVariosImpresos): both
    ' templates filled with their own data, joined in one PDF in order.
    <Fact>
    Public Sub ElResumenYSuComparacionSalenEnUnSoloPdf()
        Using bd = Conexion()
            Dim cod = "T13" & Guid.NewGuid.ToString("N").Substring(0, 8)
            Dim p1 = Plantilla(bd, cod & "A", "<XtraReport><DetailBand HeightF=""20""><XRLabel SizeF=""500,18"" Text=""[Descripcion]"" /></DetailBand></XtraReport>")
            Dim p2 = Plantilla(bd, cod & "B", "<XtraReport><DetailBand HeightF=""20""><XRLabel SizeF=""500,18"" Text=""[Descripcion]"" /></DetailBand></XtraReport>")
            Dim resumen As New List(Of GestionParlamento.ResumenNomina) From {New GestionParlamento.ResumenNomina With {.Descripcion = "RESUMEN MARZO"}}
            Dim comparacion As New List(Of GestionParlamento.ResumenNomina) From {New GestionParlamento.ResumenNomina With {.Descripcion = "DIFERENCIAS"}}
            Dim pdf = GestionParlamento.Comun.ObtieneVariosImpresos(bd, {p1, p2}, {resumen, comparacion}, {Nothing, Nothing})
            Dim texto = Text.Encoding.GetEncoding(28591).GetString(pdf)
            Assert.StartsWith("%PDF", texto)
            Assert.Equal(2, Text.RegularExpressions.Regex.Matches(texto, "/Type\s*/Page\b(?!s)").Count)
        End Using
    End Sub

    ' J37: the maternity, reduced-day and unpaid-leave periods that touch the range, per person.
    <Fact>
    Public Sub LosPeriodosDeMaternidadReduccionYPermisoQueTocanElRango()
        Using bd = Conexion()
            Dim a As New PERSONAS With {.NOMBRE = "MATERNIDAD", .APELLIDOS = Guid.NewGuid.ToString("N"), .NIF = "13000001A"}
            Dim b As New PERSONAS With {.NOMBRE = "PERMISO", .APELLIDOS = Guid.NewGuid.ToString("N"), .NIF = "13000002B"}
            Dim c As New PERSONAS With {.NOMBRE = "FUERA", .APELLIDOS = Guid.NewGuid.ToString("N"), .NIF = "13000003C"}
            bd.PERSONAS.AddObject(a) : bd.PERSONAS.AddObject(b) : bd.PERSONAS.AddObject(c)
            bd.SaveChanges()
            bd.MATERNIDADES.AddObject(New bdParlamento.MATERNIDADES With {.IDPERSONA = a.IDPERSONA, .FECHAINICIO = #5/20/2033#, .FECHAFIN = #6/10/2033#})
            bd.REDUCCIONDEJORNADA.AddObject(New REDUCCIONDEJORNADA With {.IDPERSONA = a.IDPERSONA, .FECHAINICIO = #1/1/2033#, .FECHAFIN = #2/1/2033#})
            bd.PERMISOSSINRETRIBUCION.AddObject(New PERMISOSSINRETRIBUCION With {.IDPERSONA = b.IDPERSONA, .FECHAINICIO = #6/15/2033#})
            bd.MATERNIDADES.AddObject(New bdParlamento.MATERNIDADES With {.IDPERSONA = c.IDPERSONA, .FECHAINICIO = #7/1/2033#, .FECHAFIN = #7/31/2033#})
            bd.SaveChanges()

            Dim r = GestionParlamento.ucListadoMatRedPer.ObtieneMaternidades(#6/1/2033#, #6/30/2033#, bd).
                Where(Function(x) {a.IDPERSONA, b.IDPERSONA, c.IDPERSONA}.Contains(x.idPersona)).OrderBy(Function(x) x.PERSONA.NOMBRE).ToList
            Assert.Equal({"MATERNIDAD", "PERMISO"}, r.Select(Function(x) x.PERSONA.NOMBRE))
            Assert.Equal(1, r(0).MATERNIDADES.Count)
            Assert.Empty(r(0).REDUCCIONJORNADA)
            Assert.Equal(1, r(1).PERMISOSSINRETRIBUCION.Count)
        End Using
    End Sub

End Class
