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
            ' the payroll values of 1 January of the next year: every rate 0 (the routine multiplies them)
            Dim valores = bd.VALORESNOMINA.Where(Function(x) x.FECHAINCIO = New Date(Año + 1, 1, 1)).ToList
            If valores.Count = 0 Then valores.Add(New VALORESNOMINA With {.FECHAINCIO = New Date(Año + 1, 1, 1)}) : bd.VALORESNOMINA.AddObject(valores(0))
            For Each v In valores
                For Each pr In GetType(VALORESNOMINA).GetProperties().Where(Function(x) x.PropertyType Is GetType(Decimal?))
                    If pr.GetValue(v) Is Nothing Then pr.SetValue(v, CType(0D, Decimal?))
                Next
                v.TRIADMA1 = 40 : v.TRIADMA1X = 30
            Next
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

    ' J46/J48: PERSONAS.CORREOELECTRONICOLDAP reads the mail of the directory entry whose employeeID is the NIF
    ' (here a stand-in directory on a free local port); an unknown person gives the error text the screens check.
    <Fact>
    Public Sub ElCorreoDelDirectorioSeLeePorElNif()
        Using ldap As New ServidorLdap(New Dictionary(Of String, String) From {{"13000008H", "nuevo@correo.example"}})
            AjusteLdap(ldap.Ruta)
            Try
                Assert.Equal(ldap.Ruta, Configuration.ConfigurationManager.AppSettings("LDAP.Servidor")) 'DEPURA
                Try 'DEPURA
                    Using raiz As New DirectoryServices.DirectoryEntry(ldap.Ruta) 'DEPURA
                        Using b As New DirectoryServices.DirectorySearcher(raiz, "(employeeID=13000008H)", {"mail"}) 'DEPURA
                            Assert.Equal("x", b.FindOne().Properties("mail")(0).ToString) 'DEPURA
                        End Using 'DEPURA
                    End Using 'DEPURA
                Catch ex As Exception 'DEPURA
                    Assert.Equal("", ex.ToString) 'DEPURA
                End Try 'DEPURA
                Assert.Equal("nuevo@correo.example", New PERSONAS With {.NIF = "13000008H"}.CORREOELECTRONICOLDAP)
                Assert.Equal("** ERROR EN LA LECTURA LDAP **", New PERSONAS With {.NIF = "13999999Z"}.CORREOELECTRONICOLDAP)
            Finally
                AjusteLdap(Nothing)
            End Try
        End Using
    End Sub

    ' The program's LDAP.Servidor setting pointed at the stand-in for this test (the test's own .config).
    Private Shared Sub AjusteLdap(Valor As String)
        Dim mapa As New Configuration.ExeConfigurationFileMap With {.ExeConfigFilename = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile}
        Dim cfg = Configuration.ConfigurationManager.OpenMappedExeConfiguration(mapa, Configuration.ConfigurationUserLevel.None)
        cfg.AppSettings.Settings.Remove("LDAP.Servidor")
        If Valor IsNot Nothing Then cfg.AppSettings.Settings.Add("LDAP.Servidor", Valor)
        cfg.Save(Configuration.ConfigurationSaveMode.Modified)
        Configuration.ConfigurationManager.RefreshSection("appSettings")
    End Sub

End Class
