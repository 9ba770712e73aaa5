' Handles events for an attendance-record editor. Field edits reported by the apCL controller keep
' the record's end date and day count in step and look up the person's work schedule. A link
' downloads the record's PDF attachment over SFTP and opens it. After a save, the record is marked
' as accepted. The handlers share the record ra and the data context bd.
Imports System.IO
Imports System.Windows
Imports System.Windows.Data
Imports norbeno.Extensiones

Partial Public Class ucAsistencia
    Inherits System.Windows.Controls.UserControl
    Implements zendaVex.IApCabLin

    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses below attach to its CampoActualizado,
    ''' Cargado and DespuesGuardar events.
    ''' </summary>
    Private WithEvents apCL As zendaVex.ApCabLin


    Private Sub apCL_CampoActualizado(sender As Object, e As DataTransferEventArgs) Handles apCL.CampoActualizado
        Try
            ' The field name is read late-bound from the sender's parent, and any exception in
            ' this handler is swallowed by the empty Catch.
            Dim propTS As zendaVex.PropiedadesTS = sender.parent.propiedadests
            If propTS IsNot Nothing Then
                Select Case propTS.NombreCampo
                    Case "FECHAOCURRENCIA"
                        ' Only a record in Alta state has its end date and day count reset when
                        ' the start date changes.
                        If apCL.Estado = zendaVex.EstadosCablin.Alta Then
                            Dim iui As Date? = ra.FECHAOCURRENCIA
                            ra.FECHAOCURRENCIAFIN = ra.FECHAOCURRENCIA
                            ' The end date now equals the start date, so the count is 0 days plus
                            ' 1, which gives 1. An empty start date makes .Value throw, which ends
                            ' the handler silently.
                            ra.NUMERODEDIAS = CInt((ra.FECHAOCURRENCIAFIN.Value.Subtract(ra.FECHAOCURRENCIA.Value).TotalDays) + 1)
                            If iui.HasValue Then
                                If ra.INCIDENCIASCONTROLHORARIO.COMPENSAHORASHORARIO Then
                                    Dim hp As bdParlamento.HORARIOSPERSONAS = Nothing
                                    Dim he As bdParlamento.EXCEPCIONESHORARIOS = Nothing
                                    Dim rp As bdParlamento.PERSONAS = (From x In bd.PERSONAS Where x.IDPERSONA = ra.IDPERSONA).First
                                    ' Schedule choice in order: an open-ended schedule with no
                                    ' FECHAFIN, then one covering the date with the latest end,
                                    ' then one starting on or after the date. If none match, hp
                                    ' stays Nothing.
                                    If rp.HORARIOSPERSONAS.Any(Function(x) x.FECHAFIN Is Nothing) Then
                                        hp = rp.HORARIOSPERSONAS.Where(Function(x) x.FECHAFIN Is Nothing).First
                                    Else
                                        If rp.HORARIOSPERSONAS.Any(Function(x) (x.FECHAINICIO <= iui And x.FECHAFIN >= iui)) Then
                                            hp = (From x In rp.HORARIOSPERSONAS Where (x.FECHAINICIO <= iui And x.FECHAFIN >= iui)).OrderByDescending(Function(x) x.FECHAFIN).First
                                        Else
                                            If rp.HORARIOSPERSONAS.Any(Function(x) (x.FECHAINICIO >= iui)) Then
                                                hp = (From x In rp.HORARIOSPERSONAS Where (x.FECHAINICIO >= iui)).OrderByDescending(Function(x) x.FECHAFIN).First
                                            End If
                                        End If
                                    End If
                                    If hp IsNot Nothing Then
                                        Dim idh As Integer? = hp.IDHORARIO
                                        Dim idt As Integer? = hp.IDTURNO
                                        ' A temporary shift covering the date replaces the
                                        ' schedule's IDHORARIO and IDTURNO.
                                        Dim ict As Integer = hp.TURNOSTEMPORALES.Where(Function(x) x.FECHAINICIO <= iui And x.FECHAFIN >= iui).Count
                                        If Not ict = 0 Then
                                            Dim tt As bdParlamento.TURNOSTEMPORALES = (From x In hp.TURNOSTEMPORALES Where x.FECHAINICIO <= iui And x.FECHAFIN >= iui).First
                                            idh = tt.IDHORARIO
                                            idt = tt.IDTURNO
                                        End If
                                        he = bdParlamento.CargaHorario(bd, idh, idt, iui.Value)
                                    End If
                                End If
                            End If
                        End If

                    Case "FECHAOCURRENCIAFIN"
                        ' The count includes both ends, so a start on the 3rd and an end on the
                        ' 5th gives 2 plus 1, which is 3.
                        ra.NUMERODEDIAS = CInt((ra.FECHAOCURRENCIAFIN.Value.Subtract(ra.FECHAOCURRENCIA.Value).TotalDays) + 1)
                    Case "IDINCIDENCIACONTROLHORARIO"
                        ' The morning hours string is filled in only when the incidence has
                        ' nonzero hours to compensate.
                        If ra.INCIDENCIASCONTROLHORARIO.HORASACOMPENSAR_D <> 0 Then
                            ra.HORASTRABAJADASMAÑANASTRING = ra.INCIDENCIASCONTROLHORARIO.HORASACOMPENSAR.TimeSpanAHoraString
                        End If
                End Select
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub apCL_Cargado() Handles apCL.Cargado
    End Sub

    Private Sub hlAdjunto_Click(sender As Object, e As RoutedEventArgs) Handles hlAdjunto.Click
        Dim tMP As String = norbeno.Utilidades.ObtieneFicheroAleatorio("pdf")
        Dim rClave As String = "PRODUCCION"

        ' The remote path is built from the lowercased key and the record id, for example
        ' produccion/control_horario/42.pdf.
        Dim sr As String = rClave.ToLower & "/control_horario/" & ra.IDASISTENCIA.ToString & ".pdf"

        Using cSftp = bdParlamento.Utilidades.ConectaServidorSftp(bd)
        With cSftp
            .Connect()
            ' For the dpruebas user, the path gets a d prefix, as in
            ' dproduccion/control_horario/42.pdf.
            If .ConnectionInfo.Username.Trim = "dpruebas" Then
                sr = "d" & sr
            End If
            If .Exists(sr) Then
                ' The stream is closed before Process.Start, so the viewer opens a fully written
                ' file.
                Using rFS As New FileStream(tMP, FileMode.Create)
                    .DownloadFile(sr, rFS)
                End Using
                .Disconnect()
                Process.Start(tMP)
            Else
                .Disconnect()
                DevExpress.Xpf.Core.DXMessageBox.Show("No existe el fichero en el servidor", "Atención")
            End If
        End With
        End Using

    End Sub

    Private Sub apCL_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, Cancelar As Boolean) Handles apCL.DespuesGuardar
        ' This local ra hides the class-level one and takes the saved record from the controller's
        ' DataContext.
        Dim ra As bdParlamento.ASISTENCIAS = apCL.DataContext
        RegistrosControlHorario.AñadeEstadoAceptada(bd, ra)
    End Sub
End Class
