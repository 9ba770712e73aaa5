Imports bdParlamento
Imports GestionParlamento
Imports GestionParlamento.Tests.PantallasNominas
Imports Xunit

Namespace PersonaPantallas

    ' The person file's jobs and the deputies list, each inside a transaction that is
    ' rolled back (connection and payrolls as in NominasTests).
    Public Class PersonaPantallasTests

        Private Shared Function Persona(bd As parlamentoEntities, Optional Apellidos As String = "PRUEBA PERSONA") As PERSONAS
            ' The NIF is "T" plus eight upper-case hex characters from a new Guid, so each run
            ' inserts a person whose NIF no existing row is likely to share.
            Dim p As New PERSONAS With {.NOMBRE = "T", .APELLIDOS = Apellidos, .NIF = "T" & Guid.NewGuid.ToString("N").Substring(0, 8).ToUpper}
            bd.PERSONAS.AddObject(p)
            Return p
        End Function

        Private Shared Function Cabecera(n As NOMINAS, p As PERSONAS, Optional Dietas As Boolean = False) As NOMINATRABAJADORCABECERA
            ' The header takes its year and month from the payroll, and Dietas sets
            ' ESLIQUIDACIONDIPUTADO. It is added through the payroll's collection, so it is saved
            ' along with the payroll.
            Dim c As New NOMINATRABAJADORCABECERA With {.NOMINAS = n, .PERSONAS = p, .AÑONOMINA = n.AÑO, .MESNOMINA = n.MES, .ESLIQUIDACIONDIPUTADO = Dietas}
            n.NOMINATRABAJADORCABECERA.Add(c)
            Return c
        End Function

        ''' <summary>The band type with this code, added when missing.</summary>
        Private Shared Function TipoTramo(bd As parlamentoEntities, codigo As String) As TIPOSTRAMOS
            Dim t = bd.TIPOSTRAMOS.FirstOrDefault(Function(x) x.CODIGO = codigo)
            ' SaveChanges runs at once so that a new band type already has its IDTIPOTRAMOS when
            ' the tests copy it into IDTIPOTRAMO.
            If t Is Nothing Then t = New TIPOSTRAMOS With {.CODIGO = codigo, .DESCRIPCION = codigo} : bd.TIPOSTRAMOS.AddObject(t) : bd.SaveChanges()
            Return t
        End Function

        ' On save a 1200x900 photo is stored as a 600x450 JPEG; after a leave on 15/03, the April payslip without
        ' incidences goes with its PDF on the SFTP server (first question; the name the payslip run uploads,
        ' YYYYMM-IDPERSONA.pdf), the April allowance stays (second question: No).
        <Fact>
        Public Sub FotoA600JpegYLaBajaBorraLasNominasPosterioresYSuPdf()
            ' Every change is made inside tx and rolled back at the end. On a failing assertion
            ' the transaction is disposed without a commit, so it is still not kept.
            Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction(), sftp = Utilidades.ConectaServidorSftp(bd)
                Dim p = Persona(bd, "PRUEBA BAJA")
                Dim png As New IO.MemoryStream
                ' A blank 1200x900 bitmap is saved as PNG, so the JPEG check below can only pass
                ' if ReduceFoto re-encoded it.
                Using b As New Drawing.Bitmap(1200, 900)
                    b.Save(png, Drawing.Imaging.ImageFormat.Png)
                End Using
                p.FICHEROS = New bdParlamento.FICHEROS With {.DESCRIPCION = "Foto", .FICHERO = png.ToArray}
                p.FECHABAJA = New Date(2099, 3, 15)
                ' The person leaves on 15/03. March is before the leave. April gets an ordinary
                ' header and an allowance header. May gets one header with an incidence.
                Dim marzo = Cabecera(NominasTests.Nomina(bd, "TIPONOM.N", 3), p), abril = NominasTests.Nomina(bd, "TIPONOM.N", 4)
                Cabecera(abril, p) : Dim dieta = Cabecera(abril, p, True)
                Dim mayo = Cabecera(NominasTests.Nomina(bd, "TIPONOM.N", 5), p)
                mayo.INCIDENCIAS.Add(New INCIDENCIAS With {.PERSONAS = p})
                ' DetectChanges picks up the objects that were attached only through navigation
                ' properties and collections, so all of them are saved and get their ids.
                bd.DetectChanges() : bd.SaveChanges()

                AccionesPersonas.ReduceFoto(p, False)
                Using img = Drawing.Image.FromStream(New IO.MemoryStream(p.FICHEROS.FICHERO))
                    ' Halving both sides keeps the 4:3 ratio, so 1200x900 becomes 600x450.
                    Assert.Equal({600, 450}, {img.Width, img.Height})
                    Assert.Equal(Drawing.Imaging.ImageFormat.Jpeg.Guid, img.RawFormat.Guid)
                End Using

                ' The client built in the Using is first connected here, after the photo check.
                sftp.Connect()
                Dim ruta = ""
                ' Each level is checked and created in turn, which builds ruta as
                ' "nominas/ordinarias/2099/04/" with a trailing slash.
                For Each d In {"nominas", "ordinarias", "2099", "04"}
                    ruta &= d & "/"
                    If Not sftp.Exists(ruta) Then sftp.CreateDirectory(ruta)
                Next
                ' The name uses IDPERSONA, which only has a value after the SaveChanges above.
                Dim pdf = ruta & "209904-" & p.IDPERSONA & ".pdf"
                ' The three bytes only need to exist on the server. Their content is never
                ' checked.
                sftp.UploadFile(New IO.MemoryStream({1, 2, 3}), pdf)
                Dim preguntas As New List(Of String)
                ' The callback records every question and answers True only while the list holds
                ' one entry, so the first question gets Yes and any later one gets No.
                AccionesPersonas.EliminaNominasPosterioresBaja(bd, p, Function(m)
                                                                          preguntas.Add(m)
                                                                          Return preguntas.Count = 1
                                                                      End Function)

                Assert.Equal(2, preguntas.Count)
                Assert.False(sftp.Exists(pdf))
                ' The header ids still in the database for the person are read back from the same
                ' transaction.
                Dim quedan = bd.NOMINATRABAJADORCABECERA.Where(Function(x) x.IDPERSONA = p.IDPERSONA).Select(Function(x) x.IDNOMINATRABAJADOR).ToList
                ' Both sides are sorted, so the order the query returns does not matter. The April
                ' ordinary header is the only one expected to be gone.
                Assert.Equal({marzo.IDNOMINATRABAJADOR, dieta.IDNOMINATRABAJADOR, mayo.IDNOMINATRABAJADOR}.OrderBy(Function(x) x), quedan.OrderBy(Function(x) x))
                tx.Rollback()
            End Using
        End Sub

        ' "Generar Periodos Complementaria": the complementary payslip's old periods go; it gets the social security
        ' payslip's periods (20 + 10 days), its base 1000 prorated (666.67 for 20 days) into each band, and the 598/998 totals.
        <Fact>
        Public Sub PeriodosDeLaComplementariaProrrateanSuBasePorDias()
            Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                ' Only 500, 598 and 998 are checked. 698 and 798 are created only so that those
                ' codes exist when GeneraPeriodosComplementaria runs.
                Dim t500 = TipoTramo(bd, "500"), t598 = TipoTramo(bd, "598"), t998 = TipoTramo(bd, "998")
                TipoTramo(bd, "698") : TipoTramo(bd, "798")
                Dim p = Persona(bd)
                Dim complementaria = NominasTests.Nomina(bd, "TIPONOM.N", 5), ss = NominasTests.Nomina(bd, "TIPONOM.S", 5)
                complementaria.DESCRIPCION = "NOMINA COMPLEMENTARIA" : ss.DESCRIPCION = "NOMINA SEGURIDAD SOCIAL"
                Dim nom = Cabecera(complementaria, p), nomFS = Cabecera(ss, p)
                nom.TOTALDEVENGADO = 1000D
                ' The 99-day period must not survive, since the assertion below expects only the
                ' 10- and 20-day periods.
                nom.PERIODOSSILTRA.Add(New PERIODOSSILTRA With {.DIAS = 99})
                Dim p20 As New PERIODOSSILTRA With {.DIAS = 20, .CNAE = "8411"}
                ' The 2000 here is the social security base. The expected 666.67 comes from the
                ' complementary's 1000 instead: 1000 × 20 / (20 + 10) = 666.67. Then 23.6% of that
                ' is 157.33 and 4.7% is 31.33.
                p20.TRAMOSSILTRA.Add(New TRAMOSSILTRA With {.IDTIPOTRAMO = t500.IDTIPOTRAMOS, .TIPOSTRAMOS = t500, .IMPORTE = 2000D, .PORCENTAJEEMPRESA = 23.6D, .PORCENTAJETRABAJADOR = 4.7D})
                nomFS.PERIODOSSILTRA.Add(p20)
                nomFS.PERIODOSSILTRA.Add(New PERIODOSSILTRA With {.DIAS = 10})
                bd.DetectChanges() : bd.SaveChanges()

                AccionesPersonas.GeneraPeriodosComplementaria(bd, nom)

                ' Ordering by DIAS puts the 20-day period at index 1.
                Dim periodos = bd.PERIODOSSILTRA.Where(Function(x) x.IDNOMINATRABAJADORCABECERA = nom.IDNOMINATRABAJADOR).OrderBy(Function(x) x.DIAS).ToList
                Assert.Equal({10D, 20D}, periodos.Select(Function(x) x.DIAS.Value))
                ' The CNAE of the source period is expected to be copied.
                Assert.Equal("8411", periodos(1).CNAE)
                Dim id = periodos(1).IDPERIODOSILTRA
                ' The lambda finds the band of the 20-day period for a given band type.
                Dim tramo = Function(t As TIPOSTRAMOS) bd.TRAMOSSILTRA.First(Function(x) x.IDPERIODOSILTRA = id AndAlso x.IDTIPOTRAMO = t.IDTIPOTRAMOS)
                Assert.Equal({666.67D, 157.33D, 31.33D}, {tramo(t500).IMPORTE.Value, tramo(t500).IMPORTEEMPRESA.Value, tramo(t500).IMPORTETRABAJADOR.Value})
                ' Band 598 is expected to repeat the employer and worker amounts of band 500.
                Assert.Equal({157.33D, 31.33D}, {tramo(t598).IMPORTEEMPRESA.Value, tramo(t598).IMPORTETRABAJADOR.Value})
                ' 157.33 + 31.33 = 188.66, the total of the employer and worker amounts.
                Assert.Equal(188.66D, tramo(t998).IMPORTEGLOBAL.Value)
                tx.Rollback()
            End Using
        End Sub

        ' In January only the ACTI period is copied (the untyped one is skipped), so the counts differ: the "parate"
        ' deduction line (not concept 1070) and TOTALSEGURIDADSOCIAL become the worker's contribution of that period
        ' (4.7% of 666.67), not 0.
        <Fact>
        Public Sub ComplementariaConMenosPeriodosRecalculaLaDeduccionDeSeguridadSocial()
            Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                Dim t500 = TipoTramo(bd, "500")
                TipoTramo(bd, "598") : TipoTramo(bd, "698") : TipoTramo(bd, "798") : TipoTramo(bd, "998")
                Dim p = Persona(bd)
                Dim complementaria = NominasTests.Nomina(bd, "TIPONOM.N", 1), ss = NominasTests.Nomina(bd, "TIPONOM.S", 1)
                complementaria.DESCRIPCION = "NOMINA COMPLEMENTARIA" : ss.DESCRIPCION = "NOMINA SEGURIDAD SOCIAL"
                Dim nom = Cabecera(complementaria, p), nomFS = Cabecera(ss, p)
                nom.TOTALDEVENGADO = 1000D
                ' The line starts at 99 with IDENUMERACIONCONCEPTONOMINA 0, so any change to it
                ' comes from the recalculation.
                Dim linea As New NOMINATRABAJADORLINEA With {.PERCEPCIONDEDUCCION = "parate", .IDENUMERACIONCONCEPTONOMINA = 0, .CANTIDAD = 1D, .IMPORTE = 99D, .TOTALDEDUCCIONES = 99D}
                nom.NOMINATRABAJADORLINEA.Add(linea)
                ' Only this period gets the ACTI type. The 10-day period below has none.
                Dim p20 As New PERIODOSSILTRA With {.DIAS = 20, .IDTIPOPERIODOTRAMO = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPERTRAM.ACTI").IDENUMERACION}
                p20.TRAMOSSILTRA.Add(New TRAMOSSILTRA With {.IDTIPOTRAMO = t500.IDTIPOTRAMOS, .TIPOSTRAMOS = t500, .IMPORTE = 2000D, .PORCENTAJEEMPRESA = 23.6D, .PORCENTAJETRABAJADOR = 4.7D})
                nomFS.PERIODOSSILTRA.Add(p20)
                nomFS.PERIODOSSILTRA.Add(New PERIODOSSILTRA With {.DIAS = 10})
                bd.DetectChanges() : bd.SaveChanges()

                AccionesPersonas.GeneraPeriodosComplementaria(bd, nom)

                ' Single also checks that exactly one period was created.
                Assert.Equal(20D, bd.PERIODOSSILTRA.Single(Function(x) x.IDNOMINATRABAJADORCABECERA = nom.IDNOMINATRABAJADOR).DIAS.Value)
                ' 31.33 is 4.7% of 666.67 (1000 × 20 / 30), so the divisor is still 30 days
                ' although only the 20-day period was copied.
                Assert.Equal({31.33D, 31.33D, 31.33D}, {linea.IMPORTE.Value, linea.TOTALDEDUCCIONES.Value, nom.TOTALSEGURIDADSOCIAL})
                tx.Rollback()
            End Using
        End Sub

        ' "Retribuciones Puesto Básico": c:\tmp\<categoria>_<fecha>.xlsx lists the post's concepts (12 payments, 2 for
        ' an extra) and the employer's contributions on the monthly base 2000 + 1200/6 capped at NOM.TMXSS (2100), summed.
        <Fact>
        Public Sub HojaDeRetribucionesDelPuestoConCotizacionesSobreLaBaseTopada()
            ' A fresh temp folder is used as the working directory during the test and is deleted
            ' afterwards.
            Dim carpeta = IO.Path.Combine(IO.Path.GetTempPath(), "i16b" & Guid.NewGuid.ToString("N"))
            IO.Directory.CreateDirectory(carpeta)
            Dim anterior = Environment.CurrentDirectory
            Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                Try
                    Environment.CurrentDirectory = carpeta
                    ' The cap is changed inside the transaction, so the rollback restores it.
                    bd.ENUMERACIONES.First(Function(x) x.CODIGO = "NOM.TMXSS").VALORNUMERICO1 = 2100D
                    Dim p = Persona(bd)
                    ' These percentages are expected in column C of the common-contingencies and
                    ' unemployment rows.
                    p.CONTRATOS = New CONTRATOS With {.DESCRIPCION = "PRUEBA J55", .CONTCOMUNPORCENTEMPR = 23.6D, .DESEMPLEOPORCENTAJEEMPRESA = 5.5D}
                    ' VALORNUMERICO1 1.5 is expected as the percentage of the IT row.
                    Dim ocupacion As New ENUMERACIONES With {.CODIGO = "OCUP.PRUEBAJ55", .DESCRIPCION = "OCUPACION", .VALORNUMERICO1 = 1.5D}
                    bd.ENUMERACIONES.AddObject(ocupacion)
                    ' Saving first gives the new occupation its IDENUMERACION before it is
                    ' assigned to the person.
                    bd.SaveChanges()
                    p.IDOCUPACION = ocupacion.IDENUMERACION
                    ' A random suffix keeps the category, and so the file name, unique.
                    Dim categoria = "J55 " & Guid.NewGuid.ToString("N").Substring(0, 6)
                    Dim pt As New PUESTOSTRABAJO With {.FECHAINICIO = New Date(2099, 3, 1), .TIPOSPUESTOSTRABAJO = New TIPOSPUESTOSTRABAJO With {.DESCRIPCION = categoria}}
                    pt.CONCEPTOSPUESTOSDETRABAJO.Add(New CONCEPTOSPUESTOSDETRABAJO With {.DESCRIPCION = "SUELDO", .IMPORTE = 2000D})
                    pt.CONCEPTOSPUESTOSDETRABAJO.Add(New CONCEPTOSPUESTOSDETRABAJO With {.DESCRIPCION = "PAGA EXTRA", .IMPORTE = 1200D, .EXTRA = True})
                    p.PUESTOSTRABAJO.Add(pt)
                    bd.DetectChanges() : bd.SaveChanges()

                    Dim fichero = RetribucionesPuestos.HojaPuestoBasico(bd, pt)

                    ' The date part is year, month and day with no padding: 2099, 3 and 1 give
                    ' "209931".
                    Assert.Equal("c:\tmp\" & categoria & "_209931.xlsx", fichero)
                    Dim libro As New DevExpress.Spreadsheet.Workbook
                    libro.LoadDocument(IO.File.ReadAllBytes(fichero), DevExpress.Spreadsheet.DocumentFormat.Xlsx)
                    Dim h = libro.Worksheets(0)
                    ' Columns A to D of row n are joined with "|".
                    Dim fila = Function(n As Integer) String.Join("|", {"A", "B", "C", "D"}.Select(Function(c) h.Cells(c & n).Value.ToString))
                    ' The base is 2000 + 1200 / 6 = 2200, which is over the 2100 cap, so every
                    ' contribution row shows 2100. The comma replacement makes the check
                    ' independent of the culture's decimal separator.
                    Assert.Equal({"SUELDO|12|1|2000", "PAGA EXTRA|2|1|1200", "COTIZACION CONTINGENCIAS COMUNES EMPRESA|12|23.6|2100", "IT |12|1.5|2100", "COTIZACION DESEMPLEO|12|5.5|2100"},
                                 Enumerable.Range(5, 5).Select(Function(n) fila(n).Replace(",", ".")))
                    ' E7 multiplies the number of payments by the contribution rounded to two
                    ' decimals.
                    Assert.Equal("=B7*ROUND(C7/100*D7,2)", h.Cells("E7").Formula)
                    Assert.Equal("=SUM(E5:E9)", h.Cells("E10").Formula)
                Finally
                    Environment.CurrentDirectory = anterior
                    ' Cleanup runs even when an assertion fails. The working directory is restored
                    ' before the folder is deleted.
                    IO.Directory.Delete(carpeta, True)
                    tx.Rollback()
                End Try
            End Using
        End Sub

        ' ucPersona action 3 -> ucDevengosContabilidad: the years of the person's key-A accruals not in a payroll, once
        ' each; the accruals of one year. An accrual in a payroll or of another key is left out.
        <Fact>
        Public Sub DevengosDeContabilidadSinNominaPorNifYAño()
            Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                Dim p = Persona(bd)
                Dim a = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CLAVDEV.A")
                Dim otra As New ENUMERACIONES With {.CODIGO = "CLAVDEV.PRUEBA", .DESCRIPCION = "OTRA"}
                Dim n = NominasTests.Nomina(bd, "TIPONOM.N", 1)
                ' Accruals are linked to the person only through the perceptor's NIF.
                Dim pc As New PERCEPTORES With {.NIFPERCEPTOR = p.NIF}
                ' CType(Nothing, Integer?) makes If return a Nullable Integer. With a plain
                ' Nothing, IDNOMINA would get 0 instead of no value.
                Dim d = Function(Año As Integer, Clave As ENUMERACIONES, Nomina As NOMINAS) New DEVENGOS With {.EJERCICIO = Año, .CLAVE = Clave, .FECHA = New Date(Año, 1, 1), .IDNOMINA = If(Nomina Is Nothing, CType(Nothing, Integer?), Nomina.IDNOMINAS)}
                bd.PERCEPTORES.AddObject(pc)
                ' The perceptor is saved before its accruals are added to its collection.
                bd.SaveChanges()
                ' The rows are two years without a payroll (2098 once, 2099 twice), 2097 inside a
                ' payroll, and 2096 under another key.
                For Each x In {d(2098, a, Nothing), d(2099, a, Nothing), d(2099, a, Nothing), d(2097, a, n), d(2096, otra, Nothing)}
                    pc.DEVENGOS.Add(x)
                Next
                bd.DetectChanges() : bd.SaveChanges()

                ' 2099 has two accruals but is expected only once.
                Assert.Equal({2098, 2099}, DevengosContabilidad.EjerciciosSinNomina(bd, p).Select(Function(x) x.Value).OrderBy(Function(x) x))
                Assert.Equal(2, DevengosContabilidad.DevengosSinNomina(bd, p.NIF, 2099).Count)
                Assert.Empty(DevengosContabilidad.DevengosSinNomina(bd, p.NIF, 2097))
                tx.Rollback()
            End Using
        End Sub

        ' The deputies list holds deputies whose allowances have not ended (all deputies with the leave box), no other
        ' staff; opened from the tarjetas/controlhorario menus it cannot create or delete.
        <Fact>
        Public Sub ListaDeDiputadosYPermisosSegunElMenu()
            Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                ' Persons of this type are the ones the deputies list is about. The fourth person
                ' keeps its default type.
                Dim alto = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.ALTOCARGO").IDENUMERACION
                Dim activo = Persona(bd), futuro = Persona(bd), baja = Persona(bd), personal = Persona(bd)
                For Each x In {activo, futuro, baja}
                    x.IDTIPO = alto
                Next
                ' An end date still ahead keeps the person in the list. The 2001 date removes the
                ' person unless True is passed.
                futuro.FECHABAJADIETAS = New Date(2099, 1, 1)
                baja.FECHABAJADIETAS = New Date(2001, 1, 1)
                bd.SaveChanges()

                Dim ids = Function(b As Boolean) ListaDiputados.ObtieneRegistros(bd, b).Select(Function(x) x.IDPERSONA).ToList
                Assert.Equal({True, True, False, False}, {activo, futuro, baja, personal}.Select(Function(x) ids(False).Contains(x.IDPERSONA)))
                Assert.Equal({True, True, True, False}, {activo, futuro, baja, personal}.Select(Function(x) ids(True).Contains(x.IDPERSONA)))
                ' The third argument is always 1 in these checks.
                Dim permiso = Function(m As String) ListaDiputados.ObtienePermisos(bd, m, 1)
                Assert.Equal({True, True}, {permiso("").Nuevos, permiso("").Eliminar})
                ' The menu is given as both "Tarjetas" and "tarjetas". Editing stays allowed while
                ' creating and deleting do not.
                Assert.Equal({False, False, True}, {permiso("Tarjetas").Nuevos, permiso("controlhorario").Eliminar, permiso("tarjetas").Modificar})
                tx.Rollback()
            End Using
        End Sub

    End Class

End Namespace
