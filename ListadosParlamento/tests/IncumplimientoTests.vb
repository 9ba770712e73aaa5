Imports System.IO
Imports bdParlamento
Imports ListadosParlamento
Imports Xunit

' The non-compliance listing of ucPicadasEFincumplimiento, laid out with the seeded LISINCU template.
Public Class IncumplimientoTests

    ' Monday and Tuesday kept the schedule (entry before the 09:00 obliged start, exit after 14:00); on Wednesday the
    ' entry is late and Thursday has no punch: with Incumplimiento only those two days are listed, whole, with the
    ' person and the totals; without it every day.
    <Fact>
    Public Sub ConIncumplimientoSoloSalenLosDiasQueNoCumplenElHorario()
        Using bd = ListadosTests.Conexion()
            bd.Connection.Open()
            Dim tx = bd.Connection.BeginTransaction()
            Dim p = ListadosTests.PersonaConPicadas(bd)
            p.PICADAS.Add(New PICADAS With {.HORA = #3/5/2031 9:20:00 AM#})
            p.PICADAS.Add(New PICADAS With {.HORA = #3/5/2031 3:00:00 PM#})
            bd.SaveChanges()
            Dim pl = bd.PLANTILLAS.First(Function(x) x.CODIGO = "LISINCU")
            Dim Listado = Function(Incumplimiento As Boolean)
                              Dim fichero = Path.GetTempFileName()
                              Call New GeneraXHTMLPicadasEF(pl).Generar(bd, #3/3/2031#, #3/6/2031#, False, New List(Of PERSONAS) From {p}, fichero, True, Incumplimiento)
                              Dim html = File.ReadAllText(fichero)
                              File.Delete(fichero)
                              Return html
                          End Function

            Dim incumplimientos = Listado(True)
            Assert.Contains("<th colspan=""8"">LISTADOS, " & p.NOMBRE & " (12345678Z)</th>", incumplimientos)
            Assert.Contains("<tr class=""""><td>05/03/2031</td><td>09:20</td><td>09:20</td><td></td><td></td><td></td><td></td><td>-00:20</td></tr>", incumplimientos)
            Assert.Contains("<tr class=""""><td>05/03/2031</td><td>15:00</td>", incumplimientos)
            Assert.Contains("<tr class=""rojo""><td>06/03/2031</td><td></td><td></td><td>AUSENTE</td><td>07:00</td><td></td><td>-07:00</td><td>-05:00</td></tr>", incumplimientos)
            Assert.Contains("<th>-5:20</th></tr></table>", incumplimientos)
            Assert.DoesNotContain("03/03/2031", incumplimientos)
            Assert.DoesNotContain("04/03/2031", incumplimientos)
            Dim todo = Listado(False)
            For Each d In {"03/03/2031", "04/03/2031", "05/03/2031", "06/03/2031"}
                Assert.Contains("<td>" & d & "</td>", todo)
            Next
            tx.Rollback()
        End Using
    End Sub

End Class
