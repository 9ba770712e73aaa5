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

    Private Sub apCL_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Select Case idAccion
            Case 1

                Try

                    ' Only rows ticked in the grid are processed.
                    Dim lista As List(Of EnvioCorreoSaldos) = (From cc As EnvioCorreoSaldos In gc.ElementosSeleccionados).ToList

                    With lista

                        ' An empty selection is reported through the catch below, and nothing is
                        ' generated.
                        If .Count = 0 Then
                            Throw New Exception("Marque primero las personas de las que quiere enviar el correo electrónico")
                        End If


                    End With


                    Dim fich As String = ""
                    Dim origen As StreamWriter
                    If cbGrabafichero.EditValue Then

                        Dim fd As New System.Windows.Forms.FolderBrowserDialog
                        If fd.ShowDialog = Windows.Forms.DialogResult.OK Then
                            ' The date and time parts are not zero-padded. For example, month 3,
                            ' day 5, 14:07 gives "...35_147.html".
                            fich = fd.SelectedPath & "\Saldos" & Now.Year.ToString & Now.Month.ToString & Now.Day.ToString & "_" & Now.Hour.ToString & Now.Minute.ToString & ".html"
                        End If

                        ' The file is removed first because AppendText would otherwise add to an
                        ' existing file with the same name.
                        If File.Exists(fich) Then
                            File.Delete(fich)
                        End If


                        origen = File.AppendText(fich)
                    End If


                    Dim cuenta As bdParlamento.CUENTASCORREO
                    ' The sending account depends on which server the connection string names.
                    ' First throws if the chosen CODIGO has no row.
                    If bd.Connection.ConnectionString.Contains("192.168.41") Or
                        bd.Connection.ConnectionString.Contains("jupiter") Then
                        cuenta = bd.CUENTASCORREO.First(Function(x) x.CODIGO = "JALBEREN")
                    Else
                        cuenta = bd.CUENTASCORREO.First(Function(x) x.CODIGO = "DEFECTO")
                    End If


                    Dim nombreMes As String = norbeno.Utilidades.MesCastellano(cbMes.EditValue)
                    Dim segundo = "Primer"
                    ' s2 fills $007 with "1" for months 1 to 6 and "2" for months 7 to 12.
                    Dim s2 = "1"
                    If cbMes.EditValue > 6 Then
                        segundo = "segundo"
                        s2 = "2"
                    End If


                    For Each mc In lista

                        Dim texto As String

                        Dim correo As New bdParlamento.CORREOS
                        With correo

                            .ASUNTO = "Saldo Mes " & nombreMes & " " & teAño.EditValue

                            ' First throws when the person's TipoCorreo has no enumeration row.
                            Dim codigo As String = bd.ENUMERACIONES.First(Function(x) x.IDENUMERACION = mc.TipoCorreo).CODIGO

                            Select Case codigo

                                Case "TIPCOR.SALPOS", "TIPCOR.SALNEG"


                                    texto = Encoding.UTF8.GetString(bd.PLANTILLAS.First(Function(x) x.CODIGO = "SAHONO").FICHEROS.FICHERO)


                                    ' $001 and $003 hold the month name, with $003 in capitals.
                                    ' $002 is the person, $004 is the month balance and $005 is
                                    ' the semester balance.
                                    .CUERPO = texto.Replace("$001", nombreMes) _
                                        .Replace("$002", mc.ApellidosNombre) _
                                        .Replace("$003", nombreMes.ToUpper) _
                                        .Replace("$004", mc.SALDOMESSTRING) _
                                        .Replace("$005", mc.SALDOSEMESTRESTRING)


                                    ' For months 1 to 6, $006 becomes 30 June of the chosen year,
                                    ' except in 2020, which always uses 31 December. Months 7 to
                                    ' 12 always use 31 December.
                                    If cbMes.EditValue < 7 And teAño.EditValue <> 2020 Then
                                        .CUERPO = .CUERPO.Replace("$006", "30 de junio de " & teAño.EditValue & ".")
                                    Else
                                        .CUERPO = .CUERPO.Replace("$006", "31 de diciembre de " & teAño.EditValue & ".")
                                    End If

                                Case "TIPCOR.SALPOSEM"


                                    texto = Encoding.UTF8.GetString(bd.PLANTILLAS.First(Function(x) x.CODIGO = "SAHOPOSEM").FICHEROS.FICHERO)


                                    .CUERPO = texto.Replace("$001", nombreMes) _
                                        .Replace("$002", mc.ApellidosNombre) _
                                        .Replace("$003", nombreMes.ToUpper) _
                                        .Replace("$004", mc.SALDOMESSTRING) _
                                        .Replace("$005", mc.SALDOSEMESTRESTRING)


                                    If cbMes.EditValue < 7 And teAño.EditValue <> 2020 Then
                                        .CUERPO = .CUERPO.Replace("$006", "30 de junio de " & teAño.EditValue & ".")
                                    Else
                                        .CUERPO = .CUERPO.Replace("$006", "31 de diciembre de " & teAño.EditValue & ".")
                                    End If


                                Case "TIPCOR.SALNEME3H"

                                    texto = Encoding.UTF8.GetString(bd.PLANTILLAS.First(Function(x) x.CODIGO = "SANEME3H").FICHEROS.FICHERO)


                                    .CUERPO = texto.Replace("$001", nombreMes) _
                                        .Replace("$002", mc.ApellidosNombre) _
                                        .Replace("$003", nombreMes.ToUpper) _
                                        .Replace("$004", mc.SALDOMESSTRING) _
                                        .Replace("$005", mc.SALDOSEMESTRESTRING)

                                    If cbMes.EditValue < 7 And teAño.EditValue <> 2020 Then
                                        .CUERPO = .CUERPO.Replace("$006", "30 de junio de " & teAño.EditValue & ".")
                                    Else
                                        .CUERPO = .CUERPO.Replace("$006", "31 de diciembre de " & teAño.EditValue & ".")
                                    End If


                                Case "TIPCOR.SALNEMA3H"

                                    texto = Encoding.UTF8.GetString(bd.PLANTILLAS.First(Function(x) x.CODIGO = "SANEMA3H").FICHEROS.FICHERO)


                                    .CUERPO = texto.Replace("$001", nombreMes) _
                                        .Replace("$002", mc.ApellidosNombre) _
                                        .Replace("$003", nombreMes.ToUpper) _
                                        .Replace("$004", mc.SALDOMESSTRING) _
                                        .Replace("$005", mc.SALDOSEMESTRESTRING) _
                                        .Replace("$007", s2)

                                    ' For months 1 to 6, $008 becomes 30 September of the same
                                    ' year; otherwise it becomes 28 February of the next year.
                                    If cbMes.EditValue < 7 Then
                                        .CUERPO = .CUERPO.Replace("$008", "30 de septiembre de " & teAño.EditValue & ".")
                                    Else
                                        ' The "+" binds tighter than "&", so the year is added as
                                        ' a number before joining. This deadline falls in the
                                        ' following year.
                                        .CUERPO = .CUERPO.Replace("$008", "28 de febrero de " & teAño.EditValue + 1 & ".")
                                    End If

                                Case "TIPCOR.1", "TIPCOR.2"


                                    ' TIPCOR.2 replaces this text with template "2" just below.
                                    texto = Encoding.UTF8.GetString(bd.PLANTILLAS.First(Function(x) x.CODIGO = "1").FICHEROS.FICHERO)

                                    If codigo = "TIPCOR.2" Then

                                        texto = Encoding.UTF8.GetString(bd.PLANTILLAS.First(Function(x) x.CODIGO = "2").FICHEROS.FICHERO)

                                    End If



                                    .CUERPO = texto.Replace("$001", nombreMes) _
                                        .Replace("$002", mc.ApellidosNombre) _
                                        .Replace("$003", nombreMes.ToUpper) _
                                        .Replace("$004", mc.SALDOMESSTRING) _
                                        .Replace("$005", mc.SALDOSEMESTRESTRING) _
                                        .Replace("$007", s2)



                                    If cbMes.EditValue <= 6 And teAño.EditValue <> 2020 Then
                                        .CUERPO = .CUERPO.Replace("$006", "30 de junio de " & teAño.EditValue & ".")
                                    Else
                                        .CUERPO = .CUERPO.Replace("$006", "31 de diciembre de " & teAño.EditValue & ".")
                                    End If
                                    ' $010 and $011 are the recoverable hours for the month and
                                    ' for the semester.
                                    .CUERPO = .CUERPO.Replace("$010", mc.SALDOMESHORASRECUPERABLESSTRING)
                                    .CUERPO = .CUERPO.Replace("$011", mc.SaldoSemestreHorasRecuperables.ToString)

                                    ' $012 is the previous semester balance plus its recoverable
                                    ' hours.
                                    Dim saldo As TimeSpan? = mc.SaldoSemestreAnterior + mc.SaldoSemestreAnteriorHorasRecuperables
                                    Dim saldoTexto As String = saldo.ToString
                                    If saldo.Value.Days > 0 Then
                                        ' Whole days are folded into the hour count so a balance
                                        ' over 24 hours reads as hours:minutes. For example, 1 day
                                        ' 2 h 5 min gives "26:05". Under one day the TimeSpan text
                                        ' from above is kept, such as "05:30:00".
                                        saldoTexto = (saldo.Value.Days * 24 + saldo.Value.Hours).ToString & ":" & saldo.Value.Minutes.ToString.PadLeft(2, "0"c)
                                    End If
                                    If saldo.Value.Days < 0 Then
                                        ' When negative, Days, Hours and Minutes all carry the
                                        ' minus sign, so the sign is dropped from the minutes
                                        ' only. For example, -1 day -1 h -30 min gives -24 - 1 =
                                        ' -25 and "-30" turns into 30, so the result is "-25:30".
                                        saldoTexto = (saldo.Value.Days * 24 + saldo.Value.Hours).ToString & ":" & CStr(-CDbl(saldo.Value.Minutes.ToString.PadLeft(2, "0"c)))
                                    End If
                                    .CUERPO = .CUERPO.Replace("$012", saldoTexto)

                                Case "TIPCOR.SALSEMANTPOSYCOM", "TIPCOR.SALSEMANTPOSYNOCOM", "TIPCOR.SALSEMANTNEGYNOCOM"


                                    Select Case codigo
                                        Case "TIPCOR.SALSEMANTPOSYCOM"
                                            texto = Encoding.UTF8.GetString(bd.PLANTILLAS.First(Function(x) x.CODIGO = "SASEAPOCO").FICHEROS.FICHERO)
                                        Case "TIPCOR.SALSEMANTPOSYNOCOM"
                                            texto = Encoding.UTF8.GetString(bd.PLANTILLAS.First(Function(x) x.CODIGO = "SASEAPONCO").FICHEROS.FICHERO)
                                        Case "TIPCOR.SALSEMANTNEGYNOCOM"
                                            texto = Encoding.UTF8.GetString(bd.PLANTILLAS.First(Function(x) x.CODIGO = "SASEANENCO").FICHEROS.FICHERO)
                                    End Select

                                    If codigo = "TIPCOR.SALSEMANTNEG" Then

                                        texto = Encoding.UTF8.GetString(bd.PLANTILLAS.First(Function(x) x.CODIGO = "SASEANNE").FICHEROS.FICHERO)
                                    End If




                                    .CUERPO = texto.Replace("$001", nombreMes) _
                                        .Replace("$002", mc.ApellidosNombre) _
                                        .Replace("$003", nombreMes.ToUpper) _
                                        .Replace("$004", mc.SALDOMESSTRING) _
                                        .Replace("$005", mc.SALDOSEMESTRESTRING) _
                                        .Replace("$007", s2)
                                    ' These types always take 31 December as the deadline,
                                    ' whatever month is chosen.
                                    .CUERPO = .CUERPO.Replace("$006", "31 de diciembre de " & teAño.EditValue & ".")
                                    .CUERPO = .CUERPO.Replace("$010", mc.SALDOMESHORASRECUPERABLESSTRING)
                                    .CUERPO = .CUERPO.Replace("$011", mc.SaldoSemestreHorasRecuperables.ToString)

                                    ' $012 here is the current semester balance plus its
                                    ' recoverable hours.
                                    Dim saldo As TimeSpan? = mc.SaldoSemestre + mc.SaldoSemestreHorasRecuperables
                                    Dim saldoTexto As String = saldo.ToString
                                    If saldo.Value.Days > 0 Then
                                        saldoTexto = (saldo.Value.Days * 24 + saldo.Value.Hours).ToString & ":" & saldo.Value.Minutes.ToString.PadLeft(2, "0"c)
                                    End If
                                    If saldo.Value.Days < 0 Then
                                        saldoTexto = (saldo.Value.Days * 24 + saldo.Value.Hours).ToString & ":" & CStr(-CDbl(saldo.Value.Minutes.ToString.PadLeft(2, "0"c)))
                                    End If
                                    .CUERPO = .CUERPO.Replace("$012", saldoTexto)

                                Case Else

                                    ' The template is looked up by the enumeration code itself, so
                                    ' a PLANTILLAS row with that code must exist. First throws
                                    ' otherwise, which ends the whole run in the message box
                                    ' below.
                                    texto = Encoding.UTF8.GetString(bd.PLANTILLAS.First(Function(x) x.CODIGO = codigo).FICHEROS.FICHERO)

                                    If codigo = "TIPCOR.SALSEMANTNEG" Then

                                        texto = Encoding.UTF8.GetString(bd.PLANTILLAS.First(Function(x) x.CODIGO = "SASEANNE").FICHEROS.FICHERO)
                                    End If

                                    .CUERPO = texto.Replace("$001", nombreMes) _
                                        .Replace("$002", mc.ApellidosNombre) _
                                        .Replace("$003", nombreMes.ToUpper) _
                                        .Replace("$004", mc.SALDOMESSTRING) _
                                        .Replace("$005", mc.SALDOSEMESTRESTRING) _
                                        .Replace("$007", s2)
                                    .CUERPO = .CUERPO.Replace("$006", "31 de diciembre de " & teAño.EditValue & ".")
                                    .CUERPO = .CUERPO.Replace("$010", mc.SALDOMESHORASRECUPERABLESSTRING)
                                    .CUERPO = .CUERPO.Replace("$011", mc.SaldoSemestreHorasRecuperables.ToString)

                                    ' $012 here is the final semester balance, taken as it stands.
                                    Dim saldo As TimeSpan? = mc.SaldoSemestreFinal
                                    Dim saldoTexto As String = saldo.ToString
                                    If saldo.Value.Days > 0 Then
                                        saldoTexto = (saldo.Value.Days * 24 + saldo.Value.Hours).ToString & ":" & saldo.Value.Minutes.ToString.PadLeft(2, "0"c)
                                    End If
                                    If saldo.Value.Days < 0 Then
                                        saldoTexto = (saldo.Value.Days * 24 + saldo.Value.Hours).ToString & ":" & CStr(-CDbl(saldo.Value.Minutes.ToString.PadLeft(2, "0"c)))
                                    End If
                                    .CUERPO = .CUERPO.Replace("$012", saldoTexto)

                            End Select


                            .DESTINATARIO = mc.Correo

                            .REMITENTE = cuenta.REMITENTE
                            .CODIGOAPLICACION = "CORREOSNOMINAS"
                            ' IDAPLICACION ties the mail to the HORASMES row of this person and
                            ' month.
                            .IDAPLICACION = mc.Idhorasmes
                            .IDCUENTA = cuenta.IDCUENTA
                            .IDPERSONA = mc.Idpersona

                            If cbGrabafichero.EditValue Then
                                ' Each body is appended one after another to the same file, with
                                ' no separator between them.
                                origen.Write((.CUERPO).ToString)
                            End If


                        End With

                        ' In file mode nothing is queued in CORREOS; the bodies exist only in the
                        ' HTML file.
                        If cbGrabafichero.EditValue = False Then
                            bd.CORREOS.AddObject(correo)
                        End If


                        ' At half-year end, the final balance and the amount to deduct are written
                        ' back to HORASMES. This also happens when the mails only go to the file,
                        ' because SaveChanges runs in both cases.
                        If cbMes.EditValue = 6 Or cbMes.EditValue = 12 Then
                            Dim horasM = bd.HORASMES.First(Function(x) x.IDHORAMES = mc.Idhorasmes)
                            horasM.SALDOSEMESTRE = mc.SaldoSemestreFinal
                            horasM.SALDOADETRAER = mc.SaldoSemestreAdetraer

                        End If


                    Next

                    If cbGrabafichero.EditValue Then
                        origen.Flush()
                        origen.Close()
                    End If

                    ' All queued mails and balance updates are stored in one save after the loop.
                    ' An exception anywhere earlier leaves the database unchanged.
                    bd.SaveChanges()

                    If cbGrabafichero.EditValue Then
                        DXMessageBox.Show("Se han generado " & lista.Count.ToString & " correos. en el fichero", "Generacion Fichero")
                    Else
                        DXMessageBox.Show("Se han generado " & lista.Count.ToString & " correos.", "Generacion Correos")
                    End If


                Catch ex As Exception
                    ' Any failure, including a missing template or account, ends up here before
                    ' anything is saved.
                    DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End Try

        End Select

    End Sub

End Class
