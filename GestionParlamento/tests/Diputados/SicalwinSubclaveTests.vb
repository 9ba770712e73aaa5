Imports bdParlamento
Imports Xunit

Namespace Diputados

    ''' <summary>The Sicalwin import of rows without a subkey.</summary>
    Public Class SicalwinSubclaveTests

        ' A row with an empty subkey is imported once: both imports (ucDevengos and ucPerceptores) find the accrual without
        ' subkey and add nothing on a later run.
        <Fact>
        Public Sub UnaFilaSinSubclaveSeImportaUnaSolaVez()
            Dim a = DiputadosTests.Nif()
            DiputadosTests.Sicalwin({a, "SIN SUBCLAVE", "L", "", #7/1/2026#, 200D, 30D})
            Dim nP, nD As Integer
            Using bd = Utilidades.NuevaConexion(Utilidades.ObtieneCBD(), NivelLogs.Normal)
                GestionDevengos.ImportaSicalwinDevengos(bd, nP, nD)
                Assert.Equal({1, 1}, {nP, nD})
            End Using
            nP = 0 : nD = 0
            Using bd = Utilidades.NuevaConexion(Utilidades.ObtieneCBD(), NivelLogs.Normal)
                GestionDevengos.ImportaSicalwinDevengos(bd, nP, nD)
                GestionDevengos.ImportaSicalwinPerceptores(bd, nP, nD)
                Assert.Equal({0, 0}, {nP, nD})
                Assert.Null(bd.PERCEPTORES.Single(Function(x) x.NIFPERCEPTOR = a).DEVENGOS.Single().IDSUBCLAVE)
            End Using
        End Sub

    End Class

End Namespace
