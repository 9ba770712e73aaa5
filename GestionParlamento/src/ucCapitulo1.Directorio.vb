' Lets the user pick a directory by typing it or using a folder browser, and checks that it
' exists. Whichever way the path arrives, it goes through the same check, and an invalid path is
' reported and cleared.
Imports bd = bdParlamento
Imports tsW = zendaVex
Imports LP = ListadosParlamento
Imports clases = ListadosParlamento.Clases
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid.TreeList
Imports DevExpress.Xpf.DocumentViewer
Imports TSpdfUtils

Partial Public Class ucCapitulo1
    Inherits System.Windows.Controls.UserControl
    Implements zendaVex.IApLineas

    Private Sub biVerDirectorio_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Pushes the typed text to the bound source before checking it; the ?. skips this when
            ' the editor has no binding.
            beDirectorioManual.GetBindingExpression(DevExpress.Xpf.Editors.BaseEdit.EditValueProperty)?.UpdateSource()
            beDirectorioManual.DoValidate()
            If beDirectorioManual.EditValue <> "" Then
                ' A missing directory throws into the Catch, so it ends like an access error: the
                ' user sees a message and the editor is cleared.
                If Not IO.Directory.Exists(beDirectorioManual.EditValue) Then Throw New Exception("No existe el directorio")
            Else
            End If
        Catch ex As Exception

            DXMessageBox.Show("Directorio no válido o permiso denegado", "Error")
            beDirectorioManual.EditValue = ""

        End Try
    End Sub

    Private Sub beDirectorioManual_DefaultButtonClick(sender As Object, e As RoutedEventArgs) Handles beDirectorioManual.DefaultButtonClick
        Dim fbd As New Forms.FolderBrowserDialog
        If fbd.ShowDialog = Forms.DialogResult.OK Then
            beDirectorioManual.EditValue = fbd.SelectedPath
            beDirectorioManual.IsTextEditable = True
            beDirectorioManual.IsReadOnly = False
            ' The handler ignores its arguments, so passing Nothing reruns the existence check on
            ' the chosen path.
            biVerDirectorio_Click(Nothing, Nothing)
        End If
    End Sub
End Class
