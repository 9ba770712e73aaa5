' Queues one e-mail row per selected payslip in bdDestino. A single body template is read from bd,
' and its $CUERPO$ placeholder is filled per payslip with a payslip or settlement text. The
' attachment path is built from the payslip's year, month and person. The sender account is picked
' once from the connection string and shared by every row, and all rows are stored by the one
' SaveChanges at the end.
Imports bdParlamento

''' <summary>The e-mails of payslips that ucGenerarCorreosNominas.GenerarCorreos queues; moved there unchanged, WPF-free.</summary>
Public Module CorreosNominas

    ''' <summary>
    ''' One CORREOS row per selected payslip (body template CUNOMI, attachment path on the SFTP store), saved in
    ''' bdDestino with a single SaveChanges. bd is the screen's context (templates).
    ''' </summary>
    Public Sub GeneraCorreos(bd As parlamentoEntities, bdDestino As parlamentoEntities, NominasSeleccionadas As List(Of NOMINATRABAJADORCABECERA), _EsLiquidacion As Boolean)
        ' An empty selection throws here, and the First on the next line throws when bdDestino has
        ' no NOMINAS row with that id.
        Dim NominaTrabajadorPorDefecto As NOMINATRABAJADORCABECERA = NominasSeleccionadas(0)
        Dim NominaCabecera As NOMINAS = bdDestino.NOMINAS.Where(Function(x) x.IDNOMINAS = NominaTrabajadorPorDefecto.IDNOMINA).First

        Dim CuentaCorreoRemitente As CUENTASCORREO
        ' The sender account depends on the connection string. When it names either host
        ' checked here, JALBEREN is used. Otherwise DEFECTO is used.
        If bdDestino.Connection.ConnectionString.Contains("192.168.41.5") Or bdDestino.Connection.ConnectionString.Contains("bdpruebas.example") Then
            ' First throws when the account code is absent, before any row is added.
            CuentaCorreoRemitente = bdDestino.CUENTASCORREO.Where(Function(x) x.CODIGO = "JALBEREN").First
        Else
            CuentaCorreoRemitente = bdDestino.CUENTASCORREO.Where(Function(x) x.CODIGO = "DEFECTO").First
        End If


        ' The template comes from bd, not bdDestino, and is decoded as UTF-8 once and reused for
        ' every mail.
        Dim cuerpoMensaje As String = Text.Encoding.UTF8.GetString(bd.PLANTILLAS.Where(Function(x) x.CODIGO = "CUNOMI").First.FICHEROS.FICHERO)

        For Each NominaTrabajador As NOMINATRABAJADORCABECERA In NominasSeleccionadas
            Dim Correo As New CORREOS
            With Correo
                .ASUNTO = "Nómina Mes " & NominaTrabajador.NOMINAS.DESCRIPCION
                If _EsLiquidacion Then
                    .ASUNTO = "Liquidación Mes " & NominaTrabajador.NOMINAS.DESCRIPCION
                    .CUERPO = cuerpoMensaje.Replace("$CUERPO$", "Adjunto remitimos recibo de indemnizaciones por gastos de locomoción y por el ejercicio de la actividad parlamentaria correspondiente a " & NominaTrabajador.NOMINAS.DESCRIPCION)
                    ' The month is padded to two digits, so year Y, MES 3 and IDPERSONA 57 give
                    ' nominas/dietas/Y/03/Y03-57.pdf.
                    .RUTAFICHEROADJUNTO = "nominas/dietas/" & NominaTrabajador.NOMINAS.AÑO.ToString & "/" & NominaTrabajador.NOMINAS.MES.ToString.PadLeft(2, "0") & "/" & NominaTrabajador.NOMINAS.AÑO.ToString & NominaTrabajador.NOMINAS.MES.ToString.PadLeft(2, "0") & "-" & NominaTrabajador.IDPERSONA.ToString & ".pdf"
                Else
                    .ASUNTO = "Nómina Mes " & NominaTrabajador.NOMINAS.DESCRIPCION
                    .CUERPO = cuerpoMensaje.Replace("$CUERPO$", "Adjunto remitimos recibo de nómina correspondiente a " & NominaTrabajador.NOMINAS.DESCRIPCION)
                    ' Same layout as the settlement path, under nominas/ordinarias.
                    .RUTAFICHEROADJUNTO = "nominas/ordinarias/" & NominaTrabajador.NOMINAS.AÑO.ToString & "/" & NominaTrabajador.NOMINAS.MES.ToString.PadLeft(2, "0") & "/" & NominaTrabajador.NOMINAS.AÑO.ToString & NominaTrabajador.NOMINAS.MES.ToString.PadLeft(2, "0") & "-" & NominaTrabajador.IDPERSONA.ToString & ".pdf"
                End If
                .DESTINATARIO = NominaTrabajador.PERSONAS.CORREOELECTRONICO
                .REMITENTE = CuentaCorreoRemitente.REMITENTE
                .CODIGOAPLICACION = "CORREOSNOMINAS"
                ' IDAPLICACION ties the mail to the payslip row under the CORREOSNOMINAS tag.
                .IDAPLICACION = NominaTrabajador.IDNOMINATRABAJADOR
                .IDFICHEROADJUNTO = NominaTrabajador.IDFICHERONOMINA
                .IDCUENTA = CuentaCorreoRemitente.IDCUENTA
                .IDPERSONA = NominaTrabajador.IDPERSONA
                .FECHACREACION = Now


            End With
            bdDestino.CORREOS.AddObject(Correo)
        Next

        ' Rows are only added to the context inside the loop, so an exception anywhere earlier
        ' leaves nothing stored.
        bdDestino.SaveChanges()
    End Sub

End Module
