Imports bdParlamento
Imports Xunit

Namespace Ficheros

    Public Class Modelo111Tests

        ' After printing Model 111 the accruals are marked declared; action 4 takes one back out.
        <Fact>
        Public Sub LosDevengosImpresosQuedanDeclaradosYSePuedenSacarDeLaDeclaracion()
            Using bd = Utilidades.NuevaConexion(Utilidades.ObtieneCBD(), NivelLogs.Normal)
                ' A declaration for month 6, which the two accruals below are assigned to.
                Dim d As New DECLARACIONESDEVENGOS With {.AÑO = 2024, .MES = 6}
                bd.DECLARACIONESDEVENGOS.AddObject(d)
                Dim devengos = {New DEVENGOS With {.FECHA = New Date(2024, 6, 10), .CONCEPTO = "CURSO", .PERCEPCIONESINTEGRAS = 300D, .RETENCIONES = 45D, .FECHAFISCALIZACION = New Date(2024, 6, 20)},
                                New DEVENGOS With {.FECHA = New Date(2024, 6, 12), .CONCEPTO = "PONENCIA", .PERCEPCIONESINTEGRAS = 200D, .RETENCIONES = 30D, .FECHAFISCALIZACION = New Date(2024, 6, 21)}}
                For Each dv In devengos : bd.DEVENGOS.AddObject(dv) : Next
                bd.SaveChanges()

                ' The checks query the database, so the links and the date are expected to be
                ' saved by MarcaDeclarados itself.
                GestionParlamento.DeclaracionModelo111.MarcaDeclarados(bd, d, devengos.ToList)
                Assert.Equal(Date.Today, d.FECHADECLARACION.Value)
                Assert.Equal(2, bd.DEVENGOS.Count(Function(x) x.IDDECLARACION = d.IDDECLARACION))

                ' The return value is the number of accruals taken out, one here.
                Assert.Equal(1, GestionParlamento.DeclaracionModelo111.QuitaDeLaDeclaracion(bd, {devengos(1)}))
                Dim iddevengo = devengos(1).IDDEVENGO
                ' The removed accrual loses its declaration id, read back from the database.
                Assert.Null(bd.DEVENGOS.Where(Function(x) x.IDDEVENGO = iddevengo).Select(Function(x) x.IDDECLARACION).First)
                ' The declaration itself keeps its date after an accrual leaves it.
                Assert.Equal(Date.Today, bd.DECLARACIONESDEVENGOS.First(Function(x) x.IDDECLARACION = d.IDDECLARACION).FECHADECLARACION.Value)
            End Using
        End Sub

    End Class

End Namespace
