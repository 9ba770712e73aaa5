Imports DevExpress.Xpf.Core

''' <summary>
''' The two events of ucAsistencia no code handled: the check before saving and Act 1
''' "COPIAR INCIDENCIA ENTRE FECHAS". Both use CompruebaAsistenciaEntreFechas (ucAsistencia.CompruebaFechas).
''' </summary>
Partial Public Class ucAsistencia

    ''' <summary>The record's own dates are checked; a conflict (or a check that cannot be made) cancels the save and is shown.</summary>
    Private Sub apCL_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable) Handles apCL.AntesGuardar
        Dim r As bdParlamento.ASISTENCIAS = apCL.DataContext
        If Not r.FECHAOCURRENCIA.HasValue Then Exit Sub
        Dim m As String
        Try
            m = CompruebaAsistenciaEntreFechas(False, r.FECHAOCURRENCIA.Value, If(r.FECHAOCURRENCIAFIN, r.FECHAOCURRENCIA).Value)
        Catch ex As Exception
            m = ex.Message
        End Try
        If m <> "" Then
            Cancelar = True
            DXMessageBox.Show(m, "Atención")
        End If
    End Sub

    ''' <summary>Act 1: asks for the dates, checks them and copies the saved record onto each working day.</summary>
    Private Sub apCL_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Try
            Select Case idAccion
                Case 1
                    If apCL.Guardar(Nothing, Nothing, True, True) Then Exit Sub
                    Dim w As New dxwGenerarAsistenciaEntreFechas
                    w.tbPregunta.Text = "Copiar la incidencia a los días laborables entre las fechas"
                    If w.ShowDialog() = True Then
                        Dim m As String = CompruebaAsistenciaEntreFechas(True, w.FechaInicio, w.FechaFin)
                        If m <> "" Then Throw New Exception(m)
                        Dim n As Integer = Comun.CopiaAsistenciaEntreFechas(bd, apCL.DataContext, w.FechaInicio, w.FechaFin)
                        DXMessageBox.Show(n.ToString & " asistencias generadas", "Atención")
                    End If
            End Select
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub

End Class
