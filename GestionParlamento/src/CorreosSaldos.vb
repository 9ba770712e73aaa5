' Builds one balance notice per EnvioCorreoSaldos item. The item's TipoCorreo enumeration code
' picks a PLANTILLAS template, whose $0xx placeholders are filled with the month name, the
' person's name, the month and semester balances, and closing dates derived from Mes and Año. With
' GrabaFichero set, each body is written to origen instead of being queued as a CORREOS row, and
' origen is flushed and closed at the end. For June and December the item's final and to-deduct
' semester balances are copied into its HORASMES row. The single SaveChanges at the end runs in
' both modes.
Imports System.IO
Imports System.Text

''' <summary>The time-balance notices of ucEnvioCorreosSaldo's action 1, moved there unchanged (the screen's cbMes, teAño and cbGrabafichero values as parameters), WPF-free.</summary>
Public Module CorreosSaldos

    ''' <summary>One CORREOS row per balance (or its text written to origen in file mode), June/December balances kept in HORASMES; one SaveChanges.</summary>
    Public Sub GeneraCorreos(bd As bdParlamento.parlamentoEntities, lista As List(Of EnvioCorreoSaldos), Mes As Object, Año As Object, GrabaFichero As Object, origen As StreamWriter)
        ' The sender account is chosen once by a substring test on the connection string; First
        ' throws when the JALBEREN or DEFECTO row is absent.
        Dim cuenta As bdParlamento.CUENTASCORREO
        If bd.Connection.ConnectionString.Contains("192.168.41") Or
            bd.Connection.ConnectionString.Contains("jupiter") Then
            cuenta = bd.CUENTASCORREO.First(Function(x) x.CODIGO = "JALBEREN")
        Else
            cuenta = bd.CUENTASCORREO.First(Function(x) x.CODIGO = "DEFECTO")
        End If


        ' Mes, Año and GrabaFichero arrive as Object, so the comparisons and sums on them below
        ' are resolved at run time.
        Dim nombreMes As String = norbeno.Utilidades.MesCastellano(Mes)
        Dim segundo = "Primer"
        Dim s2 = "1"
        ' s2 is the half-year number used for $007: months 1 to 6 give 1, months 7 to 12 give 2.
        If Mes > 6 Then
            segundo = "segundo"
            s2 = "2"
        End If


        For Each mc In lista

            Dim texto As String

            Dim correo As New bdParlamento.CORREOS
            With correo

                .ASUNTO = "Saldo Mes " & nombreMes & " " & Año

                ' Looked up per item; First throws when TipoCorreo matches no enumeration, and
                ' then nothing reaches the database.
                Dim codigo As String = bd.ENUMERACIONES.First(Function(x) x.IDENUMERACION = mc.TipoCorreo).CODIGO

                Select Case codigo

                    ' Placeholders shared by every branch: $001 month name, $002 person, $003
                    ' month name in capitals, $004 month balance, $005 semester balance.
                    Case "TIPCOR.SALPOS", "TIPCOR.SALNEG"


                        texto = Encoding.UTF8.GetString(bd.PLANTILLAS.First(Function(x) x.CODIGO = "SAHONO").FICHEROS.FICHERO)


                        .CUERPO = texto.Replace("$001", nombreMes) _
                            .Replace("$002", mc.ApellidosNombre) _
                            .Replace("$003", nombreMes.ToUpper) _
                            .Replace("$004", mc.SALDOMESSTRING) _
                            .Replace("$005", mc.SALDOSEMESTRESTRING)


                        ' $006 is the closing date of the half: the June date for months before 7,
                        ' the December date otherwise. When Año is 2020 the December date is used
                        ' for every month, here, in the next two branches and in TIPCOR.1/2.
                        If Mes < 7 And Año <> 2020 Then
                            .CUERPO = .CUERPO.Replace("$006", "30 de junio de " & Año & ".")
                        Else
                            .CUERPO = .CUERPO.Replace("$006", "31 de diciembre de " & Año & ".")
                        End If

                    ' Same fill as the plain positive or negative notice, only with the SAHOPOSEM
                    ' template.
                    Case "TIPCOR.SALPOSEM"


                        texto = Encoding.UTF8.GetString(bd.PLANTILLAS.First(Function(x) x.CODIGO = "SAHOPOSEM").FICHEROS.FICHERO)


                        .CUERPO = texto.Replace("$001", nombreMes) _
                            .Replace("$002", mc.ApellidosNombre) _
                            .Replace("$003", nombreMes.ToUpper) _
                            .Replace("$004", mc.SALDOMESSTRING) _
                            .Replace("$005", mc.SALDOSEMESTRESTRING)


                        If Mes < 7 And Año <> 2020 Then
                            .CUERPO = .CUERPO.Replace("$006", "30 de junio de " & Año & ".")
                        Else
                            .CUERPO = .CUERPO.Replace("$006", "31 de diciembre de " & Año & ".")
                        End If


                    Case "TIPCOR.SALNEME3H"

                        texto = Encoding.UTF8.GetString(bd.PLANTILLAS.First(Function(x) x.CODIGO = "SANEME3H").FICHEROS.FICHERO)


                        .CUERPO = texto.Replace("$001", nombreMes) _
                            .Replace("$002", mc.ApellidosNombre) _
                            .Replace("$003", nombreMes.ToUpper) _
                            .Replace("$004", mc.SALDOMESSTRING) _
                            .Replace("$005", mc.SALDOSEMESTRESTRING)

                        If Mes < 7 And Año <> 2020 Then
                            .CUERPO = .CUERPO.Replace("$006", "30 de junio de " & Año & ".")
                        Else
                            .CUERPO = .CUERPO.Replace("$006", "31 de diciembre de " & Año & ".")
                        End If


                    ' This template gets no $006; it takes $007 and a deadline in $008 instead.
                    ' First-half months get the September date of Año, and second-half months get
                    ' the February date of Año + 1.
                    Case "TIPCOR.SALNEMA3H"

                        texto = Encoding.UTF8.GetString(bd.PLANTILLAS.First(Function(x) x.CODIGO = "SANEMA3H").FICHEROS.FICHERO)


                        .CUERPO = texto.Replace("$001", nombreMes) _
                            .Replace("$002", mc.ApellidosNombre) _
                            .Replace("$003", nombreMes.ToUpper) _
                            .Replace("$004", mc.SALDOMESSTRING) _
                            .Replace("$005", mc.SALDOSEMESTRESTRING) _
                            .Replace("$007", s2)

                        If Mes < 7 Then
                            .CUERPO = .CUERPO.Replace("$008", "30 de septiembre de " & Año & ".")
                        Else
                            .CUERPO = .CUERPO.Replace("$008", "28 de febrero de " & Año + 1 & ".")
                        End If

                    ' Template 1 is always loaded first and is replaced by template 2 for
                    ' TIPCOR.2. For TIPCOR.2 both templates must therefore exist, or First throws.
                    Case "TIPCOR.1", "TIPCOR.2"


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



                        If Mes <= 6 And Año <> 2020 Then
                            .CUERPO = .CUERPO.Replace("$006", "30 de junio de " & Año & ".")
                        Else
                            .CUERPO = .CUERPO.Replace("$006", "31 de diciembre de " & Año & ".")
                        End If
                        ' $010 and $011 add the recoverable-hours balances for the month and the
                        ' semester.
                        .CUERPO = .CUERPO.Replace("$010", mc.SALDOMESHORASRECUPERABLESSTRING)
                        .CUERPO = .CUERPO.Replace("$011", mc.SaldoSemestreHorasRecuperables.ToString)

                        ' $012 shows the previous semester balance plus its recoverable hours. If
                        ' either is Nothing the sum is Nothing, and .Value below throws.
                        Dim saldo As TimeSpan? = mc.SaldoSemestreAnterior + mc.SaldoSemestreAnteriorHorasRecuperables
                        Dim saldoTexto As String = saldo.ToString
                        ' TimeSpan.ToString prints whole days apart, as in 1.02:05:00, so a span
                        ' of a day or more is rewritten as total hours and minutes, giving 26:05.
                        ' Under a day the default text, such as 05:30:00, stays.
                        If saldo.Value.Days > 0 Then
                            saldoTexto = (saldo.Value.Days * 24 + saldo.Value.Hours).ToString & ":" & saldo.Value.Minutes.ToString.PadLeft(2, "0"c)
                        End If
                        ' For negative spans Days, Hours and Minutes are all negative. The hours
                        ' carry the sign and the minutes are negated, so minus 1 day 2 h 5 min
                        ' gives -26:5.
                        If saldo.Value.Days < 0 Then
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
                        ' Unlike the current-semester notices, $006 always gets the December date
                        ' of Año here.
                        .CUERPO = .CUERPO.Replace("$006", "31 de diciembre de " & Año & ".")
                        .CUERPO = .CUERPO.Replace("$010", mc.SALDOMESHORASRECUPERABLESSTRING)
                        .CUERPO = .CUERPO.Replace("$011", mc.SaldoSemestreHorasRecuperables.ToString)

                        ' $012 here is the current semester balance plus its recoverable hours,
                        ' formatted as in the TIPCOR.1/2 branch.
                        Dim saldo As TimeSpan? = mc.SaldoSemestre + mc.SaldoSemestreHorasRecuperables
                        Dim saldoTexto As String = saldo.ToString
                        If saldo.Value.Days > 0 Then
                            saldoTexto = (saldo.Value.Days * 24 + saldo.Value.Hours).ToString & ":" & saldo.Value.Minutes.ToString.PadLeft(2, "0"c)
                        End If
                        If saldo.Value.Days < 0 Then
                            saldoTexto = (saldo.Value.Days * 24 + saldo.Value.Hours).ToString & ":" & CStr(-CDbl(saldo.Value.Minutes.ToString.PadLeft(2, "0"c)))
                        End If
                        .CUERPO = .CUERPO.Replace("$012", saldoTexto)

                    ' Any other code is itself the template code in PLANTILLAS, so it works only
                    ' if a template is stored under exactly that code; First throws otherwise.
                    Case Else

                        texto = Encoding.UTF8.GetString(bd.PLANTILLAS.First(Function(x) x.CODIGO = codigo).FICHEROS.FICHERO)

                        ' For TIPCOR.SALSEMANTNEG the SASEANNE template replaces the one just
                        ' loaded, which must still exist for the first lookup to succeed.
                        If codigo = "TIPCOR.SALSEMANTNEG" Then

                            texto = Encoding.UTF8.GetString(bd.PLANTILLAS.First(Function(x) x.CODIGO = "SASEANNE").FICHEROS.FICHERO)
                        End If

                        .CUERPO = texto.Replace("$001", nombreMes) _
                            .Replace("$002", mc.ApellidosNombre) _
                            .Replace("$003", nombreMes.ToUpper) _
                            .Replace("$004", mc.SALDOMESSTRING) _
                            .Replace("$005", mc.SALDOSEMESTRESTRING) _
                            .Replace("$007", s2)
                        .CUERPO = .CUERPO.Replace("$006", "31 de diciembre de " & Año & ".")
                        .CUERPO = .CUERPO.Replace("$010", mc.SALDOMESHORASRECUPERABLESSTRING)
                        .CUERPO = .CUERPO.Replace("$011", mc.SaldoSemestreHorasRecuperables.ToString)

                        ' $012 takes the final semester balance, the same value stored in HORASMES
                        ' for June and December.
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
                ' IDAPLICACION holds the HORASMES id, under the same CORREOSNOMINAS tag that
                ' payslip mails use.
                .IDAPLICACION = mc.Idhorasmes
                .IDCUENTA = cuenta.IDCUENTA
                .IDPERSONA = mc.Idpersona

                ' Bodies are written back to back with Write, so nothing separates one notice from
                ' the next in the file.
                If GrabaFichero Then
                    origen.Write((.CUERPO).ToString)
                End If


            End With

            If GrabaFichero = False Then
                bd.CORREOS.AddObject(correo)
            End If


            ' At half-year ends the balances are stored in HORASMES even in file mode, because
            ' SaveChanges below runs either way. First throws when the id has no row.
            If Mes = 6 Or Mes = 12 Then
                Dim horasM = bd.HORASMES.First(Function(x) x.IDHORAMES = mc.Idhorasmes)
                horasM.SALDOSEMESTRE = mc.SaldoSemestreFinal
                horasM.SALDOADETRAER = mc.SaldoSemestreAdetraer

            End If


        Next

        ' The method closes origen, so the caller must not use the writer afterwards.
        If GrabaFichero Then
            origen.Flush()
            origen.Close()
        End If

        ' One SaveChanges commits all queued mails and HORASMES updates together.
        bd.SaveChanges()
    End Sub

End Module
