Imports bdParlamento
Imports GestionParlamento
Imports GestionParlamento.Tests.InformesCombinacion
Imports GestionParlamento.Tests.PantallasNominas
Imports Xunit

' The jobs that stopped on a template or code the seed lacked, run on the seeded rows (those that write,
' inside a rolled-back transaction).
Public Class PlantillasSembradasTests

    ' ucLisPerCamPues prints CambiosPuesto's list with template LIPECAPU and the screen's dates as parameters.
    <Fact>
    Public Sub ElListadoDeCambiosDePuestoSaleConSusPuestosYFechas()
        Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
            Dim p As New PERSONAS With {.NOMBRE = "CAMBIA", .APELLIDOS = "PUESTO" & Guid.NewGuid.ToString("N").Substring(0, 6).ToUpper, .NIF = "24000001A",
                                        .IDTIPO = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.FUNCIONARIO").IDENUMERACION}
            p.PUESTOSTRABAJO.Add(New PUESTOSTRABAJO With {.TIPOSPUESTOSTRABAJO = New TIPOSPUESTOSTRABAJO With {.DESCRIPCION = "AUXILIAR T24"}, .NIVEL = 16, .FECHAINICIO = #1/1/2036#, .FECHAFIN = #3/31/2036#})
            p.PUESTOSTRABAJO.Add(New PUESTOSTRABAJO With {.TIPOSPUESTOSTRABAJO = New TIPOSPUESTOSTRABAJO With {.DESCRIPCION = "JEFE T24"}, .NIVEL = 24, .FECHAINICIO = #4/1/2036#, .FECHAFIN = #12/31/2036#})
            bd.PERSONAS.AddObject(p)
            bd.SaveChanges()

            Dim lista = CambiosPuesto.CambioPuesto(#2/1/2036#, #5/31/2036#, bd, "PERSONAL")
            Dim pdf = Utilidades.ObtieneImpreso(bd, bd.PLANTILLAS.First(Function(x) x.CODIGO = "LIPECAPU"), lista,
                                                New Hashtable From {{"FechaInicio", CType(#2/1/2036#, Date?)}, {"FechaFin", CType(#5/31/2036#, Date?)}})
            Dim t = CombinacionTests.Texto(pdf)
            For Each s In {"DEL 01/02/2036 AL 31/05/2036", "24000001A " & p.APELLIDOSNOMBRE & " AUXILIAR T24 16 01/01/2036 31/03/2036",
                           "24000001A " & p.APELLIDOSNOMBRE & " JEFE T24 24 01/04/2036 31/12/2036"}
                Assert.Contains(s, t)
            Next
            tx.Rollback()
        End Using
    End Sub

    ''' <summary>A person with a time-balance row (HORASMES) of December 2031, and the notice of code tipo the screen gives its row.</summary>
    Private Shared Function Saldo(bd As parlamentoEntities, p As PERSONAS, tipo As String) As EnvioCorreoSaldos
        If p.IDPERSONA = 0 Then
            p.HORASMES.Add(New HORASMES With {.FECHAINICIO = #12/1/2031#, .FECHAFIN = #12/31/2031#, .MES = 12})
            bd.PERSONAS.AddObject(p)
            bd.SaveChanges()
        End If
        Return New EnvioCorreoSaldos With {.TipoCorreo = bd.ENUMERACIONES.First(Function(x) x.CODIGO = tipo).IDENUMERACION, .Correo = "saldo@correo.example",
            .ApellidosNombre = p.APELLIDOS, .Idpersona = p.IDPERSONA, .Idhorasmes = p.HORASMES.First.IDHORAMES, .SaldoMes = New TimeSpan(2, 30, 0),
            .SaldoSemestre = New TimeSpan(10, 15, 0), .SaldoMesHorasRecuperables = TimeSpan.Zero, .SaldoSemestreHorasRecuperables = New TimeSpan(1, 0, 0),
            .SaldoSemestreAnterior = New TimeSpan(1, 30, 0), .SaldoSemestreAnteriorHorasRecuperables = TimeSpan.Zero, .SaldoSemestreFinal = New TimeSpan(1, 2, 5, 0)}
    End Function

    ' Months 1-5 and 7-11: a row typed TIPCOR.1 or TIPCOR.2 (previous half-year balance negative) is mailed with
    ' body "1" or "2", every placeholder filled.
    <Fact>
    Public Sub ElAvisoMensualSaleConElCuerpoDeSuTipo()
        Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
            Dim p As New PERSONAS With {.NOMBRE = "SALDO", .APELLIDOS = "MENSUAL" & Guid.NewGuid.ToString("N").Substring(0, 6)}
            Dim positivo = Saldo(bd, p, "TIPCOR.1"), negativo = Saldo(bd, p, "TIPCOR.2")
            negativo.SaldoSemestreAnterior = New TimeSpan(-2, -15, 0)
            CorreosSaldos.GeneraCorreos(bd, New List(Of EnvioCorreoSaldos) From {positivo, negativo}, 3, 2031, False, Nothing)

            Dim c = bd.CORREOS.Where(Function(x) x.IDPERSONA = p.IDPERSONA).OrderBy(Function(x) x.IDCORREOS).ToList
            Dim mes = norbeno.Utilidades.MesCastellano(3)
            Assert.Equal(2, c.Count)
            Assert.All(c, Sub(x) Assert.DoesNotContain("$0", x.CUERPO))
            For Each s In {"Estimado/a " & p.APELLIDOS & ":", "del mes de " & mes & ".", "SALDO DEL MES DE " & mes.ToUpper & ": " & positivo.SALDOMESSTRING,
                           "SALDO ACUMULADO DEL 1º SEMESTRE: " & positivo.SALDOSEMESTRESTRING, "HORAS RECUPERABLES DEL SEMESTRE: 01:00:00", "se cierra el 30 de junio de 2031."}
                Assert.Contains(s, c(0).CUERPO) : Assert.Contains(s, c(1).CUERPO)
            Next
            Assert.Contains("SALDO DEL SEMESTRE ANTERIOR: 01:30:00", c(0).CUERPO)
            Assert.Contains("Su saldo del semestre anterior es negativo: -02:15:00", c(1).CUERPO)
            tx.Rollback()
        End Using
    End Sub

    ' June and December: each of the closing types TIPCOR.3 to TIPCOR.36 the screen gives is mailed with its body,
    ' the final balance in hours ($012) filled, and the final balance kept in HORASMES.
    <Fact>
    Public Sub CadaTipoDeCierreDeSemestreTieneSuCuerpo()
        Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
            Dim p As New PERSONAS With {.NOMBRE = "SALDO", .APELLIDOS = "CIERRE" & Guid.NewGuid.ToString("N").Substring(0, 6)}
            Dim filas = Enumerable.Range(3, 34).Select(Function(n) Saldo(bd, p, "TIPCOR." & n)).ToList
            CorreosSaldos.GeneraCorreos(bd, filas, 12, 2031, False, Nothing)

            Dim c = bd.CORREOS.Where(Function(x) x.IDPERSONA = p.IDPERSONA).ToList
            Assert.Equal(34, c.Count)
            Assert.All(c, Sub(x)
                              Assert.DoesNotContain("$0", x.CUERPO)
                              Assert.Contains("Con el mes de " & norbeno.Utilidades.MesCastellano(12) & " se cierra el 2º semestre.", x.CUERPO)
                              Assert.Contains("SALDO FINAL DEL SEMESTRE: 26:05", x.CUERPO)
                              Assert.Contains("hasta el 31 de diciembre de 2031.", x.CUERPO)
                          End Sub)
            Assert.Equal(New TimeSpan(1, 2, 5, 0), bd.HORASMES.First(Function(x) x.IDPERSONA = p.IDPERSONA).SALDOSEMESTRE.Value)
            tx.Rollback()
        End Using
    End Sub

    ' A leaver, an unjustified sickness and two strikes (one of hours) in the range fill sheets 6, 7 and 8 of the
    ' DATPAGAS workbook: the days to take off after the leaving date, the sickness records, a day or 2/7 per strike.
    <Fact>
    Public Sub LaBajaLaEnfermedadYLaHuelgaLlenanSusHojas()
        Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
            ' the sickness incidences the job reads (kept by the staff in the incidences screen)
            Dim Incidencia = Function(codigo As String, descripcion As String)
                                 Dim i = bd.INCIDENCIASCONTROLHORARIO.FirstOrDefault(Function(x) x.CODIGO.Trim = codigo Or x.DESCRIPCION = descripcion)
                                 If i Is Nothing Then
                                     i = New INCIDENCIASCONTROLHORARIO With {.CODIGO = codigo, .DESCRIPCION = descripcion}
                                     bd.INCIDENCIASCONTROLHORARIO.AddObject(i)
                                 End If
                                 Return i
                             End Function
            Dim medi = Incidencia("MEDI", "MEDI"), med7 = Incidencia("MED7", "MED7"), sinJustificar = Incidencia("ENSJ", "ENFERMEDAD SIN JUSTIFICAR.")
            Dim funcionario = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.FUNCIONARIO").IDENUMERACION
            Dim u = Guid.NewGuid.ToString("N").Substring(0, 6).ToUpper
            Dim baja As New PERSONAS With {.NOMBRE = "BAJA", .APELLIDOS = u, .NIF = "B" & u, .IDTIPO = funcionario, .FECHABAJA = #11/20/2037#}
            Dim enfermo As New PERSONAS With {.NOMBRE = "ENFERMO", .APELLIDOS = u, .NIF = "E" & u, .IDTIPO = funcionario}
            Dim huelga As New PERSONAS With {.NOMBRE = "HUELGA", .APELLIDOS = u, .NIF = "H" & u, .IDTIPO = funcionario}
            For Each f In {#7/1/2037#, #7/2/2037#}
                enfermo.ASISTENCIAS.Add(New ASISTENCIAS With {.FECHAINICIO = f, .FECHAOCURRENCIA = f, .INCIDENCIASCONTROLHORARIO = medi})
            Next
            enfermo.ASISTENCIAS.Add(New ASISTENCIAS With {.FECHAINICIO = #7/3/2037#, .FECHAOCURRENCIA = #7/3/2037#, .INCIDENCIASCONTROLHORARIO = sinJustificar})
            huelga.HUELGAS.Add(New HUELGAS With {.FECHAINICIO = #9/10/2037#, .FECHAFIN = #9/10/2037#, .HORAS = 0})
            huelga.HUELGAS.Add(New HUELGAS With {.FECHAINICIO = #10/10/2037#, .FECHAFIN = #10/10/2037#, .HORAS = 2})
            For Each p In {baja, enfermo, huelga} : bd.PERSONAS.AddObject(p) : Next
            bd.SaveChanges()

            Dim wb = DatosPagas.GeneraLibro(bd, #6/1/2037#, #11/30/2037#)
            ' the row of sheet h whose column B holds the NIF
            Dim Fila = Function(h As Integer, nif As String) Enumerable.Range(5, 300).First(Function(f) wb.Worksheets(h).Cells("B" & f).Value.ToString = nif)
            Dim Celda = Function(h As Integer, c As String) wb.Worksheets(h).Cells(c).Value
            Dim f6 = Fila(6, baja.NIF)
            Assert.Equal({"FECHA BAJA", "DIAS A RESTAR"}, {Celda(6, "F" & f6).ToString, Celda(6, "J" & f6).ToString})
            Assert.Equal(#11/20/2037#, Celda(6, "F" & f6 + 1).DateTimeValue)
            Assert.Equal(10.0, Celda(6, "J" & f6 + 1).NumericValue)
            Dim f7 = Fila(7, enfermo.NIF)
            Assert.Equal(enfermo.APELLIDOSNOMBRE, Celda(7, "C" & f7).ToString)
            Assert.Equal(3.0, Celda(7, "J" & f7).NumericValue)
            Dim f8 = Fila(8, huelga.NIF)
            Assert.Equal({2 / 7, 1.0}, {Celda(8, "J" & f8 + 1).NumericValue, Celda(8, "J" & f8 + 3).NumericValue}.OrderBy(Function(x) x))
            tx.Rollback()
        End Using
    End Sub

    ' The card screens offer the template of GRUPLA.TARJETAVERTICAL; printed for a person it shows the photo and name.
    <Fact>
    Public Sub LaTarjetaVerticalLlevaLaFotoYElNombre()
        Using bd = NominasTests.Conexion(), foto As New IO.MemoryStream, imagen As New System.Drawing.Bitmap(60, 80)
            Dim t = Comun.ObtienePlantillas(bd, {"GRUPLA.TARJETAVERTICAL"}, False).Single(Function(x) x.Descripcion = "TARJETA VERTICAL")
            imagen.Save(foto, System.Drawing.Imaging.ImageFormat.Png)
            Dim p As New PERSONAS With {.NOMBRE = "TARJETA", .APELLIDOS = "VERTICAL PRUEBA", .FICHEROS = New bdParlamento.FICHEROS With {.FICHERO = foto.ToArray}}
            Dim pdf = Utilidades.ObtieneImpreso(bd, bd.PLANTILLAS.First(Function(x) x.IDPLANTILLA = t.idPlantilla), New List(Of PERSONAS) From {p}, Nothing)
            Assert.Equal("TARJETA VERTICAL PRUEBA", CombinacionTests.Texto(pdf).Trim)
            Using d = UglyToad.PdfPig.PdfDocument.Open(pdf)
                Assert.Single(d.GetPage(1).GetImages())
            End Using
        End Using
    End Sub

    ' ucPersonas offers the templates of GRUPLA.PERSONAS and opens the non-compliance screen for the one coded
    ' LISINCU (its listing is tested in ListadosParlamento's IncumplimientoTests).
    <Fact>
    Public Sub LasPersonasOfrecenElListadoDeIncumplimiento()
        Using bd = NominasTests.Conexion()
            Dim lisincu = bd.PLANTILLAS.First(Function(x) x.CODIGO = "LISINCU").IDPLANTILLA
            Assert.Contains(lisincu, Comun.ObtienePlantillas(bd, {"GRUPLA.PERSONAS"}, False).Select(Function(x) x.idPlantilla))
        End Using
    End Sub

End Class
