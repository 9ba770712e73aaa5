' Lists the people whose tax-certificate PDFs are in a per-year SFTP folder, records an incidence
' text per NIF, and queues one certificate e-mail per person. ObtieneCertificados must run before
' GeneraCorreos, because it stores the remote PDF path in LibreAlfabetico1 and may copy the LDAP
' address into CORREOELECTRONICO, and GeneraCorreos reads both as the attachment and the
' recipient. A NIF with no database row gives a new PERSONAS object holding only the NIF, the
' surname part and the path.
Imports bdParlamento

''' <summary>The tax-certificate e-mails of ucGenerarCorreosCertificadoRenta, moved there unchanged, WPF-free.</summary>
Public Module CertificadosRenta

    ''' <summary>One PERSONAS per certificate PDF in the SFTP folder of the year (LibreAlfabetico1 = its path); incidences by NIF.</summary>
    Public Function ObtieneCertificados(bd As parlamentoEntities, Año As Object, ByRef htIncidencias As Hashtable) As List(Of PERSONAS)
        Dim idFicheroIrpf As Integer = (From x In bd.ENUMERACIONES Where x.CODIGO = "TIPPER.ALTOCARGO").First.IDENUMERACION
        Dim idFicheroDipAsig As Integer = (From x In bd.ENUMERACIONES Where x.CODIGO = "TIPPER.DIPASIG").First.IDENUMERACION
        Dim seleccion = New List(Of PERSONAS)

        ' The caller's ByRef table is replaced on every call, so incidences from an earlier run
        ' never carry over.
        htIncidencias = New Hashtable

        Dim ssh As Renci.SshNet.SftpClient = bdParlamento.Utilidades.ConectaServidorSftp(bd)
        ssh.Connect()

        ' The year is appended with no separator, so Año = 2023 gives a folder name ending in
        ' "certificados2023".
        Dim rutaHacienda = "retribuciones_diputados/borrame/certificados" & Año

        ' Only full paths containing ".pdf" anywhere in the name are kept.
        Dim lstFicheros = (From x In ssh.ListDirectory(rutaHacienda) Select x.FullName).Where(Function(x) x.Contains(".pdf")).ToList()
        Dim personas As String = ""
        ' File names are read as NIF_SURNAME.pdf. For "A1_SMITH.pdf" this gives Dni "A1" and
        ' Apellidos "SMITH". A name with no "_" makes Split("_")(1) throw.
        For Each archivo As String In lstFicheros.ToList
            Dim Dni As String = ""
            Dim Apellidos As String = ""
            'hay que sacar el NIF y apellidos de los pps
            If (ssh.ConnectionInfo.Host = "192.168.41.81") Then
                ' On that one host, the file name is taken as the seventh "/" segment of the full
                ' path. Elsewhere it is the last segment.
                Dni = archivo.Split("/")(6).Split("_")(0)
                Apellidos = archivo.Split("/")(6).Split("_")(1).Split(".")(0)
            Else
                Dni = archivo.Split("/").Last.Split("_")(0)
                Apellidos = archivo.Split("/").Last.Split("_")(1).Split(".")(0)
            End If

            ' A known NIF reuses the entity tracked by bd, so the path set below is written onto
            ' that tracked row.
            Dim per = If((From x In bd.PERSONAS Where x.NIF = Dni).Any, (From x In bd.PERSONAS Where x.NIF = Dni).First, Nothing)
            If (per Is Nothing) Then
                per = New PERSONAS
                per.NIF = Dni
                per.APELLIDOS = Apellidos
            End If

            ' LibreAlfabetico1 carries the remote path through to GeneraCorreos.
            per.LibreAlfabetico1 = archivo
            seleccion.Add(per)

        Next archivo

        'Crear incidencias
        For Each per In seleccion
            Dim email As String = per.CORREOELECTRONICOLDAP
            Dim erroLeerLDap As String = ""
            ' An LDAP value that contains "@" and "." and differs from the stored address replaces
            ' it. The LDAP error marker is recorded as text instead.
            If (email.Contains("@") And email.Contains(".") And Not email = per.CORREOELECTRONICO) Then
                per.CORREOELECTRONICO = email
            Else
                If (email = "** ERROR EN LA LECTURA LDAP **") Then
                    erroLeerLDap = "ERROR EN LA LECTURA LDAP"
                End If
            End If

            If Not (per.CORREOELECTRONICO IsNot Nothing AndAlso per.CORREOELECTRONICO.Contains("@") AndAlso per.CORREOELECTRONICO.Contains(".")) Then
                erroLeerLDap += ", CORREO ELECTRÓNICO INVALIDO"
            End If

            If Not ssh.Exists(rutaHacienda & "/") Then
                erroLeerLDap += ", FICHERO NO GENERADO"
            End If

            ' Later checks prefix ", ", so when there is no LDAP error the leading separator is
            ' dropped: ", CORREO ELECTRÓNICO INVALIDO" becomes "CORREO ELECTRÓNICO INVALIDO".
            If erroLeerLDap.StartsWith(", ") Then
                erroLeerLDap = erroLeerLDap.Substring(2)
            End If
            If Not erroLeerLDap = "" Then
                ' Hashtable.Add throws if the same NIF appears in two file names.
                htIncidencias.Add(per.NIF, erroLeerLDap)
            End If
        Next
        Return seleccion
    End Function

    ''' <summary>One CORREOS row per selected person with the certificate as attachment, saved in bdCorreos with one SaveChanges.</summary>
    Public Sub GeneraCorreos(bd As parlamentoEntities, bdCorreos As parlamentoEntities, seleccion As List(Of PERSONAS), Año As Object)
        Dim cuenta As CUENTASCORREO

        ' The sending account depends on which server the mail context's connection string names.
        ' First throws if that account code is missing.
        If bdCorreos.Connection.ConnectionString.Contains("192.168.41.81") Or bdCorreos.Connection.ConnectionString.Contains("bdservidor.example") Then
            ' Buscamos la cuenta del correo
            cuenta = (From x In bdCorreos.CUENTASCORREO Where x.CODIGO = "JALBEREN").First

        Else
            cuenta = (From x In bdCorreos.CUENTASCORREO Where x.CODIGO = "DEFECTO").First
        End If

        ' Obtenemos la plantilla del mensaje
        Dim cuerpo = System.Text.Encoding.UTF8.GetString((From x In bd.PLANTILLAS Where x.CODIGO = "CUNOMI").First.FICHEROS.FICHERO)

        ' People with a FECHABAJA get no mail.
        For Each archivo In seleccion.Where(Function(x) x.FECHABAJA Is Nothing And (x.CORREOELECTRONICO IsNot Nothing Or x.CORREOELECTRONICO <> ""))
            Dim cor As New CORREOS


            With cor
                .ASUNTO = "Certificado retenciones irpf " & Año
                .CUERPO = cuerpo.Replace("$CUERPO$", "Adjunto remitimos  Certificado retenciones irpf " & Año)
                ' The attachment is the remote SFTP path found by ObtieneCertificados.
                .RUTAFICHEROADJUNTO = archivo.LibreAlfabetico1
                .DESTINATARIO = archivo.CORREOELECTRONICO
                .REMITENTE = "gestion.economica@organismo.example"
                .CODIGOAPLICACION = "CORREOSNOMINAS"
                .IDCUENTA = cuenta.IDCUENTA
                .IDPERSONA = archivo.IDPERSONA
                .FECHACREACION = Now
            End With
            bdCorreos.CORREOS.AddObject(cor)

        Next

        ' All rows are only added to bdCorreos, so nothing reaches the database until this single
        ' SaveChanges.
        bdCorreos.SaveChanges()
    End Sub

End Module
