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

    ' J46: one CORREOS row per payslip, body from CUNOMI, attachment path of the PDF on the file store
    ' (ordinary payslips under nominas/ordinarias, settlements under nominas/dietas).
    <Fact>
    Public Sub LosCorreosDeNominasLlevanLaRutaDelPdfAdjunto()
        Using bd = Conexion(), bdDestino = Conexion()
            Dim p As New PERSONAS With {.NOMBRE = "NOMINA", .APELLIDOS = Guid.NewGuid.ToString("N"), .NIF = "13000004D", .CORREOELECTRONICO = "persona@correo.example"}
            Dim n As New NOMINAS With {.DESCRIPCION = "MARZO 2031 " & p.APELLIDOS, .AÑO = 2031, .MES = 3}
            bd.PERSONAS.AddObject(p) : bd.NOMINAS.AddObject(n)
            bd.SaveChanges()
            Dim c As New NOMINATRABAJADORCABECERA With {.IDNOMINA = n.IDNOMINAS, .IDPERSONA = p.IDPERSONA}
            bd.NOMINATRABAJADORCABECERA.AddObject(c)
            bd.SaveChanges()

            GestionParlamento.CorreosNominas.GeneraCorreos(bd, bdDestino, New List(Of NOMINATRABAJADORCABECERA) From {c}, False)
            GestionParlamento.CorreosNominas.GeneraCorreos(bd, bdDestino, New List(Of NOMINATRABAJADORCABECERA) From {c}, True)

            Dim correos = bdDestino.CORREOS.Where(Function(x) x.CODIGOAPLICACION = "CORREOSNOMINAS" And x.IDAPLICACION = c.IDNOMINATRABAJADOR).OrderBy(Function(x) x.IDCORREOS).ToList
            Assert.Equal(2, correos.Count)
            Assert.Equal("Nómina Mes " & n.DESCRIPCION, correos(0).ASUNTO)
            Assert.Equal("nominas/ordinarias/2031/03/203103-" & p.IDPERSONA & ".pdf", correos(0).RUTAFICHEROADJUNTO)
            Assert.Contains("Adjunto remitimos recibo de nómina correspondiente a " & n.DESCRIPCION, correos(0).CUERPO)
            Assert.Equal("persona@correo.example", correos(0).DESTINATARIO)
            Assert.Equal(bd.CUENTASCORREO.First(Function(x) x.CODIGO = "DEFECTO").IDCUENTA, correos(0).IDCUENTA)
            Assert.Equal("Liquidación Mes " & n.DESCRIPCION, correos(1).ASUNTO)
            Assert.Equal("nominas/dietas/2031/03/203103-" & p.IDPERSONA & ".pdf", correos(1).RUTAFICHEROADJUNTO)
        End Using
    End Sub

    ' J34: the social fund's yearly sheet (the 2017 routine, which 2018 and later reuse with their own
    ' reference dates): one row per person who joined by the end of the year, with the post of 1 July
    ' (12 ordinary + 2 extra amounts) and the administration trienios at the rates of VALORESNOMINA (12 + 2 times). Year 1991 keeps other tests' persons out.
    <Fact>
    Public Sub LaHojaDelFondoSocialSumaElPuestoDeJulioYLaAntiguedad()
        Const Año = 1991
        Dim carpeta = IO.Path.Combine(IO.Path.GetTempPath(), "i13" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(carpeta)
        Dim anterior = Environment.CurrentDirectory
        Using bd = Conexion()
            For Each d In {"PRODUCTIVIDAD", "FONDO ACCION SOCIAL"}
                If Not bd.CONCEPTOSGENERALES.Any(Function(x) x.DESCRIPCION = d) Then bd.CONCEPTOSGENERALES.AddObject(New CONCEPTOSGENERALES With {.DESCRIPCION = d})
            Next
            ' the payroll values of 1 January of the next year: every rate 0 (the routine multiplies them) but the A1 trienio
            Dim Valores = Sub(Fecha As Date)
                              Dim vs = bd.VALORESNOMINA.Where(Function(x) x.FECHAINCIO = Fecha).ToList
                              If vs.Count = 0 Then vs.Add(New VALORESNOMINA With {.FECHAINCIO = Fecha}) : bd.VALORESNOMINA.AddObject(vs(0))
                              For Each v In vs
                                  For Each pr In GetType(VALORESNOMINA).GetProperties().Where(Function(x) x.PropertyType Is GetType(Decimal?))
                                      If pr.GetValue(v) Is Nothing Then pr.SetValue(v, CType(0D, Decimal?))
                                  Next
                                  v.TRIADMA1 = 40 : v.TRIADMA1X = 30
                              Next
                          End Sub
            Valores(New Date(Año + 1, 1, 1))
            Valores(New Date(Año + 2, 1, 1))
            bd.SaveChanges()
            Dim sexo As New ENUMERACIONES With {.CODIGO = "T13.SEXO", .DESCRIPCION = "MUJER"}
            Dim tipo As New ENUMERACIONES With {.CODIGO = "T13.TIPO", .DESCRIPCION = "FUNCIONARIO"}
            Dim grupo As New ENUMERACIONES With {.CODIGO = "T13.GRUPO", .DESCRIPCION = "A1"}
            bd.ENUMERACIONES.AddObject(sexo) : bd.ENUMERACIONES.AddObject(tipo) : bd.ENUMERACIONES.AddObject(grupo)
            bd.SaveChanges()
            Dim p As New PERSONAS With {.NOMBRE = "FONDO", .APELLIDOS = "AAA" & Guid.NewGuid.ToString("N"), .NIF = "13000005E", .FECHAALTA = New Date(1990, 1, 1),
                .IDSEXO = sexo.IDENUMERACION, .IDTIPO = tipo.IDENUMERACION, .IDGRUPOFUNCIONARIO = grupo.IDENUMERACION}
            ' two administration trienios of group A1, no other (the routine multiplies every counter)
            For Each pr In GetType(PERSONAS).GetProperties().Where(Function(x) x.Name.StartsWith("TRIENIOS") AndAlso x.PropertyType Is GetType(Integer?) AndAlso x.CanWrite)
                pr.SetValue(p, CType(0, Integer?))
            Next
            p.TRIENIOSADMINISTRACIONA1 = 2
            bd.PERSONAS.AddObject(p)
            bd.SaveChanges()
            Dim puesto As New PUESTOSTRABAJO With {.IDPERSONA = p.IDPERSONA, .FECHAINICIO = New Date(Año, 7, 1)}
            bd.PUESTOSTRABAJO.AddObject(puesto)
            bd.SaveChanges()
            bd.CONCEPTOSPUESTOSDETRABAJO.AddObject(New CONCEPTOSPUESTOSDETRABAJO With {.IDPUESTOSTRABAJO = puesto.IDPUESTOSTRABAJO, .IMPORTE = 1000, .EXTRA = False})
            bd.CONCEPTOSPUESTOSDETRABAJO.AddObject(New CONCEPTOSPUESTOSDETRABAJO With {.IDPUESTOSTRABAJO = puesto.IDPUESTOSTRABAJO, .IMPORTE = 500, .EXTRA = True})
            bd.SaveChanges()
            Try
                Environment.CurrentDirectory = carpeta
                GestionParlamento.RetribucionesFondo.RetribucionesTotales2017(bd, Año)
            Finally
                Environment.CurrentDirectory = anterior
            End Try
            ' the code writes "c:\tmp\..." as given: a file of that name in the working folder here
            Dim libro As New DevExpress.Spreadsheet.Workbook
            libro.LoadDocument(IO.File.ReadAllBytes(IO.Path.Combine(carpeta, "c:\tmp\RETRIBUCIONESPARAELFONDO2017.xls")), DevExpress.Spreadsheet.DocumentFormat.Xls)
            Dim h = libro.Worksheets(0)
            Assert.Equal("RETRIBUCIONES  AÑO1991", h.Name)
            Dim fila = Enumerable.Range(2, 200).First(Function(f) h.Cells("A" & f).Value.ToString = "13000005E" AndAlso h.Cells("B" & f).Value.ToString.Contains(p.APELLIDOS))
            Assert.Equal("MUJER", h.Cells("C" & fila).Value.ToString)
            Assert.Equal(13000.0, h.Cells("G" & fila).Value.NumericValue)
            Assert.Equal(2 * 40 * 12 + 2 * 30 * 2, h.Cells("I" & fila).Value.NumericValue)

            ' The next year runs the same routine (as 2018 after 2017) with that year's 1 July post.
            Dim siguiente As New PUESTOSTRABAJO With {.IDPERSONA = p.IDPERSONA, .FECHAINICIO = New Date(Año + 1, 7, 1)}
            bd.PUESTOSTRABAJO.AddObject(siguiente)
            bd.SaveChanges()
            bd.CONCEPTOSPUESTOSDETRABAJO.AddObject(New CONCEPTOSPUESTOSDETRABAJO With {.IDPUESTOSTRABAJO = siguiente.IDPUESTOSTRABAJO, .IMPORTE = 2000, .EXTRA = False})
            bd.SaveChanges()
            Try
                Environment.CurrentDirectory = carpeta
                GestionParlamento.RetribucionesFondo.RetribucionesTotales2017(bd, Año + 1)
            Finally
                Environment.CurrentDirectory = anterior
            End Try
            libro.LoadDocument(IO.File.ReadAllBytes(IO.Path.Combine(carpeta, "c:\tmp\RETRIBUCIONESPARAELFONDO2017.xls")), DevExpress.Spreadsheet.DocumentFormat.Xls)
            h = libro.Worksheets(0)
            Assert.Equal("RETRIBUCIONES  AÑO1992", h.Name)
            fila = Enumerable.Range(2, 200).First(Function(f) h.Cells("B" & f).Value.ToString.Contains(p.APELLIDOS))
            Assert.Equal(24000.0, h.Cells("G" & fila).Value.NumericValue)
        End Using
    End Sub

    ' J39: the loan balances of a payroll: one row per loan payment line with the balance left that month
    ' (template LISAPR); loans started this year after January are also listed apart (E:F, current year).
    <Fact>
    Public Sub ElSaldoDePrestamosDaElSaldoRestanteYLosDelEjercicioCorriente()
        Dim carpeta = IO.Path.Combine(IO.Path.GetTempPath(), "i13" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(carpeta)
        Dim anterior = Environment.CurrentDirectory
        Using bd = Conexion()
            Dim p As New PERSONAS With {.NOMBRE = "PRESTAMO", .APELLIDOS = Guid.NewGuid.ToString("N"), .NIF = "13000006F"}
            Dim n As New NOMINAS With {.DESCRIPCION = "MARZO 2032", .AÑO = 2032, .MES = 3, .FECHAINICIO = #3/1/2032#, .FECHAFIN = #3/31/2032#}
            bd.PERSONAS.AddObject(p) : bd.NOMINAS.AddObject(n)
            bd.SaveChanges()
            Dim c As New NOMINATRABAJADORCABECERA With {.IDNOMINA = n.IDNOMINAS, .IDPERSONA = p.IDPERSONA, .MESNOMINA = 3, .AÑONOMINA = 2032}
            Dim pr As New PRESTAMOS With {.IDPERSONA = p.IDPERSONA, .FECHAINICIO = #2/1/2032#, .IMPORTE = 3000}
            bd.NOMINATRABAJADORCABECERA.AddObject(c) : bd.PRESTAMOS.AddObject(pr)
            bd.SaveChanges()
            bd.NOMINATRABAJADORPAGOESPECIE.AddObject(New NOMINATRABAJADORPAGOESPECIE With {.IDNOMINATRABAJADOR = c.IDNOMINATRABAJADOR, .DESCRIPCION = "PRESTAMO VIVIENDA"})
            bd.AMORTIZACIONESPRESTAMOS.AddObject(New AMORTIZACIONESPRESTAMOS With {.IDPRESTAMO = pr.IDPRESTAMOS, .MES = 3, .AÑO = 2032, .SALDORESTANTE = 2500})
            bd.SaveChanges()
            Dim fichero As String
            Try
                Environment.CurrentDirectory = carpeta
                fichero = GestionParlamento.SaldoPrestamos.GeneraSaldoPrestamos(bd, n.IDNOMINAS)
            Finally
                Environment.CurrentDirectory = anterior
            End Try
            Assert.Equal("c:\tmp\SaldoPrestamosAMarzo2032.xls", fichero)
            Dim libro As New DevExpress.Spreadsheet.Workbook
            libro.LoadDocument(IO.File.ReadAllBytes(IO.Path.Combine(carpeta, fichero)), DevExpress.Spreadsheet.DocumentFormat.Xls)
            Dim h = libro.Worksheets(0)
            Assert.Equal("13000006F", h.Cells("A7").Value.ToString)
            Assert.Equal(2500.0, h.Cells("C7").Value.NumericValue)
            Assert.Equal(2500.0, h.Cells("F7").Value.NumericValue)
        End Using
    End Sub

    ' J42: persons whose post ends on the chosen day are listed (template FINPUESTO) and that post's end date is
    ' cleared (saved by the screen after the file); a post ending another day is left alone.
    <Fact>
    Public Sub ElListadoDeFinDePuestoListaYLiberaLosPuestosQueAcabanEseDia()
        Dim carpeta = IO.Path.Combine(IO.Path.GetTempPath(), "i13" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(carpeta)
        Dim anterior = Environment.CurrentDirectory
        Using bd = Conexion()
            Dim tipo As New ENUMERACIONES With {.CODIGO = "T13.TIPOFIN", .DESCRIPCION = "EVENTUAL"}
            bd.ENUMERACIONES.AddObject(tipo)
            bd.SaveChanges()
            Dim p As New PERSONAS With {.NOMBRE = "FINPUESTO", .APELLIDOS = Guid.NewGuid.ToString("N"), .NIF = "13000007G", .FECHAALTA = #1/1/2030#, .IDTIPO = tipo.IDENUMERACION}
            bd.PERSONAS.AddObject(p)
            bd.SaveChanges()
            Dim acaba As New PUESTOSTRABAJO With {.IDPERSONA = p.IDPERSONA, .FECHAINICIO = #1/1/2030#, .FECHAFIN = #5/31/2034#}
            Dim otro As New PUESTOSTRABAJO With {.IDPERSONA = p.IDPERSONA, .FECHAINICIO = #6/1/2034#, .FECHAFIN = #6/30/2034#}
            bd.PUESTOSTRABAJO.AddObject(acaba) : bd.PUESTOSTRABAJO.AddObject(otro)
            bd.SaveChanges()
            Try
                Environment.CurrentDirectory = carpeta
                GestionParlamento.FinPuesto.GeneraListadoFinPuesto(bd, #5/31/2034#)
            Finally
                Environment.CurrentDirectory = anterior
            End Try
            bd.SaveChanges()
            Dim libro As New DevExpress.Spreadsheet.Workbook
            libro.LoadDocument(IO.File.ReadAllBytes(IO.Path.Combine(carpeta, "c:\tmp\LISTADOFINPUESTO.xls")), DevExpress.Spreadsheet.DocumentFormat.Xls)
            Dim h = libro.Worksheets(0)
            Assert.Equal("13000007G", h.Cells("A2").Value.ToString)
            Assert.Equal("EVENTUAL", h.Cells("G2").Value.ToString)
            Assert.True(h.Cells("A3").Value.IsEmpty)
            Using otra = Conexion()
                Assert.Null(otra.PUESTOSTRABAJO.First(Function(x) x.IDPUESTOSTRABAJO = acaba.IDPUESTOSTRABAJO).FECHAFIN)
                Assert.Equal(#6/30/2034#, otra.PUESTOSTRABAJO.First(Function(x) x.IDPUESTOSTRABAJO = otro.IDPUESTOSTRABAJO).FECHAFIN.Value)
            End Using
        End Using
    End Sub

    ' Menu rows of issue 13's root screens (seed): group 1 reaches them, in their order, by class name.
    <Fact>
    Public Sub ElMenuDelAdministradorLlevaLosInformesYLosCorreos()
        Using bd = Conexion()
            Dim menu = GestionParlamento.Inicio.ObtieneMenu(bd, 1).Where(Function(m) m.ORDEN >= 500 AndAlso m.ORDEN < 600).ToList
            Assert.Equal("ucExcelNomPerConc", menu.First.APLICACION)
            Assert.Contains(menu, Function(m) m.GRUPO = "INFORMES" AndAlso m.APLICACION = "ucRetribucionesCobradasEnUnAño")
            Assert.Contains(menu, Function(m) m.GRUPO = "CORREOS" AndAlso m.APLICACION = "ucEnvioCorreosSaldo")
            Assert.Equal(16, menu.Count)
        End Using
    End Sub

    ' J45/J92: time in office (years, months, days) from the earlier date to the later one: missing days borrow the
    ' month before the later date (February 2024 has 29), or the later date's own month when no month is left.
    <Fact>
    Public Sub ElTiempoEntreDosFechasPideDiasAlMesAnterior()
        Assert.Equal({4, 1, 14}, CType(GestionParlamento.Informes.Calculatiempo(#3/5/2024#, #1/20/2020#), Integer()))
        Assert.Equal({3, 11, 16}, CType(GestionParlamento.Informes.Calculatiempo(#3/5/2024#, #3/20/2020#), Integer()))
        Assert.Equal({0, 0, 0}, CType(GestionParlamento.Informes.Calculatiempo(#3/5/2024#, #3/5/2024#), Integer()))
    End Sub

    ' J43: staff who held posts of more than one post type within the range are listed, each such post once,
    ' by surname; a person who kept one post type is not.
    <Fact>
    Public Sub ElCambioDePuestoListaAQuienTuvoDosTiposDePuestoEnElRango()
        Using bd = Conexion()
            Dim funcionario = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.FUNCIONARIO").IDENUMERACION
            Dim t1 As New TIPOSPUESTOSTRABAJO With {.DESCRIPCION = "T13 AUXILIAR"}
            Dim t2 As New TIPOSPUESTOSTRABAJO With {.DESCRIPCION = "T13 JEFE"}
            bd.TIPOSPUESTOSTRABAJO.AddObject(t1) : bd.TIPOSPUESTOSTRABAJO.AddObject(t2)
            Dim cambia As New PERSONAS With {.NOMBRE = "CAMBIA", .APELLIDOS = Guid.NewGuid.ToString("N"), .NIF = "13000009J", .IDTIPO = funcionario}
            Dim sigue As New PERSONAS With {.NOMBRE = "SIGUE", .APELLIDOS = Guid.NewGuid.ToString("N"), .NIF = "13000010K", .IDTIPO = funcionario}
            bd.PERSONAS.AddObject(cambia) : bd.PERSONAS.AddObject(sigue)
            bd.SaveChanges()
            bd.PUESTOSTRABAJO.AddObject(New PUESTOSTRABAJO With {.IDPERSONA = cambia.IDPERSONA, .IDTIPOPUESTOTRABAJO = t1.IDTIPOPUESTO, .FECHAINICIO = #1/1/2035#, .FECHAFIN = #3/31/2035#})
            bd.PUESTOSTRABAJO.AddObject(New PUESTOSTRABAJO With {.IDPERSONA = cambia.IDPERSONA, .IDTIPOPUESTOTRABAJO = t2.IDTIPOPUESTO, .FECHAINICIO = #4/1/2035#, .FECHAFIN = #12/31/2035#})
            bd.PUESTOSTRABAJO.AddObject(New PUESTOSTRABAJO With {.IDPERSONA = sigue.IDPERSONA, .IDTIPOPUESTOTRABAJO = t1.IDTIPOPUESTO, .FECHAINICIO = #1/1/2035#, .FECHAFIN = #3/31/2035#})
            bd.PUESTOSTRABAJO.AddObject(New PUESTOSTRABAJO With {.IDPERSONA = sigue.IDPERSONA, .IDTIPOPUESTOTRABAJO = t1.IDTIPOPUESTO, .FECHAINICIO = #4/1/2035#, .FECHAFIN = #12/31/2035#})
            bd.SaveChanges()

            Dim l = CType(GestionParlamento.CambiosPuesto.CambioPuesto(#2/1/2035#, #5/31/2035#, bd, "PERSONAL"), List(Of PUESTOSTRABAJO)).
                Where(Function(x) x.IDPERSONA = cambia.IDPERSONA Or x.IDPERSONA = sigue.IDPERSONA).ToList
            Assert.Equal({#1/1/2035#, #4/1/2035#}, l.Select(Function(x) x.FECHAINICIO.Value))
            Assert.All(l, Sub(x) Assert.Equal(cambia.IDPERSONA, x.IDPERSONA))
        End Using
    End Sub

    ' J46/J48: PERSONAS.CORREOELECTRONICOLDAP reads the mail of the directory entry whose employeeID is the NIF
    ' (here a stand-in directory on a free local port, named by the program's LDAP.Servidor setting); an unknown
    ' person gives the error text the screens check.
    <Fact>
    Public Sub ElCorreoDelDirectorioSeLeePorElNif()
        Using ldap As New ServidorLdap(New Dictionary(Of String, String) From {{"13000008H", "nuevo@correo.example"}})
            ' the setting is read once per application domain: a new one with a .config naming the stand-in
            Dim config = IO.Path.Combine(IO.Path.GetTempPath(), "i13" & Guid.NewGuid.ToString("N") & ".config")
            Dim x = XDocument.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
            x.Root.Element("appSettings").Add(New XElement("add", New XAttribute("key", "LDAP.Servidor"), New XAttribute("value", ldap.Ruta)))
            x.Save(config)
            Dim dominio = AppDomain.CreateDomain("ldap", Nothing, New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = config})
            Try
                Dim lector = CType(dominio.CreateInstanceAndUnwrap(GetType(LectorLdap).Assembly.FullName, GetType(LectorLdap).FullName), LectorLdap)
                Assert.Equal("nuevo@correo.example", lector.Lee("13000008H"))
                Assert.Equal("** ERROR EN LA LECTURA LDAP **", lector.Lee("13999999Z"))
            Finally
                AppDomain.Unload(dominio)
            End Try
        End Using
    End Sub

    ' J47: each certificate PDF on the SFTP store (NIF_SURNAME.pdf in certificadosYYYY) gives a person whose
    ' e-mail is queued with that file as attachment.
    <Fact>
    Public Sub LosCertificadosDeRentaDelSftpSeEnvianPorCorreo()
        Using bd = Conexion(), bdCorreos = Conexion()
            Dim p As New PERSONAS With {.NOMBRE = "RENTA", .APELLIDOS = "CERT", .NIF = Guid.NewGuid.ToString("N").Substring(0, 9).ToUpper, .CORREOELECTRONICO = "renta@correo.example"}
            bd.PERSONAS.AddObject(p)
            bd.SaveChanges()
            Dim carpeta = "retribuciones_diputados/borrame/certificados1993"
            Using sftp = Utilidades.ConectaServidorSftp(bd)
                sftp.Connect()
                For Each d In {"retribuciones_diputados", "retribuciones_diputados/borrame", carpeta}
                    If Not sftp.Exists(d) Then sftp.CreateDirectory(d)
                Next
                For Each f In sftp.ListDirectory(carpeta).Where(Function(x) x.Name.EndsWith(".pdf"))
                    sftp.DeleteFile(f.FullName)
                Next
                sftp.UploadFile(New IO.MemoryStream(Text.Encoding.ASCII.GetBytes("%PDF-1.4")), carpeta & "/" & p.NIF & "_CERT.pdf")
            End Using
            Dim ht As Hashtable = Nothing
            Dim sel = GestionParlamento.CertificadosRenta.ObtieneCertificados(bd, 1993, ht)
            Assert.Same(p, sel.Single)
            Assert.EndsWith("/" & carpeta & "/" & p.NIF & "_CERT.pdf", p.LibreAlfabetico1)
            GestionParlamento.CertificadosRenta.GeneraCorreos(bd, bdCorreos, sel, 1993)
            Dim c = bdCorreos.CORREOS.Single(Function(x) x.IDPERSONA = p.IDPERSONA)
            Assert.Equal("Certificado retenciones irpf 1993", c.ASUNTO)
            Assert.Equal(p.LibreAlfabetico1, c.RUTAFICHEROADJUNTO)
            Assert.Equal("renta@correo.example", c.DESTINATARIO)
        End Using
    End Sub

End Class

''' <summary>Reads PERSONAS.CORREOELECTRONICOLDAP inside another application domain (its own settings).</summary>
Public Class LectorLdap
    Inherits MarshalByRefObject
    Public Function Lee(Nif As String) As String
        Return New PERSONAS With {.NIF = Nif}.CORREOELECTRONICOLDAP
    End Function
End Class
