' Copies people and their cards from the main database into the controlhorario database of each
' clock, and withdraws people from those clocks. The per-person and per-card routines come in
' pairs. The form without bdr loops over the clocks in RELOJES, opening a connection to each with
' bdReloj.Utilidades.Conectar and disposing it. The overload taking bdr does the work on one open
' clock connection, and ReseteaReloj also calls it directly. A person is matched on a clock by
' personal number (IDPERSONA as text) or by NIF.
Imports System.Windows.Forms

Partial Public Class Comun

    ''' <summary>
    ''' Visits every clock, active or not. A matched person who already has punches (picadas) only
    ''' gets a leaving date of now, so the punches keep their person; one without punches is
    ''' deleted. A failure on one clock, for example a clock with no port set, is shown and the next
    ''' clock is tried.
    ''' </summary>
    Public Shared Sub EliminaPersonaRelojes(ByVal bd As bdParlamento.parlamentoEntities, ByVal IDPERSONA As Int32, ByVal NIF As String)
        Try
            Dim relojes = bd.RELOJES.ToList
            Dim NumeroPersonal As String = IDPERSONA.ToString

            For Each reloj In relojes
                Try
                    Using bdr As bdReloj.controlhorarioEntities = bdReloj.Utilidades.Conectar(reloj.IP, "controlhorario", reloj.USUARIO, reloj.CONTRASENNA, reloj.PUERTO.Value)

                    If bdr.personas.Any(Function(x) x.NumeroPersonal = NumeroPersonal Or x.DocumentoIdentidad = NIF) Then
                        Dim reloj_persona = bdr.personas.First(Function(x) x.NumeroPersonal = NumeroPersonal Or x.DocumentoIdentidad = NIF)
                        If reloj_persona.picadas.Any Then
                            reloj_persona.FechaBaja = Now
                        Else
                            bdr.personas.DeleteObject(reloj_persona)
                        End If
                        bdr.SaveChanges()

                    End If
                    End Using

                Catch ex As Exception
                    MuestraAviso("No se ha podido eliminar los datos del reloj " & reloj.IP & vbNewLine & ex.Message, "Atencion")

                End Try
            Next


        Catch ex As Exception
            MuestraAviso(ex.Message, "Error")

        End Try
    End Sub


    ''' <summary>
    ''' Runs only for people with a type whose code is not TIPPER.ALTOCARGO, and only on active
    ''' clocks. A failure on one clock is reported on its own and the loop moves on.
    ''' </summary>
    Public Shared Sub AlmacenaPersonasTarjetas(ByVal bd As bdParlamento.parlamentoEntities, ByVal Persona As bdParlamento.PERSONAS)
        Try
            If Persona.IDTIPO.HasValue AndAlso Persona.ENUMERACIONES3.CODIGO <> "TIPPER.ALTOCARGO" Then
                Dim Relojes As List(Of bdParlamento.RELOJES) = (From X In bd.RELOJES Where X.ACTIVO = True).ToList

                For Each r In Relojes
                    Try
                        Using bdr As bdReloj.controlhorarioEntities = bdReloj.Utilidades.Conectar(r.IP, "controlhorario", r.USUARIO, r.CONTRASENNA, r.PUERTO.Value)

                        AlmacenaPersonasTarjetas(bd, Persona, bdr)
                        End Using

                    Catch ex As Exception
                        MuestraAviso("Error Almacenando Personas/Tarjetas en el Reloj " & r.DESCRIPCION & ". Pongase en contacto con informática.", "Error")

                    End Try
                Next
            End If

        Catch ex As Exception
            MuestraAviso(ex.Message, "Error En AlmacenaPersonasTarjetas")

        End Try
    End Sub
    ''' <summary>
    ''' Inserts or updates the person and their cards on one clock and saves once at the end. Errors
    ''' are rethrown wrapped, so the caller decides how to report them.
    ''' </summary>
    Public Shared Sub AlmacenaPersonasTarjetas(ByVal bd As bdParlamento.parlamentoEntities, ByVal Persona As bdParlamento.PERSONAS, ByVal bdr As bdReloj.controlhorarioEntities)
        Try
            Dim IdPersona As String = Persona.IDPERSONA.ToString

            ' Card numbers the person holds in the main database; clock cards outside this list
            ' are withdrawn below.
            Dim TarjetasReloj As List(Of String) = Persona.TARJETAS.ToList.Select(Function(t) t.NUMEROTARJETA).ToList

            'Obtenemos el nombre del permiso que tiene la persona en el reloj
            Dim NombrePermisoReloj As String = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CONF.PERMISOSRELOJ").VALORALFABETICO1

            Dim r_persona As bdReloj.personas

            'Buscamos la persona en el reloj
            If bdr.personas.Any(Function(x) x.NumeroPersonal = IdPersona Or x.DocumentoIdentidad = Persona.NIF) Then
                r_persona = bdr.personas.First(Function(x) x.NumeroPersonal = IdPersona Or x.DocumentoIdentidad = Persona.NIF)
                r_persona.FechaBaja = Persona.FECHABAJA
                'Comprobamos si tiene tarjetas ya almacenadas que podamos dar de baja
                For Each t In r_persona.tarjetas.ToList.Where(Function(x) Not TarjetasReloj.Contains(x.NumeroTarjeta)).ToList
                    ' The test is on the person's punches, not the card's: if the person has any,
                    ' the card is kept with a leaving date, otherwise it is deleted.
                    If r_persona.picadas.Any() Then
                        'Ponemos la fecha de baja de la tarjeta solo si ha entrado en el reloj, sin no se borra sin más.
                        t.FechaBaja = Now
                    Else
                        bdr.tarjetas.DeleteObject(t)
                    End If
                Next
            Else
                r_persona = New bdReloj.personas
                bdr.personas.AddObject(r_persona)
            End If
            'Pasamos los datos de la persona
            With r_persona
                .NumeroPersonal = Persona.IDPERSONA.ToString
                .Nombre = Persona.NOMBRE
                .Apellidos = Persona.APELLIDOS
                .FechaBaja = Persona.FECHABAJA
                .DocumentoIdentidad = Persona.NIF
                .PermisoReloj = NombrePermisoReloj
            End With
            'Pasamos las tarjetas
            For Each t In Persona.TARJETAS
                Dim r_tarjeta As bdReloj.tarjetas
                ' Cards are matched by number alone, so a card already on the clock under another
                ' person is moved to this one.
                If bdr.tarjetas.Any(Function(x) x.NumeroTarjeta = t.NUMEROTARJETA) Then
                    r_tarjeta = bdr.tarjetas.First(Function(x) x.NumeroTarjeta = t.NUMEROTARJETA)
                Else
                    r_tarjeta = New bdReloj.tarjetas
                    bdr.tarjetas.AddObject(r_tarjeta)
                End If
                With r_tarjeta
                    .personas = r_persona
                    .NumeroTarjeta = t.NUMEROTARJETA
                    .FechaAlta = t.FECHAALTA
                    .FechaBaja = t.FECHABAJA
                    .EsMaestra = False 'Estas tarjetas no pueden ser maestras
                End With
            Next

            bdr.SaveChanges()

        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sends a master card to every active clock. The Try wraps the whole loop, so the first clock
    ''' that fails ends it and later clocks are not updated; the error is shown in a message box.
    ''' </summary>
    Public Shared Sub AlmacenaTarjetaMaestra(ByVal bd As bdParlamento.parlamentoEntities, ByVal Tarjeta As bdParlamento.TARJETAS)
        Try
            Dim Relojes As List(Of bdParlamento.RELOJES) = (From X In bd.RELOJES Where X.ACTIVO = True).ToList

            For Each r In Relojes
                Using bdr As bdReloj.controlhorarioEntities = bdReloj.Utilidades.Conectar(r.IP, "controlhorario", r.USUARIO, r.CONTRASENNA, r.PUERTO.Value)

                AlmacenaTarjetaMaestra(bd, Tarjeta, bdr)
                End Using

            Next

        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")

        End Try
    End Sub


End Class
