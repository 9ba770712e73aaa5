' Generates balance e-mails for the rows the user has selected in the grid, when toolbar action 1
' is triggered. The handler checks the selection, optionally creates an HTML output file in a
' folder the user picks, and then passes the rows, the chosen month and year, the file flag and
' the writer to CorreosSaldos.GeneraCorreos. A message box reports how many rows were processed.
' Any exception raised along the way is shown as a warning instead of propagating.
Imports System.Linq.Expressions
Imports System.Windows.Controls.Primitives

Imports DevExpress.Xpo
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.XtraReports
Imports DevExpress.Xpf.DocumentViewer
Imports DevExpress.Xpf.Printing
Imports DevExpress.Xpf.Reports.UserDesigner
Imports DevExpress.XtraRichEdit.Model
Imports System.Windows.Threading
Imports System.Data
Imports System.Windows.Markup
Imports System.Windows.Media.Animation
Imports DevExpress.DataAccess
Imports DevExpress.DataAccess.Excel
Imports DevExpress.Xpf.Dialogs
Imports System.Web


Imports System.Windows.Forms

Imports zendaVex
Imports System.IO
Imports DocumentFormat.OpenXml.Drawing.Diagrams


Imports DevExpress.Spreadsheet
Imports ListadosParlamento
Imports System.Text
Imports DevExpress.XtraSpreadsheet.Model

Partial Public Class ucEnvioCorreosSaldo
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Only idAccion 1 has a branch, so any other action id does nothing here.
    ''' </summary>
    Private Sub apCL_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Select Case idAccion
            Case 1

                Try

                    Dim lista As List(Of EnvioCorreoSaldos) = (From cc As EnvioCorreoSaldos In gc.ElementosSeleccionados).ToList

                    With lista

                        ' Throwing here sends the user's hint to the Catch block before any dialog
                        ' is shown or any file is touched.
                        If .Count = 0 Then
                            Throw New Exception("Marque primero las personas de las que quiere enviar el correo electrónico")
                        End If


                    End With


                    Dim fich As String = ""
                    Dim origen As StreamWriter
                    If cbGrabafichero.EditValue Then

                        Dim fd As New System.Windows.Forms.FolderBrowserDialog
                        If fd.ShowDialog = Windows.Forms.DialogResult.OK Then
                            ' Date and time parts are not zero-padded, so at 9:05 the time part is
                            ' "95".
                            fich = fd.SelectedPath & "\Saldos" & Now.Year.ToString & Now.Month.ToString & Now.Day.ToString & "_" & Now.Hour.ToString & Now.Minute.ToString & ".html"
                        End If

                        ' Deleting first makes File.AppendText start from an empty file instead of
                        ' adding to one written in the same minute.
                        If File.Exists(fich) Then
                            File.Delete(fich)
                        End If


                        origen = File.AppendText(fich)
                    End If


                    ' The file flag is passed along with origen, which is opened only when that
                    ' flag is set.
                    CorreosSaldos.GeneraCorreos(bd, lista, cbMes.EditValue, teAño.EditValue, cbGrabafichero.EditValue, origen)

                    If cbGrabafichero.EditValue Then
                        ' The count shown is the number of selected rows, not a value returned by
                        ' GeneraCorreos.
                        DXMessageBox.Show("Se han generado " & lista.Count.ToString & " correos. en el fichero", "Generacion Fichero")
                    Else
                        DXMessageBox.Show("Se han generado " & lista.Count.ToString & " correos.", "Generacion Correos")
                    End If


                Catch ex As Exception
                    DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End Try

        End Select

    End Sub

End Class
