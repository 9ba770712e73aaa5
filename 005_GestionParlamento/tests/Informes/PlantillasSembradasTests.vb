Imports bdParlamento
Imports GestionParlamento
Imports GestionParlamento.Tests.InformesCombinacion
Imports GestionParlamento.Tests.PantallasNominas
Imports Xunit

' Issue 24: the jobs that stopped on a template or code the seed lacked, run on the seeded rows, each inside a
' rolled-back transaction.
Public Class PlantillasSembradasTests

    ' J43: ucLisPerCamPues prints CambiosPuesto's list with template LIPECAPU and the screen's dates as parameters.
    <Fact>
    Public Sub J43_ElListadoDeCambiosDePuestoSaleConSusPuestosYFechas()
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

End Class
