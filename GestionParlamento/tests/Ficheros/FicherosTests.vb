Imports System.IO
Imports System.Text
Imports bdParlamento
Imports Xunit

Namespace Ficheros

    Public Class FicherosTests

        ''' <summary>
        ''' Every test in this class that touches the database opens its context here, from the
        ''' connection string ObtieneCBD returns, with normal logging; callers dispose it through
        ''' Using.
        ''' </summary>
        Private Shared Function Conexion() As parlamentoEntities
            Return Utilidades.NuevaConexion(Utilidades.ObtieneCBD(), NivelLogs.Normal)
        End Function

        ' The Chapter 1 files of the seeded CAPITULO1 items for a year of this run only.
        <Fact>
        Public Sub Capitulo1GeneraJubilacionesYCuotaPatronalDelAño()
            ' A random year between 3000 and 8999 keeps this run's people, payslips and files
            ' apart from seeded data and earlier runs; every date and the file suffix derive from
            ' it.
            Dim año = New Random().Next(3000, 9000)
            Using bd = Conexion()
                Dim sufijo = año.ToString
                ' Born 65 years before the year, so this person reaches 65 within it; baja is the
                ' same age but has a FECHABAJA in the year before, joven is 40, and the retirement
                ' file is expected to hold only jubila.
                Dim jubila As New PERSONAS With {.NIF = "J" & sufijo, .APELLIDOS = "JUBILA " & sufijo, .NOMBRE = "ANA", .FECHANACIMIENTO = New Date(año - 65, 3, 1)}
                Dim baja As New PERSONAS With {.NIF = "B" & sufijo, .APELLIDOS = "BAJA " & sufijo, .NOMBRE = "LUIS", .FECHANACIMIENTO = New Date(año - 65, 5, 1), .FECHABAJA = New Date(año - 1, 1, 1)}
                Dim joven As New PERSONAS With {.NIF = "Y" & sufijo, .APELLIDOS = "JOVEN " & sufijo, .NOMBRE = "EVA", .FECHANACIMIENTO = New Date(año - 40, 5, 1)}
                For Each p In {jubila, baja, joven} : bd.PERSONAS.AddObject(p) : Next
                ' Saved first so joven gets its store-generated IDPERSONA, which the payslip
                ' headers below copy as a plain id.
                bd.SaveChanges()
                ' Two monthly payslips for joven, each with one period of two bands whose company
                ' amounts add to 125.25, so the employer-contribution total is 2 × 125.25 =
                ' 250.50.
                For Each mes In {1, 2}
                    Dim c As New NOMINATRABAJADORCABECERA With {.IDPERSONA = joven.IDPERSONA, .AÑONOMINA = año, .MESNOMINA = mes}
                    Dim per As New PERIODOSSILTRA With {.FECHAINICIO = New Date(año, mes, 1), .FECHAFIN = New Date(año, mes, 28)}
                    c.PERIODOSSILTRA.Add(per)
                    per.TRAMOSSILTRA.Add(New TRAMOSSILTRA With {.IMPORTEEMPRESA = 100D})
                    per.TRAMOSSILTRA.Add(New TRAMOSSILTRA With {.IMPORTEEMPRESA = 25.25D})
                    bd.NOMINATRABAJADORCABECERA.AddObject(c)
                Next
                bd.SaveChanges()

                ' Ordering by CODIGO puts CAPITULO1.CUOPAT before CAPITULO1.JUB, the same order
                ' the returned file names are asserted in, so ficheros(0) is the contribution
                ' file.
                Dim items = bd.ENUMERACIONES.Where(Function(x) x.CODIGO = "CAPITULO1.JUB" Or x.CODIGO = "CAPITULO1.CUOPAT").OrderBy(Function(x) x.CODIGO).ToList
                Dim dir = Path.Combine(Path.GetTempPath(), "cap1_" & sufijo)
                Directory.CreateDirectory(dir)
                ' GeneraFicheros writes its CSVs into dir and returns their full paths, which are
                ' read below.
                Dim ficheros = GestionParlamento.Capitulo1.Ficheros.GeneraFicheros(bd, items, año, dir)

                Assert.Equal({"CUOTA PATRONAL " & sufijo & ".csv", "JUBILACIONES " & sufijo & ".csv"}, ficheros.Select(Function(f) Path.GetFileName(f)))
                ' The CSVs are read as ISO-8859-1, the encoding the test expects them to be
                ' written in.
                Dim cuota = File.ReadAllLines(ficheros(0), Encoding.GetEncoding("ISO-8859-1"))
                Assert.Equal("DNI;NombreApellidos;TipoPersona;CuotaPatronal", cuota(0))
                ' One data row: NIF, surname comma name, an empty person type and the summed
                ' amount with a comma decimal, 250,50; jubila and baja have no payslips and do not
                ' appear.
                Assert.Equal({"Y" & sufijo & ";JOVEN " & sufijo & ", EVA;;250,50"}, cuota.Skip(1))
                Dim jub = File.ReadAllLines(ficheros(1), Encoding.GetEncoding("ISO-8859-1"))
                ' The retirement row carries the birth date written as dd/MM/yyyy; baja, though
                ' the same age, is left out.
                Assert.Equal({"J" & sufijo & ";JUBILA " & sufijo & ", ANA;01/03/" & (año - 65).ToString}, jub.Skip(1))
            End Using
        End Sub

        ' The AEAT 190 file as ucGeneracion190 hands it over: one declarant and its recipients, 500 characters each.
        <Fact>
        Public Sub Modelo190EscribeDeclaranteYPerceptoresEnPosicionesFijas()
            Dim d As New norbeno.Modelo190.DatosModelo190
            d.Declarante = New norbeno.Modelo190.RegistroDeclarante With {.TipoRegistro = "1", .ModeloDeclaracion = "190", .Ejercicio = 2024,
                .NifDeclarante = "S0000000A", .ApeNombreRsoDeclarante = "Entidad Declarante", .TipodeSoporte = "T", .NumIdenDecla = "1900000000001",
                .NumTotaldePercepciones = "2", .ImpTotPercepcionesParEnt = 1500, .ImpTotPercepcionesParDec = 75, .ImpTotRetencionesParEnt = 225, .ImpTotRetencionesParDec = 5}
            d.Perceptores = New List(Of norbeno.Modelo190.RegistroPerceptor) From {
                New norbeno.Modelo190.RegistroPerceptor With {.TipoRegistro = "2", .ModeloDeclaracion = "190", .Ejercicio = 2024, .NifDeclarante = "S0000000A",
                    .NifPerceptor = "12345678Z", .ApeNombreRsoPerceptor = "Muñoz Pérez Ana", .CodigoProvincial = "30", .ClavePercepcion = "A", .SubClave = "00",
                    .PerDineNoIncaLabPerintParEnt = 1000, .PerDineNoIncaLabPerintParDec = 50, .PerDineNoIncaLabRetPraParEnt = 150, .PerDineNoIncaLabRetPraParDec = 3, .AñoNacimiento = 1970},
                New norbeno.Modelo190.RegistroPerceptor With {.TipoRegistro = "2", .ModeloDeclaracion = "190", .Ejercicio = 2024, .NifDeclarante = "S0000000A",
                    .NifPerceptor = "87654321X", .ApeNombreRsoPerceptor = "Gil Ruiz Juan", .ClavePercepcion = "L", .SubClave = "05"}}
            Dim f = Path.GetTempFileName()
            norbeno.Modelo190.Utilidades.GeneraFichero(d, f)

            Dim l = File.ReadAllLines(f, Encoding.GetEncoding("ISO-8859-1"))
            Assert.Equal(3, l.Length)
            Assert.All(l, Sub(x) Assert.Equal(500, x.Length))
            Assert.Equal("11902024S0000000AENTIDAD DECLARANTE", l(0).Substring(0, 35))
            Assert.Equal("000000002", l(0).Substring(135, 9))
            Assert.Equal(" 000000000150075", l(0).Substring(144, 16))
            Assert.Equal("000000000022505", l(0).Substring(160, 15))
            Assert.Equal("12345678Z", l(1).Substring(17, 9))
            Assert.Equal("MUÑOZ PÉREZ ANA", l(1).Substring(35, 40).TrimEnd)
            Assert.Equal("30A00 0000000100050", l(1).Substring(75, 19))
            Assert.Equal("0000000015003", l(1).Substring(94, 13))
            Assert.Equal("1970", l(1).Substring(152, 4))
            Assert.Equal("L05", l(2).Substring(77, 3))
            File.Delete(f)
        End Sub

        ' The SILTRA bases file sums only the periods that start in the payslip's own month.
        <Fact>
        Public Sub SiltraSoloSumaLosPeriodosQueEmpiezanEnElMesDeLaNomina()
            ' A payslip header that every period below points back to, so EsAltaRegularMes can
            ' compare each period's start with the header's year and month.
            Dim c As New NOMINATRABAJADORCABECERA With {.AÑONOMINA = 2024, .MESNOMINA = 5}
            Dim delMes As New PERIODOSSILTRA With {.FECHAINICIO = New Date(2024, 5, 10), .NOMINATRABAJADORCABECERA = c}
            Dim anterior As New PERIODOSSILTRA With {.FECHAINICIO = New Date(2024, 4, 1), .NOMINATRABAJADORCABECERA = c}
            Dim sinFecha As New PERIODOSSILTRA With {.NOMINATRABAJADORCABECERA = c}
            ' A start on day 10 of the payslip's own month counts; a start in the month before and
            ' a missing start both return False.
            Assert.True(GestionParlamento.dto.EsAltaRegularMes(delMes))
            Assert.False(GestionParlamento.dto.EsAltaRegularMes(anterior))
            Assert.False(GestionParlamento.dto.EsAltaRegularMes(sinFecha))
        End Sub

    End Class

End Namespace
