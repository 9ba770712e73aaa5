Imports System.IO
Imports System.Text
Imports bdParlamento
Imports Xunit

Namespace Ficheros

    Public Class Modelo190Tests

        ' Model 190 of a year: one key-A record per recipient from the audited accruals, declarant totals.
        <Fact>
        Public Sub ElModelo190SumaLosDevengosFiscalizadosDelAñoPorPerceptor()
            ' A random year keeps only this run's accruals in the year the model is generated for.
            Dim año = New Random().Next(3000, 9000)
            Dim n = New Random().Next(10000000, 99999999).ToString
            Using bd = Utilidades.NuevaConexion(Utilidades.ObtieneCBD(), NivelLogs.Normal)
                ' Band types 563 and 663 are added only when missing, so reruns don't create
                ' duplicates.
                For Each codigo In {"563", "663"}
                    If Not bd.TIPOSTRAMOS.Any(Function(t) t.CODIGO = codigo) Then bd.TIPOSTRAMOS.AddObject(New TIPOSTRAMOS With {.CODIGO = codigo, .DESCRIPCION = "TRAMO " & codigo})
                Next
                ' The seeded key CLAVDEV.A, which the single record is expected to carry as A.
                Dim claveA = bd.ENUMERACIONES.First(Function(e) e.CODIGO = "CLAVDEV.A")
                Dim p As New PERCEPTORES With {.NIFPERCEPTOR = n & "Z", .APELLIDOSNOMBREDENOMINACION = "PONENTE EXTERNO " & n, .CODIGOPROVINCIA = "30"}
                ' Each row is amount, withholding and whether audited; the unaudited 900/90 is
                ' left out, giving 1000 + 500 = 1500 and 150 + 75 = 225.
                For Each d In {({1000D, 150D, 1}), ({500D, 75D, 1}), ({900D, 90D, 0})}
                    bd.DEVENGOS.AddObject(New DEVENGOS With {.PERCEPTORES = p, .CLAVE = claveA, .FECHA = New Date(año, 4, 1), .PERCEPCIONESINTEGRAS = d(0), .RETENCIONES = d(1),
                                                             .FECHAFISCALIZACION = If(d(2) = 1, New Date(año, 4, 15), CType(Nothing, Date?))})
                Next
                bd.SaveChanges()

                Dim f = Path.GetTempFileName()
                ' These four are filled by GeneraFichero190 through ByRef arguments.
                Dim situacion = "", registros = 0, percepciones = 0.0, retenciones = 0.0
                Dim datos = GestionParlamento.Modelo190Parlamento.GeneraFichero190(bd, año, f, situacion, registros, percepciones, retenciones)
                Dim l = File.ReadAllLines(f, Encoding.GetEncoding("ISO-8859-1"))
                File.Delete(f)

                ' One record, because both audited accruals belong to the same recipient and key.
                Assert.Equal(1, registros)
                Assert.Equal(1500.0, percepciones)
                Assert.Equal(225.0, retenciones)
                Dim r = Assert.Single(datos.Perceptores)
                Assert.Equal({"A", n & "Z", "30"}, {r.ClavePercepcion, r.NifPerceptor, r.CodigoProvincial})
                ' The declarant line plus one recipient line.
                Assert.Equal(2, l.Length)
                Assert.Equal(año.ToString, l(0).Substring(4, 4))
                ' 1500 written as a sign space, 13 integer digits and 2 decimals.
                Assert.Equal(" 000000000150000", l(0).Substring(144, 16))
                Assert.Equal("000000000022500", l(0).Substring(160, 15))
                Assert.Equal(n & "Z", l(1).Substring(17, 9))
            End Using
        End Sub

    End Class

End Namespace
