' Keeps the clock devices' control-hour databases in step with the parliament database by
' upserting or removing cards and incident codes, matched by card number or code. The removal
' methods and the two-argument incident save read every RELOJES row, connect to that clock with
' its stored IP, user, password and port, and apply and save the change there. The card save and
' the three-argument incident save work on a connection the caller supplies.
Imports bdParlamento
Imports System.Net.Mail
Imports Oracle.ManagedDataAccess.Client
Imports DevExpress.Spreadsheet
Imports System.Drawing
Imports DevExpress.Xpf.Spreadsheet
Imports System.Windows
Imports System.Data.Objects
Imports bdReloj
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.Xpf.Core

Partial Public Class Comun


#Region "Reloj"


    ''' <summary>
    ''' Finds the card by number on the given clock or adds a new one, copies its dates and marks it
    ''' as master, then saves. An existing card's dates, including FechaBaja, are overwritten; bd is
    ''' not used.
    ''' </summary>
    Public Shared Sub AlmacenaTarjetaMaestra(bd As parlamentoEntities, Tarjeta As bdParlamento.TARJETAS, bdr As controlhorarioEntities)

        Dim TarjetaR As bdReloj.tarjetas
        If bdr.tarjetas.Any(Function(x) x.NumeroTarjeta = Tarjeta.NUMEROTARJETA) Then
            TarjetaR = bdr.tarjetas.First(Function(x) x.NumeroTarjeta = Tarjeta.NUMEROTARJETA)
        Else
            TarjetaR = New bdReloj.tarjetas
            bdr.tarjetas.AddObject(TarjetaR)
        End If

        With TarjetaR
            .NumeroTarjeta = Tarjeta.NUMEROTARJETA
            .FechaAlta = Tarjeta.FECHAALTA
            .FechaBaja = Tarjeta.FECHABAJA
            .EsMaestra = True
        End With
        bdr.SaveChanges()
    End Sub

    ''' <summary>
    ''' Each clock is handled on its own connection and saved separately, so a card missing on one
    ''' clock is simply skipped there.
    ''' </summary>
    Public Shared Sub EliminaTarjeta(bd As parlamentoEntities, NumeroTarjeta As String)
        Dim l = bd.RELOJES.ToList
        For Each v In l
            Using bdr As bdReloj.controlhorarioEntities = Utilidades.Conectar(v.IP, "controlhorario", v.USUARIO, v.CONTRASENNA, v.PUERTO)

            If bdr.tarjetas.Any(Function(x) x.NumeroTarjeta = NumeroTarjeta) Then
                Dim TarjetaR As bdReloj.tarjetas = bdr.tarjetas.First(Function(x) x.NumeroTarjeta = NumeroTarjeta)
                ' A card with recorded punches is kept and closed by setting FechaBaja to the
                ' current time; only a card with no punches is deleted.
                If TarjetaR.picadas.Any Then
                    TarjetaR.FechaBaja = Now
                Else
                    bdr.tarjetas.DeleteObject(TarjetaR)
                End If
                bdr.SaveChanges()
            End If
            End Using
        Next

    End Sub

    ''' <summary>
    ''' Unlike cards, an incident is deleted outright on every clock that has the code, with no
    ''' check for related data.
    ''' </summary>
    Public Shared Sub EliminaIncidencias(bd As parlamentoEntities, CodigoIncidencia As String)
        Dim l = bd.RELOJES.ToList
        For Each v In l
            Using bdr As bdReloj.controlhorarioEntities = Utilidades.Conectar(v.IP, "controlhorario", v.USUARIO, v.CONTRASENNA, v.PUERTO)

            If bdr.incidencias.Any(Function(x) x.Codigo = CodigoIncidencia) Then
                Dim IncidenciaR As bdReloj.incidencias = bdr.incidencias.First(Function(x) x.Codigo = CodigoIncidencia)
                bdr.incidencias.DeleteObject(IncidenciaR)
                bdr.SaveChanges()
            End If
            End Using
        Next
    End Sub

    Public Shared Sub AlmacenaIncidencias(bd As parlamentoEntities, Incidencia As bdParlamento.INCIDENCIASCONTROLHORARIO)
        ' An exception on any clock is shown in a message box and ends the loop. Clocks already
        ' processed keep their saved change, and later clocks are not updated.
        Try
            Dim l = bd.RELOJES.ToList
            For Each v In l
                Using bdr As bdReloj.controlhorarioEntities = Utilidades.Conectar(v.IP, "controlhorario", v.USUARIO, v.CONTRASENNA, v.PUERTO)
                AlmacenaIncidencias(bd, Incidencia, bdr)
                End Using
            Next
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    ''' <summary>
    ''' Upserts one incident by CODIGO on the given clock, overwriting its description if the code
    ''' already exists.
    ''' </summary>
    Public Shared Sub AlmacenaIncidencias(bd As parlamentoEntities, Incidencia As bdParlamento.INCIDENCIASCONTROLHORARIO, bdr As controlhorarioEntities)

        Dim IncidenciaR As bdReloj.incidencias
        If bdr.incidencias.Any(Function(x) x.Codigo = Incidencia.CODIGO) Then
            IncidenciaR = bdr.incidencias.First(Function(x) x.Codigo = Incidencia.CODIGO)
        Else
            IncidenciaR = New bdReloj.incidencias
            bdr.incidencias.AddObject(IncidenciaR)
        End If

        With IncidenciaR
            .Codigo = Incidencia.CODIGO
            .Descripcion = Incidencia.DESCRIPCION
        End With

        bdr.SaveChanges()
    End Sub

#End Region

End Class
