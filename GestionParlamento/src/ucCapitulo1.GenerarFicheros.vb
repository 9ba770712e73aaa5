Imports DevExpress.Xpf.Core

Partial Public Class ucCapitulo1

    ''' <summary>Action 1: the files of the selected CAPITULO1 items for the year, into the chosen folder.</summary>
    Private Sub GenerarFicheros()
        Try
            Dim items = DirectCast(gc.ElementosSeleccionados, IList).Cast(Of bdParlamento.ENUMERACIONES).ToList
            Dim directorio = CStr(beDirectorioManual.EditValue)
            Dim ficheros = Capitulo1.Ficheros.GeneraFicheros(bd, items, CInt(teAño.EditValue), directorio)
            My.Settings.UltimaRuta = directorio
            DXMessageBox.Show("Se han generado " & ficheros.Count.ToString & " ficheros en " & directorio, "Capítulo 1")
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

End Class
