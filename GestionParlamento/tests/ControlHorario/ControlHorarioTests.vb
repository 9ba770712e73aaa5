Imports System.IO
Imports System.Text
Imports bdParlamento
Imports GestionParlamento
Imports Xunit

Namespace ControlHorario

    ''' <summary>
    ''' The tests span two databases: the main one, and the clock's "controlhorario" database
    ''' reached through bdReloj. Rows are created with unique codes and not rolled back, so they
    ''' stay in both databases between runs.
    ''' </summary>
    Public Class ControlHorarioTests

        Private Shared Function Conexion() As parlamentoEntities
            Return bdParlamento.Utilidades.NuevaConexion(bdParlamento.Utilidades.ObtieneCBD(), NivelLogs.Normal, "", "")
        End Function

        Private Shared Function Unico() As String
            ' Each call yields a fresh upper-case eight-character code. Every helper call
            ' therefore creates distinct names, NIFs, cards and incidence codes.
            Return Guid.NewGuid().ToString("N").Substring(0, 8).ToUpper
        End Function

        ''' <summary>An active clock whose database is the local "controlhorario" (as the seed's settings), and a context on it.</summary>
        Private Shared Function Reloj(bd As parlamentoEntities) As bdReloj.controlhorarioEntities
            If Not bd.RELOJES.Any(Function(x) x.ACTIVO And x.IP = "127.0.0.1") Then
                bd.RELOJES.AddObject(New RELOJES With {.DESCRIPCION = "RELOJ DE PRUEBA", .IP = "127.0.0.1", .PUERTO = 3306, .USUARIO = "parlamento", .CONTRASENNA = "parlamento", .ACTIVO = True})
                bd.SaveChanges()
            End If
            ' Callers that only need the RELOJES row to exist dispose this context at once.
            Return bdReloj.Utilidades.Conectar("127.0.0.1", "controlhorario", "parlamento", "parlamento", 3306)
        End Function

        Private Shared Function PersonaConTarjeta(bd As parlamentoEntities, tipo As String) As PERSONAS
            Dim u = Unico()
            ' The person type comes from the enumeration code given, so the same helper builds
            ' both officials and senior officials.
            Dim p As New PERSONAS With {.NOMBRE = "R" & u, .APELLIDOS = "RELOJ", .NIF = "T" & u,
                .ENUMERACIONES3 = bd.ENUMERACIONES.First(Function(x) x.CODIGO = tipo)}
            ' The person has a single card, numbered "C" plus the same code as the NIF, dated
            ' today.
            p.TARJETAS.Add(New TARJETAS With {.NUMEROTARJETA = "C" & u, .FECHAALTA = Today})
            bd.PERSONAS.AddObject(p)
            bd.SaveChanges()
            Return p
        End Function

        ' The clocks' persons and cards
        <Fact>
        Public Sub GuardarLaPersonaLlevaSusTarjetasALosRelojesYEliminarlaLaQuita()
            Using bd = Conexion()
                Reloj(bd).Dispose()
                Dim p = PersonaConTarjeta(bd, "TIPPER.FUNCIONARIO")
                ' The clock stores the person number as text, so the id is compared as a string.
                Dim id = p.IDPERSONA.ToString, tarjeta = p.TARJETAS.First.NUMEROTARJETA
                Comun.AlmacenaPersonasTarjetas(bd, p)
                Using bdr = Reloj(bd)
                    Dim rp = bdr.personas.Single(Function(x) x.NumeroPersonal = id)
                    Assert.Equal(p.NIF, rp.DocumentoIdentidad)
                    Assert.Equal({tarjeta}, rp.tarjetas.Select(Function(t) t.NumeroTarjeta))
                End Using
                ' The person has never punched, so deleting them is expected to remove both the
                ' clock person and their card outright.
                Comun.EliminaPersonaRelojes(bd, p.IDPERSONA, p.NIF)
                Using bdr = Reloj(bd)
                    Assert.False(bdr.personas.Any(Function(x) x.NumeroPersonal = id))
                    Assert.False(bdr.tarjetas.Any(Function(x) x.NumeroTarjeta = tarjeta))
                End Using
            End Using
        End Sub

        ' The other branches: a senior official never reaches the clocks; a card taken away from someone who has punched is
        ' only given a leaving date, and so is the person when deleted.
        <Fact>
        Public Sub AltoCargoNoVaAlRelojYQuienHaPicadoSoloSeDaDeBaja()
            Using bd = Conexion()
                Reloj(bd).Dispose()
                Dim alto = PersonaConTarjeta(bd, "TIPPER.ALTOCARGO")
                Comun.AlmacenaPersonasTarjetas(bd, alto)
                Dim p = PersonaConTarjeta(bd, "TIPPER.FUNCIONARIO")
                Dim id = p.IDPERSONA.ToString, tarjeta = p.TARJETAS.First.NUMEROTARJETA
                Comun.AlmacenaPersonasTarjetas(bd, p)
                Using bdr = Reloj(bd)
                    Assert.False(bdr.personas.Any(Function(x) x.NumeroPersonal = alto.IDPERSONA.ToString))
                    Dim rp = bdr.personas.Single(Function(x) x.NumeroPersonal = id)
                    ' The punch is written straight into the clock database, tied to the person's
                    ' card, so that this person counts as having punched.
                    rp.picadas.Add(New bdReloj.picadas With {.Hora = Now, .tarjetas = rp.tarjetas.First})
                    bdr.SaveChanges()
                End Using
                ' The card is removed in the main database only. Storing the person again must
                ' then give the clock card a leaving date instead of deleting it.
                bd.TARJETAS.DeleteObject(p.TARJETAS.First)
                bd.SaveChanges()
                Comun.AlmacenaPersonasTarjetas(bd, p)
                ' For a person who has punched, deletion is expected to leave the clock row with a
                ' leaving date.
                Comun.EliminaPersonaRelojes(bd, p.IDPERSONA, p.NIF)
                Using bdr = Reloj(bd)
                    Dim rp = bdr.personas.Single(Function(x) x.NumeroPersonal = id)
                    Assert.NotNull(rp.FechaBaja)
                    Assert.NotNull(rp.tarjetas.Single(Function(x) x.NumeroTarjeta = tarjeta).FechaBaja)
                End Using
            End Using
        End Sub

        ' RESET of a clock (ucReloj Act 1)
        <Fact>
        Public Sub ResetearUnRelojLoVaciaYLoRecargaDesdeLaBaseDeDatos()
            Using bd = Conexion()
                Dim p = PersonaConTarjeta(bd, "TIPPER.FUNCIONARIO")
                Dim u = Unico()
                ' The master card belongs to no person and must still reach the clock with
                ' EsMaestra set.
                bd.TARJETAS.AddObject(New TARJETAS With {.NUMEROTARJETA = "M" & u, .ESMAESTRA = True, .FECHAALTA = Today})
                ' Of these two incidences, only the clock one is expected to be loaded into the
                ' clock.
                bd.INCIDENCIASCONTROLHORARIO.AddObject(New INCIDENCIASCONTROLHORARIO With {.CODIGO = "I" & u, .DESCRIPCION = "DE RELOJ", .ESINCIDENCIADERELOJ = True})
                bd.INCIDENCIASCONTROLHORARIO.AddObject(New INCIDENCIASCONTROLHORARIO With {.CODIGO = "N" & u, .DESCRIPCION = "NO DE RELOJ"})
                bd.SaveChanges()
                Using bdr = Reloj(bd)
                    ' This person exists only in the clock; the reset must drop it because the
                    ' main database does not have it.
                    bdr.personas.AddObject(New bdReloj.personas With {.NumeroPersonal = "F" & u, .Nombre = "FANTASMA"})
                    bdr.SaveChanges()
                    Comun.ReseteaReloj(bd, bdr)
                End Using
                ' A new context reads what the reset wrote, not the entities cached by the
                ' previous one.
                Using bdr = Reloj(bd)
                    Assert.False(bdr.personas.Any(Function(x) x.NumeroPersonal = "F" & u))
                    Dim id = p.IDPERSONA.ToString
                    Assert.Equal(p.TARJETAS.First.NUMEROTARJETA, bdr.personas.Single(Function(x) x.NumeroPersonal = id).tarjetas.Single.NumeroTarjeta)
                    Assert.True(bdr.tarjetas.Single(Function(x) x.NumeroTarjeta = "M" & u).EsMaestra)
                    Assert.True(bdr.incidencias.Any(Function(x) x.Codigo = "I" & u))
                    Assert.False(bdr.incidencias.Any(Function(x) x.Codigo = "N" & u))
                End Using
            End Using
        End Sub

        ' The clock mail password is stored as norbeno.crypt.FEncS gives it (ucReloj, key 829372712): letters and
        ' digits stay letters and digits, other characters are kept, the same text always gives the same result.
        <Fact>
        Public Sub LaContraseñaDelCorreoDelRelojSeGuardaCifradaConSuClave()
            ' The key is the same one ucReloj uses, per the comment above. Determinism, a changed
            ' result and a preserved shape are all checked.
            Dim c = norbeno.crypt.FEncS("Reloj.2024@sede", "[AN]", "[AN]", 829372712L)
            Assert.Equal(c, norbeno.crypt.FEncS("Reloj.2024@sede", "[AN]", "[AN]", 829372712L))
            Assert.NotEqual("Reloj.2024@sede", c)
            ' The pattern follows the clear text's shape: five alphanumerics, '.', four, '@',
            ' four. Punctuation stays in place and only letters and digits change.
            Assert.Matches("^[A-Za-z0-9]{5}\.[A-Za-z0-9]{4}@[A-Za-z0-9]{4}$", c)
            ' A key differing by one must give a different result.
            Assert.NotEqual(c, norbeno.crypt.FEncS("Reloj.2024@sede", "[AN]", "[AN]", 829372713L))
        End Sub

        ' "COPIAR INCIDENCIA ENTRE FECHAS" (ucAsistencia Act 1)
        <Fact>
        Public Sub CopiarUnaIncidenciaEntreFechasLaPoneEnCadaDiaLaborableSinRepetir()
            Using bd = Conexion()
                Dim u = Unico()
                Dim p As New PERSONAS With {.NOMBRE = "A" & u, .APELLIDOS = "ASISTENCIA"}
                Dim i As New INCIDENCIASCONTROLHORARIO With {.CODIGO = "C" & u, .DESCRIPCION = "CURSO"}
                bd.INCIDENCIASCONTROLHORARIO.AddObject(i)
                bd.PERSONAS.AddObject(p)
                ' The origin falls on Monday 7 March 2033 and records three morning hours.
                Dim origen As New ASISTENCIAS With {.INCIDENCIASCONTROLHORARIO = i, .FECHAINICIO = #3/1/2033#, .FECHAOCURRENCIA = #3/7/2033#,
                    .FECHAOCURRENCIAFIN = #3/7/2033#, .HORASTRABAJADASMAÑANA = TimeSpan.FromHours(3), .NUMERODEDIAS = 1}
                p.ASISTENCIAS.Add(origen)
                ' Wednesday 9 March 2033 a holiday (once; other runs share it)
                If Not bd.FIESTAS.Any(Function(x) x.FECHA = #3/9/2033#) Then bd.FIESTAS.AddObject(New FIESTAS With {.FECHA = #3/9/2033#})
                bd.SaveChanges()
                ' Monday 7 (the origin's own day) to Sunday 13 March 2033
                Assert.Equal(3, Comun.CopiaAsistenciaEntreFechas(bd, origen, #3/7/2033#, #3/13/2033#))
                Dim copias = bd.ASISTENCIAS.Where(Function(x) x.IDPERSONA = p.IDPERSONA And x.IDASISTENCIA <> origen.IDASISTENCIA).OrderBy(Function(x) x.FECHAOCURRENCIA).ToList
                Assert.Equal({#3/8/2033#, #3/10/2033#, #3/11/2033#}, copias.Select(Function(x) x.FECHAOCURRENCIA.Value))
                Assert.All(copias, Sub(c)
                                       Assert.Equal(i.IDINCIDENCIA, c.IDINCIDENCIACONTROLHORARIO)
                                       Assert.Equal(TimeSpan.FromHours(3), c.HORASTRABAJADASMAÑANA)
                                       Assert.Equal(c.FECHAOCURRENCIA, c.FECHAOCURRENCIAFIN)
                                   End Sub)
                ' Repeating the same copy finds every day already taken and adds nothing.
                Assert.Equal(0, Comun.CopiaAsistenciaEntreFechas(bd, origen, #3/7/2033#, #3/13/2033#))
            End Using
        End Sub

        ' ucPicadasEF's call (8 arguments) with ActualizoMes closes the month.
        <Fact>
        Public Sub ListadoDePicadasConActualizarMesEscribeLasHorasDelMes()
            Dim fichero = Path.GetTempFileName()
            Using bd = Conexion()
                Dim u = Unico()
                Dim p As New PERSONAS With {.NOMBRE = "H" & u, .APELLIDOS = "HORAS", .LISTABLEPARAELHORARIO = True,
                    .ENUMERACIONES6 = New ENUMERACIONES With {.CODIGO = "DEP." & u, .DESCRIPCION = "DEPARTAMENTO " & u}}
                bd.PERSONAS.AddObject(p)
                Dim h As New HORARIOS With {.DESCRIPCION = "MAÑANAS " & u}
                Dim z = TimeSpan.Zero
                ' The schedule works seven morning hours, 08:00 to 15:00, and leaves every
                ' afternoon field at zero.
                h.EXCEPCIONESHORARIOS.Add(New EXCEPCIONESHORARIOS With {.DESCRIPCION = h.DESCRIPCION,
                    .POSIBLEINICIOMAÑANA = TimeSpan.Parse("07:30"), .HABITUALINICIOMAÑANA = TimeSpan.Parse("08:00"), .OBLIGADOINICIOMAÑANA = TimeSpan.Parse("09:00"),
                    .OBLIGADOFINMAÑANA = TimeSpan.Parse("14:00"), .HABITUALFINMAÑANA = TimeSpan.Parse("15:00"), .POSIBLEFINMAÑANA = TimeSpan.Parse("15:30"),
                    .HORASTRABAJOMAÑANA = TimeSpan.Parse("07:00"), .HORASTRABAJOTARDE = z, .POSIBLEINICIOTARDE = z, .HABITUALINICIOTARDE = z, .OBLIGADOINICIOTARDE = z,
                    .OBLIGADOFINTARDE = z, .HABITUALFINTARDE = z, .POSIBLEFINTARDE = z, .TRAMO1INICIO = z, .TRAMO1FIN = z, .TRAMO2INICIO = z, .TRAMO2FIN = z})
                bd.HORARIOS.AddObject(h)
                bd.SaveChanges()
                ' The assignment covers all of 2032, so 1 March is a scheduled day.
                p.HORARIOSPERSONAS.Add(New HORARIOSPERSONAS With {.IDHORARIO = h.IDHORARIO, .FECHAINICIO = #1/1/2032#, .FECHAFIN = #12/31/2032#})
                ' Monday 1 March 2032: 08:00-15:00
                p.PICADAS.Add(New PICADAS With {.HORA = #3/1/2032 8:00:00 AM#})
                p.PICADAS.Add(New PICADAS With {.HORA = #3/1/2032 3:00:00 PM#})
                bd.SaveChanges()
                ' The template is minimal: every block is empty except DATOSTOT, whose $001 and
                ' $002 are expected to be filled with the month's hours.
                Dim pl As New PLANTILLAS With {.CODIGO = "PICADAS", .FICHEROS = New bdParlamento.FICHEROS With {.FICHERO = Encoding.UTF8.GetBytes(
                    "<html><!--BLOQUE LISTHOR--><!--FIN LISTHOR--><!--BLOQUE CABEDEPA--><!--FIN CABEDEPA--><!--BLOQUE CABENOMB--><!--FIN CABENOMB-->" &
                    "<!--BLOQUE CABEFECH--><!--FIN CABEFECH--><!--BLOQUE DATOSHOR--><!--FIN DATOSHOR--><!--BLOQUE DATOSTOT--><p>TOTAL $001 $002</p><!--FIN DATOSTOT--></html>")}}
                ' The single-day range and the True fourth argument make the listing write the
                ' month's hours to HORASMES.
                Dim r = New ListadosParlamento.GeneraXHTMLPicadasEF(pl).Generar(bd, #3/1/2032#, #3/1/2032#, True, New List(Of PERSONAS) From {p}, fichero, True, False)
                ' Single fails if more than one month row exists for this person.
                Dim mes = bd.HORASMES.Single(Function(x) x.IDPERSONA = p.IDPERSONA)
                Assert.Equal(TimeSpan.Parse("07:00"), mes.HORASTRABAJADASJORNADAHABITUAL.Value)
                Assert.Equal(#3/1/2032#, mes.FECHAINICIO)
            End Using
            ' The file is read after the context is closed; the optional 0 accepts either hour
            ' format.
            Assert.Matches("TOTAL 0?7:00 0?7:00", File.ReadAllText(fichero))
            File.Delete(fichero)
        End Sub

        ' ucSalHor's listing with the seeded template SALHOR2 (the data of ObtieneHorasExtras, rendered as MuestraImpresos does).
        <Fact>
        Public Sub BolsaDeHorasExtrasConLaPlantillaSALHOR2()
            Using bd = Conexion()
                Dim u = Unico()
                Dim p As New PERSONAS With {.NOMBRE = "S" & u, .APELLIDOS = "SALDO"}
                ' The May entry of -2:00 is inside the listed period. The June entry of +0:30 is
                ' outside it.
                p.HORASEXTRAS.Add(New HORASEXTRAS With {.FECHAHORAINICIO = #5/10/2034 9:00:00 AM#, .HORASASUMAR = TimeSpan.Parse("-02:00"), .DESCRIPCION = "RECUPERA"})
                p.HORASEXTRAS.Add(New HORASEXTRAS With {.FECHAHORAINICIO = #6/10/2034 9:00:00 AM#, .HORASASUMAR = TimeSpan.Parse("00:30")})
                bd.PERSONAS.AddObject(p)
                bd.SaveChanges()
                ' The data comes from the persons' loaded entries and the date range only; no
                ' context is passed.
                Dim l = ListadosParlamento.ListadosParlamento.ObtieneHorasExtras(New List(Of PERSONAS) From {p}, #5/1/2034#, #5/31/2034#)
                Dim pdf = bdParlamento.Utilidades.ObtieneImpreso(bd, bd.PLANTILLAS.First(Function(x) x.CODIGO = "SALHOR2"), l,
                                                                 New Hashtable From {{"FechaInicio", #5/1/2034#}, {"FechaFin", #5/31/2034#}})
                Dim t = InformesCombinacion.CombinacionTests.Texto(pdf)
                Assert.Contains("BOLSA DE HORAS EXTRAS", t)
                Assert.Contains("10/05/2034 09:00", t)
                ' The period sums only May: -02:00.
                Assert.Contains("PERIODO -02:00", t)
                ' The balance is expected to include the June entry too: -02:00 + 00:30 = -01:30,
                ' while that entry's row is not listed.
                Assert.Contains("SALDO -01:30", t)
                Assert.Contains("RECUPERA", t)
                Assert.DoesNotContain("10/06/2034", t)
            End Using
        End Sub

        ''' <summary>A PDF of Helvetica text lines (WinAnsi), one page per entry.</summary>
        Private Shared Function Pdf(ParamArray paginas As String()) As Byte()
            ' Slot 2 is left empty for the Pages object, because its kids are known only after the
            ' loop. Objects 1 and 3 are the catalog and the shared font.
            Dim objs As New List(Of String) From {"<< /Type /Catalog /Pages 2 0 R >>", "", "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>"}
            Dim kids As New List(Of String)
            For Each t In paginas
                ' The text is placed at 30,400 in 9-point /F1, the font that object 3 supplies.
                Dim c = "BT /F1 9 Tf 30 400 Td (" & t & ") Tj ET"
                objs.Add("<< /Length " & c.Length & " >>" & vbLf & "stream" & vbLf & c & vbLf & "endstream")
                ' After the stream is added, objs.Count is that stream's 1-based object number, so
                ' the page's /Contents points at it.
                objs.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 842 595] /Resources << /Font << /F1 3 0 R >> >> /Contents " & objs.Count & " 0 R >>")
                ' objs.Count now equals the page's own object number.
                kids.Add(objs.Count & " 0 R")
            Next
            objs(1) = "<< /Type /Pages /Kids [" & String.Join(" ", kids) & "] /Count " & kids.Count & " >>"
            Dim sb As New StringBuilder("%PDF-1.4" & vbLf), pos As New List(Of Integer)
            For i = 0 To objs.Count - 1
                ' Offsets are taken as string lengths. This matches byte offsets because the file
                ' is written in a one-byte encoding.
                pos.Add(sb.Length)
                sb.Append(i + 1 & " 0 obj" & vbLf & objs(i) & vbLf & "endobj" & vbLf)
            Next
            Dim x = sb.Length
            ' The cross-reference table opens with the free entry for object 0, followed by one
            ' ten-digit offset per object.
            sb.Append("xref" & vbLf & "0 " & objs.Count + 1 & vbLf & "0000000000 65535 f " & vbLf)
            For Each o In pos : sb.Append(o.ToString("0000000000") & " 00000 n " & vbLf) : Next
            ' startxref points at the offset of the "xref" keyword, saved before it was written.
            sb.Append("trailer" & vbLf & "<< /Size " & objs.Count + 1 & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & x & vbLf & "%%EOF")
            Return Encoding.GetEncoding(1252).GetBytes(sb.ToString)
        End Function

        ' The certificate page is stamped and signed, and recorded in FORMACION; the page without a DNI is skipped.
        ' The PDF goes to the SFTP file store (.ci/sftp) and VALIDACIONDOCUMENTOS links its hash and path.
        <Fact>
        Public Sub UnCertificadoDeFormacionSeSellaSeFirmaYSeRegistra()
            ' Only PDFs written after this moment are searched at the end. Two seconds of margin
            ' allow for file-time rounding.
            Dim inicio = Date.UtcNow.AddSeconds(-2)
            Dim u = Unico()
            Using bd = Conexion()
                Dim p As New PERSONAS With {.NOMBRE = "F" & u, .APELLIDOS = "FORMACION", .NIF = "T" & u}
                bd.PERSONAS.AddObject(p)
                bd.SaveChanges()
                ' The test certificate: openssl (Mono has no CertificateRequest), PKCS#12 with 3DES, which Mono reads.
                Dim pem = Path.GetTempFileName()
                ' Two openssl commands: first a self-signed certificate and key in temp files,
                ' then a PKCS#12 file protected by "clave". It is written to the path configured
                ' as Formacion.Certificado, and "clave" is the password given to
                ' SellaFirmaYRegistra below.
                For Each orden In {"req -x509 -newkey rsa:2048 -nodes -days 30 -subj /CN=Firma_de_prueba -keyout """ & pem & """ -out """ & pem & ".crt""",
                                   "pkcs12 -export -inkey """ & pem & """ -in """ & pem & ".crt"" -passout pass:clave -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1 -out """ &
                                   Configuration.ConfigurationManager.AppSettings("Formacion.Certificado") & """"}
                    Using pr = Process.Start(New ProcessStartInfo("openssl", orden) With {.UseShellExecute = False, .RedirectStandardError = True})
                        ' Standard error is drained before waiting, so the process cannot stall on
                        ' a full pipe.
                        pr.StandardError.ReadToEnd()
                        pr.WaitForExit()
                        Assert.Equal(0, pr.ExitCode)
                    End Using
                Next
                ' A file is written to this fixed path before signing; the test creates the folder
                ' if it is missing.
                Directory.CreateDirectory("c:/tmp")
                File.WriteAllBytes("c:/tmp/footerRellenable.png", Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mP8z8BQDwAEhQGAhKmMIQAAAABJRU5ErkJggg=="))
                Dim entrada = Path.GetTempFileName()
                ' The first page carries no DNI and must be skipped. The second names the person
                ' by NIF and holds the course name, the dates, 20 hours, a grade of 85 out of 100
                ' and the issue date, each checked below.
                File.WriteAllBytes(entrada, Pdf("PORTADA DEL CURSO",
                    "Don F" & u & ", con DNI T" & u & ", ha realizado el curso denominado PRUEBA DE FIRMA Actividad formativa de los d" & ChrW(237) & "as 1 y 2 de marzo, con una duraci" & ChrW(243) & "n de 20 horas y una calificaci" & ChrW(243) & "n del 85 sobre 100. Dado en Sevilla a 15 de marzo de 2031."))
                Dim curso As String = ""
                ' A first run whose upload fails (the folder is away) is completed by the next one, without a second record.
                Dim carpeta = "preproduccion/registrodepersonal/formacion"
                Using sftp = bdParlamento.Utilidades.ConectaServidorSftp(bd)
                    sftp.Connect()
                    ' The remote folder chain is created level by level wherever it is missing.
                    For Each d In {"preproduccion", "preproduccion/registrodepersonal", carpeta}
                        If Not sftp.Exists(d) Then sftp.CreateDirectory(d)
                    Next
                    ' Moving the folder away makes the first upload fail. Renaming it back lets
                    ' the second run succeed.
                    sftp.RenameFile(carpeta, carpeta & u)
                    Assert.ThrowsAny(Of Exception)(Sub() CertificadosFormacion.SellaFirmaYRegistra(bd, entrada, "clave", curso))
                    sftp.RenameFile(carpeta & u, carpeta)
                End Using
                ' The clock restarts here so that the final search only sees PDFs from the
                ' successful run.
                inicio = Date.UtcNow
                CertificadosFormacion.SellaFirmaYRegistra(bd, entrada, "clave", curso)
                ' Single on a fresh context proves the failed first run left no extra FORMACION
                ' row.
                Dim f = Conexion().PERSONAS.Single(Function(x) x.IDPERSONA = p.IDPERSONA).FORMACION.Single
                Assert.Equal("/formacion/" & f.IDFORMACION & ".pdf", f.RUTA)
                Assert.Single(Conexion().VALIDACIONDOCUMENTOS.Where(Function(x) x.RUTAFICHERO = f.RUTA).ToList)
                Using sftp = bdParlamento.Utilidades.ConectaServidorSftp(bd)
                    sftp.Connect()
                    ' The remote path is the base folder followed by the stored RUTA.
                    Assert.True(sftp.Exists("preproduccion/registrodepersonal" & f.RUTA))
                End Using
                Assert.Equal(#3/15/2031#, f.FECHA_EXPEDICION.Value)
                Assert.Equal("PRUEBA DE FIRMA", f.NOMBRE_CURSO.Trim)
                Assert.Equal(20, f.DURACION)
                Assert.True(f.APROVECHAMIENTO)
                ' The observations keep the date text taken from the certificate's line.
                Assert.Equal("1 y 2 de marzo", f.OBSERVACIONES)
            End Using
            ' The signed page: one of the new temporary PDFs holds this person's page, the stamp and a signature.
            Dim firmados = Directory.GetFiles(Path.GetTempPath(), "*.pdf").Where(Function(x) File.GetLastWriteTimeUtc(x) >= inicio).Where(
                Function(x)
                    ' Only files containing /ByteRange, which a PDF signature dictionary carries,
                    ' are opened and parsed.
                    If Not Encoding.GetEncoding(1252).GetString(File.ReadAllBytes(x)).Contains("/ByteRange") Then Return False
                    Using d = UglyToad.PdfPig.PdfDocument.Open(x)
                        Dim t = String.Join(" ", d.GetPages().Select(Function(g) g.Text))
                        ' The page must show this person's DNI and the validation link added by
                        ' the stamp.
                        Return t.Contains("T" & u) AndAlso t.Contains("validarCSV.aspx?csv=")
                    End Using
                End Function).ToList
            ' Exactly one signed PDF must match; the cover page must not have produced a second.
            Assert.Single(firmados)
        End Sub

    End Class

End Namespace
