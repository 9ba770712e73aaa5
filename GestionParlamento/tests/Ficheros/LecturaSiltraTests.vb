Imports System.IO
Imports bdParlamento
Imports Xunit

Namespace Ficheros

    Public Class LecturaSiltraTests

        ''' <summary>
        ''' A SILTRA date on day d of the stored period's month and year, with the day as two digits
        ''' and the month as the generated enum item.
        ''' </summary>
        Private Shared Function Fecha(d As Integer) As siltra.Fecha1
            Return New siltra.Fecha1 With {.Dia = d.ToString("00"), .Mes = siltra.Mes1.Item05, .Anho = "2024"}
        End Function

        ' A SILTRA calculation response read from its XML and compared with the payroll's stored bands.
        <Fact>
        Public Sub LaRespuestaDeCalculosSeComparaConLosTramosDeLaNomina()
            ' The random number is the affiliation number and the account's number and, prefixed
            ' with K, the NIF and band codes, so the file matches only this run's rows.
            Dim n = New Random().Next(100000000, 999999999)
            Dim k = "K" & n.ToString
            Using bd = Utilidades.NuevaConexion(Utilidades.ObtieneCBD(), NivelLogs.Normal)
                Dim cuenta As New CUENTASCOTIZACIONPATRONAL With {.CODIGO = "30" & n.ToString}
                Dim persona As New PERSONAS With {.NIF = k, .APELLIDOS = "SILTRA " & k, .NOMBRE = "ANA", .NUMEROAFILIACIONMUTUA = n.ToString, .CUENTASCOTIZACIONPATRONAL = cuenta}
                Dim nomina As New NOMINAS With {.DESCRIPCION = "NOMINA " & k}
                Dim t1 As New TIPOSTRAMOS With {.CODIGO = k & "1", .DESCRIPCION = "CONTINGENCIAS COMUNES"}
                Dim t2 As New TIPOSTRAMOS With {.CODIGO = k & "2", .DESCRIPCION = "DESEMPLEO"}
                Dim c As New NOMINATRABAJADORCABECERA With {.PERSONAS = persona, .NOMINAS = nomina}
                ' One stored period of 31 days with two bands: k1 with base 1000, company 236 and
                ' worker 40, and k2 with base 1000, company 55 and worker 15.5.
                Dim p As New PERIODOSSILTRA With {.FECHAINICIO = New Date(2024, 5, 1), .FECHAFIN = New Date(2024, 5, 31), .DIAS = 31}
                c.PERIODOSSILTRA.Add(p)
                p.TRAMOSSILTRA.Add(New TRAMOSSILTRA With {.TIPOSTRAMOS = t1, .IMPORTE = 1000D, .IMPORTEEMPRESA = 236D, .IMPORTETRABAJADOR = 40D})
                p.TRAMOSSILTRA.Add(New TRAMOSSILTRA With {.TIPOSTRAMOS = t2, .IMPORTE = 1000D, .IMPORTEEMPRESA = 55D, .IMPORTETRABAJADOR = 15.5D})
                bd.NOMINATRABAJADORCABECERA.AddObject(c)
                bd.SaveChanges()

                ' File amounts carry two implied decimals: k1 reads as base 1000, company 236 and
                ' worker 47, so only the worker amount differs; k9 has no band type in the
                ' database.
                Dim tramo As New siltra.Tramo1 With {.FechaDesde = Fecha(1), .FechaHasta = Fecha(31), .DiasCotizados = "31", .CalculosTramo = {
                    New siltra.DatoCalculado With {.Codigo = k & "1", .ValorBase = "100000", .ValorCuotaEmpresarial = "23600", .ValorCuotaTrabajador = "4700"},
                    New siltra.DatoCalculado With {.Codigo = k & "9", .ValorBase = "5000", .ValorCuotaEmpresarial = "100", .ValorCuotaTrabajador = "0"}}}
                ' Province 30 plus the number match the stored account code, and Naf matches the
                ' person's NUMEROAFILIACIONMUTUA.
                Dim respuesta As New siltra.Calculos With {.Liquidacion = New siltra.Liquidacion1 With {
                    .Ccc = New siltra.CtaCot1 With {.Provincia = "30", .Numero = n.ToString},
                    .Trabajadores = {New siltra.Trabajador1 With {.Naf = n.ToString, .Ipf = New siltra.TIpf With {.NumeroIpf = "00" & k}, .Tramos = {tramo}}}}}
                Dim f = Path.GetTempFileName()
                ' Serialised to XML, the form ComparaCalculos reads from the path.
                norbeno.Utilidades.serializar(respuesta, f, False)

                ' Set by ComparaCalculos through its ByRef argument.
                Dim cambios As Boolean
                Dim d = GestionParlamento.LecturaFicherosSiltra.ComparaCalculos(bd, f, nomina.IDNOMINAS, cambios)
                File.Delete(f)

                Assert.True(cambios)
                Dim fila = Assert.Single(d)
                Assert.Equal(persona.IDPERSONA, fila.IDPERSONA)
                Dim periodo = Assert.Single(fila.PERIODOS)
                Assert.Equal(31, periodo.DIAS)
                ' File bands come first in file order, then the stored band missing from the file.
                Assert.Equal({k & "1", k & "9", k & "2"}, periodo.TRAMOS.Select(Function(x) x.CODIGO))
                Dim cc = periodo.TRAMOS(0)
                ' The stored worker amount 40 differs from the file's 47, so an incidence is
                ' written.
                Assert.StartsWith("No coincide importe trabajador. Fichero=47", cc.INCIDENCIAS)
                ' The company percentage is 236 / 1000 × 100 = 23.6.
                Assert.Equal(23.6, cc.PORCENTAJEEMPRESA)
                Assert.Equal("** DESCONOCIDO **", periodo.TRAMOS(1).DESCRIPCION)
                Assert.Equal("No se encuentra tramo en la BD.", periodo.TRAMOS(1).INCIDENCIAS)
                Assert.Equal("Tramo no existente en fichero.", periodo.TRAMOS(2).INCIDENCIAS)
                ' Computed from the stored band alone: 15.5 / 1000 × 100 = 1.55.
                Assert.Equal(1.55, periodo.TRAMOS(2).PORCENTAJETRABAJADOR)
            End Using
        End Sub

    End Class

End Namespace
