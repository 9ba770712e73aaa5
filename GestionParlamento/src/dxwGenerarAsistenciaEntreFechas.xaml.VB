Imports DevExpress.Xpf.Core

Public Class dxwGenerarAsistenciaEntreFechas
    Friend Property FechaInicio As Date
    Friend Property FechaFin As Date
    Private Sub Si_Click(sender As Object, e As Windows.RoutedEventArgs)
        If deFechaInicio.EditValue Is Nothing OrElse deFechaFin.EditValue Is Nothing Then
            DXMessageBox.Show("Las fechas de inicio y fin son obligatorias")
        Else
            FechaInicio = deFechaInicio.EditValue
            FechaFin = deFechaFin.EditValue
            If FechaFin < FechaInicio Then
                DXMessageBox.Show("La fecha de fin tiene que ser posterior a la de inicio")
            Else
                Me.DialogResult = True
                Me.Close()
            End If
        End If
    End Sub

    Private Sub No_Click(sender As Object, e As Windows.RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub

End Class
