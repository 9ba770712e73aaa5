' Handles the delete and save hooks of the person editor bound through apCL. Before a delete, the
' person's id and NIF are copied into fields so the after-delete hook can still pass them to
' Comun.EliminaPersonaRelojes. Before a save, it checks the leave date and cause, lets
' AccionesPersonas.ReduceFoto act on the record, and, unless cancelled, offers to queue a mail to
' IT for a new person, a changed leave date or a changed department. The fields fechabajaoriginal
' and iddepartamentoori hold the last values reported.
Partial Public Class ucPersona
    Inherits System.Windows.Controls.UserControl
    Implements zendaVex.IApCabLin

    Private Sub apCL_AntesEliminar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable) Handles apCL.AntesEliminar
        Dim rt As bdParlamento.PERSONAS = apCL.DataContext
        ' DespuesEliminar receives only the sender, so the key and NIF must be kept here for the
        ' cleanup that runs once the record is gone.
        IDPERSONA = rt.IDPERSONA
        NIF = rt.NIF
    End Sub
    Private Sub apCL_DespuesEliminar(sender As Object) Handles apCL.DespuesEliminar
        Comun.EliminaPersonaRelojes(bd, IDPERSONA, NIF)
    End Sub
    Private Sub apCL_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef Errores As Hashtable) Handles apCL.AntesGuardar
        Dim jnt As bdParlamento.PERSONAS = apCL.DataContext
        ' Fails when exactly one of the two is set; both empty or both filled pass.
        If (jnt.FECHABAJA Is Nothing And jnt.IDCAUSADEBAJA IsNot Nothing) Or (jnt.FECHABAJA IsNot Nothing And jnt.IDCAUSADEBAJA Is Nothing) Then
            Dim err = New zendaVex.ErrorValidacion("almacenar-baja", Me.deFechaBaja, "Si tiene fecha de baja es obligatorio poner la causa y viceversa", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
            Cancelar = True
            apCL.ErroresValidacion.AgregaError(err, Nothing)
        End If
        ' ReduceFoto takes Cancelar by reference, so it can cancel the save too; the exit below
        ' catches either cause.
        AccionesPersonas.ReduceFoto(jnt, Cancelar)
        ' A cancelled save asks nothing and queues no mail.
        If Cancelar Then Exit Sub
        If Me.apCL.Estado = zendaVex.EstadosCablin.Modificando Then
            ' The nullable "<>" yields Nothing, which If treats as false, when either side is
            ' empty, so the two extra clauses catch a leave date being set for the first time or
            ' cleared. Example: original empty and a new date given makes the first clause Nothing
            ' and the third True, so the notice is offered.
            If Me.fechabajaoriginal <> jnt.FECHABAJA Or (Me.fechabajaoriginal IsNot Nothing And jnt.FECHABAJA Is Nothing) Or (Me.fechabajaoriginal Is Nothing And jnt.FECHABAJA IsNot Nothing) Then
                ' Updated before asking, so answering No still marks this date as seen and the
                ' next save does not ask again.
                Me.fechabajaoriginal = jnt.FECHABAJA
                If DevExpress.Xpf.Core.DXMessageBox.Show("Se ha dado de BAJA una Persona, comunicamos el alta a Informática", "Atencion", Windows.MessageBoxButton.YesNo) = Windows.MessageBoxResult.Yes Then
                    Dim ct2 As bdParlamento.CUENTASCORREO
                    ' Connection strings pointing at the test server or test domain use a separate
                    ' mail account; First throws if no account has the chosen code.
                    If bd.Connection.ConnectionString.Contains("192.168.41") Or bd.Connection.ConnectionString.Contains("pruebas.example") Then
                        ct2 = bd.CUENTASCORREO.Where(Function(x) x.CODIGO = "JALBEREN").First
                    Else
                        ct2 = bd.CUENTASCORREO.Where(Function(x) x.CODIGO = "DEFECTO").First
                    End If
                    Dim cor2 As New bdParlamento.CORREOS
                    With cor2
                        .ASUNTO = jnt.NIF & " " & jnt.APELLIDOSNOMBRE & " dado de Baja " & jnt.FECHABAJA.ToString
                        .CUERPO = jnt.NIF & " " & jnt.APELLIDOSNOMBRE & " dado de Baja " & jnt.FECHABAJA.ToString
                        .DESTINATARIO = "sistemas@cliente.example"
                        .REMITENTE = "person@cliente.example"
                        .CODIGOAPLICACION = "CORREOSPERSONAS"
                        .DIRECCIONRESPUESTA = "logs@proveedor.example"
                        .FECHACREACION = Now
                        .IDCUENTA = ct2.IDCUENTA
                    End With
                    ' Only queued in the context; it is written with the rest of the context's
                    ' pending changes when those are saved.
                    bd.CORREOS.AddObject(cor2)
                End If
            End If
            If jnt.IDDEPARTAMENTO IsNot Nothing AndAlso (iddepartamentoori <> jnt.IDDEPARTAMENTO) Then
                If DevExpress.Xpf.Core.DXMessageBox.Show("Se ha cambiado el departamento de la Persona, comunicamos la modificación a Informática", "Atencion", Windows.MessageBoxButton.YesNo) = Windows.MessageBoxResult.Yes Then
                    ' Unlike the leave date, the stored department changes only on Yes, so
                    ' answering No brings the question back on the next save.
                    iddepartamentoori = jnt.IDDEPARTAMENTO
                    Dim ct2 As bdParlamento.CUENTASCORREO
                    If bd.Connection.ConnectionString.Contains("192.168.41") Or bd.Connection.ConnectionString.Contains("pruebas.example") Then
                        ct2 = bd.CUENTASCORREO.Where(Function(x) x.CODIGO = "JALBEREN").First
                    Else
                        ct2 = bd.CUENTASCORREO.Where(Function(x) x.CODIGO = "DEFECTO").First
                    End If
                    Dim cor2 As New bdParlamento.CORREOS
                    With cor2
                        .ASUNTO = jnt.NIF & " " & jnt.APELLIDOSNOMBRE & " ha cambiado al departamento " & jnt.DEPARTAMENTO.DESCRIPCION
                        .CUERPO = jnt.NIF & " " & jnt.APELLIDOSNOMBRE & " ha cambiado al departamento " & jnt.DEPARTAMENTO.DESCRIPCION
                        .DESTINATARIO = "sistemas@cliente.example"
                        .REMITENTE = "person@cliente.example"
                        .CODIGOAPLICACION = "CORREOSPERSONAS"
                        .FECHACREACION = Now
                        .DIRECCIONRESPUESTA = "logs@proveedor.example"
                        .IDCUENTA = ct2.IDCUENTA
                    End With
                    bd.CORREOS.AddObject(cor2)
                End If
            End If

        Else
            ' Any state other than Modificando is taken as a new person.
            If DevExpress.Xpf.Core.DXMessageBox.Show("Se ha dado de ALTA una Persona, comunicamos el alta a Informática", "Atencion", Windows.MessageBoxButton.YesNo) = Windows.MessageBoxResult.Yes Then
                iddepartamentoori = jnt.IDDEPARTAMENTO
                Dim ct2 As bdParlamento.CUENTASCORREO
                If bd.Connection.ConnectionString.Contains("192.168.41") Or bd.Connection.ConnectionString.Contains("pruebas.example") Then
                    ct2 = bd.CUENTASCORREO.Where(Function(x) x.CODIGO = "JALBEREN").First
                Else
                    ct2 = bd.CUENTASCORREO.Where(Function(x) x.CODIGO = "DEFECTO").First
                End If
                Dim cor2 As New bdParlamento.CORREOS
                Dim des As String = ""
                If jnt.DEPARTAMENTO Is Nothing Then
                    des = "no tiene de momento"
                Else
                    ' Looks the description up in ENUMERACIONES by IDDEPARTAMENTO; First throws if
                    ' no entry has that id.
                    des = bd.ENUMERACIONES.First(Function(x) x.IDENUMERACION = jnt.IDDEPARTAMENTO).DESCRIPCION
                End If
                With cor2
                    .ASUNTO = jnt.NIF & " " & jnt.APELLIDOSNOMBRE & " dado de ALTA " & jnt.FECHAALTA.ToString & "en el departamento: " & des
                    .CUERPO = jnt.NIF & " " & jnt.APELLIDOSNOMBRE & " dado de ALTA " & jnt.FECHAALTA.ToString & "en el departamento: " & des
                    .DESTINATARIO = "sistemas@cliente.example"
                    .REMITENTE = "person@cliente.example"
                    .CODIGOAPLICACION = "CORREOSPERSONAS"
                    .FECHACREACION = Now
                    .DIRECCIONRESPUESTA = "logs@proveedor.example"
                    .IDCUENTA = ct2.IDCUENTA
                End With
                bd.CORREOS.AddObject(cor2)

            End If

        End If
    End Sub

End Class
