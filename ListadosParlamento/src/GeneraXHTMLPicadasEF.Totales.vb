' Formats a set of shared time totals as the "DATOSTOT" block of an XHTML template, and stores
' error e-mails as database rows. Datostot reads several TimeSpan fields of the partial class and
' writes each one as total hours plus two-digit minutes. It adds "verde" or "rojo" marker values
' and passes the whole list to AñadeBloque. As a side effect it stores the computed balance in the
' Saldoa field and may reset Horabont. GeneraRegistroCorreoExcepcion builds a message body from an
' exception chain and hands it to GeneraRegistroCorreo, which inserts one CORREOS row and saves
' it.
Imports bdParlamento
Imports norbeno
Imports zendaVex
Imports DevExpress.Xpf.Core.Serialization
Imports System.Data.Objects


Partial Public Class GeneraXHTMLPicadasEF

    ''' <summary>
    ''' Función que devuelve el máximo de dos horas
    ''' </summary>
    Private Function MaxHora(ByVal Hora1 As TimeSpan, ByVal Hora2 As TimeSpan) As TimeSpan
        ' When the two values are equal, the second argument is returned.
        Try
            If Hora1 > Hora2 Then Return Hora1 Else Return Hora2
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Función que devuelve el mínimo de dos horas
    ''' </summary>
    Private Function MinHora(ByVal Hora1 As TimeSpan, ByVal Hora2 As TimeSpan) As TimeSpan
        ' When the two values are equal, the second argument is returned.
        Try
            If Hora1 < Hora2 Then Return Hora1 Else Return Hora2
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds one parameter for each placeholder code and adds them all as a single block. The
    ''' TimeSpan fields it reads must already be set before it is called.
    ''' </summary>
    Private Sub Datostot(ByVal BloquesPlantilla As List(Of BloquesXHTML), ByVal Horario As HORARIOSPERSONAS)
        Try
            Dim parámetros As New List(Of ParametroXHTML)
            Dim Campo As ParametroXHTML
            Campo = New ParametroXHTML
            Campo.Codigo = "$001"
            ' Days are folded into hours so that totals longer than a day stay readable; for
            ' example, 1 day 3 h 5 min gives "27:05".
            Campo.Valor = (Horatrat.Days * 24 + Horatrat.Hours).ToString & ":" & Horatrat.Minutes.ToString.PadLeft(2, "0"c)
            parámetros.Add(Campo)
            Campo = New ParametroXHTML
            Campo.Codigo = "$002"
            Campo.Valor = (Htrat.Days * 24 + Htrat.Hours).ToString & ":" & Htrat.Minutes.ToString.PadLeft(2, "0"c)
            ' A negative TimeSpan has every component negative, so the sign is written once and
            ' the absolute parts follow. For example, -30 min becomes "-0:30", where the plain
            ' format would show "0:-30".
            If Htrat < HoraCero Then Campo.Valor = "-" & Math.Abs(Htrat.Days * 24 + Htrat.Hours).ToString & ":" & Math.Abs(Htrat.Minutes).ToString.PadLeft(2, "0"c)
            parámetros.Add(Campo)
            ' Resetting the field here also changes the "$101" marker and the balance computed
            ' below, so this step must stay before them.
            If Not Horario.HORAEXTRACOMPENSAMES Then Horabont = HoraCero
            Campo = New ParametroXHTML
            Campo.Codigo = "$003"
            Campo.Valor = (Horabont.Days * 24 + Horabont.Hours).ToString & ":" & Horabont.Minutes.ToString.PadLeft(2, "0"c)
            parámetros.Add(Campo)
            Campo = New ParametroXHTML
            Campo.Codigo = "$004"
            Campo.Valor = (Horabonguat.Days * 24 + Horabonguat.Hours).ToString & ":" & Horabonguat.Minutes.ToString.PadLeft(2, "0"c)
            parámetros.Add(Campo)
            Campo = New ParametroXHTML
            Campo.Codigo = "$101"
            Campo.Valor = ""
            ' A marker code holds "verde" only for a strictly positive value, and an empty string
            ' otherwise.
            If Horabont > HoraCero Then Campo.Valor = "verde"
            parámetros.Add(Campo)
            Campo = New ParametroXHTML
            Campo.Codigo = "$102"
            Campo.Valor = ""
            If Horabonguat > HoraCero Then Campo.Valor = "verde"
            parámetros.Add(Campo)
            Campo = New ParametroXHTML
            Campo.Codigo = "$005"
            ' The balance is stored in the Saldoa field rather than a local, so other code in the
            ' class can read it. For example, 10:00 + 2:00 - 11:00 + 0:00 gives "1:00", while 8:00
            ' + 0:00 - 9:00 + 0:00 gives "-1:00" and sets "$100" to "rojo".
            Saldoa = Htrat + Htratat - Horatrat + Horabont
            Campo.Valor = (Saldoa.Days * 24 + Saldoa.Hours).ToString & ":" & Math.Abs(Saldoa.Minutes).ToString.PadLeft(2, "0"c)
            If Saldoa < HoraCero Then Campo.Valor = "-" & Math.Abs(Saldoa.Days * 24 + Saldoa.Hours).ToString & ":" & Math.Abs(Saldoa.Minutes).ToString.PadLeft(2, "0"c)
            parámetros.Add(Campo)
            Campo = New ParametroXHTML
            Campo.Codigo = "$100"
            Campo.Valor = ""
            If Saldoa < HoraCero Then Campo.Valor = "rojo"
            parámetros.Add(Campo)
            Campo = New ParametroXHTML
            Campo.Codigo = "$006"
            ' This value is always shown with a leading minus, except when it is exactly zero,
            ' where it shows as "0:00".
            Campo.Valor = "-" & Math.Abs(Horainct.Days * 24 + Horainct.Hours).ToString & ":" & Math.Abs(Horainct.Minutes).ToString.PadLeft(2, "0"c)
            If Horainct = HoraCero Then Campo.Valor = (Horainct.Days * 24 + Horainct.Hours).ToString & ":" & Math.Abs(Horainct.Minutes).ToString.PadLeft(2, "0"c)
            parámetros.Add(Campo)
            Campo = New ParametroXHTML
            Campo.Codigo = "$007"
            Campo.Valor = (Htratat.Days * 24 + Htratat.Hours).ToString & ":" & Htratat.Minutes.ToString.PadLeft(2, "0"c)
            parámetros.Add(Campo)
            Campo = New ParametroXHTML
            Campo.Codigo = "$009"
            ' Only absolute values are used here, so a negative total prints the same as its
            ' positive counterpart.
            Campo.Valor = Math.Abs(Horascursot.Days * 24 + Horascursot.Hours).ToString & ":" & Math.Abs(Horascursot.Minutes).ToString.PadLeft(2, "0"c)
            parámetros.Add(Campo)
            Campo = New ParametroXHTML
            Campo.Codigo = "$010"
            Campo.Valor = (Horainasist.Days * 24 + Horainasist.Hours).ToString & ":" & Math.Abs(Horainasist.Minutes).ToString.PadLeft(2, "0"c)
            If Horainasist < HoraCero Then Campo.Valor = "-" & Math.Abs(Horainasist.Days * 24 + Horainasist.Hours).ToString & ":" & Math.Abs(Horainasist.Minutes).ToString.PadLeft(2, "0"c)
            parámetros.Add(Campo)
            ' Exceptions are rethrown with a bare Throw, which keeps their original stack trace.
            AñadeBloque(BloquesPlantilla, "DATOSTOT", parámetros, 11)
        Catch excepcion As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' When no context is passed, a new connection is opened and then disposed in Finally. A
    ''' context supplied by the caller is left open.
    ''' </summary>
    Public Shared Sub GeneraRegistroCorreoExcepcion(ByVal bd As parlamentoEntities, ByVal ex As Exception, ByVal Rutina As String)
        Dim ConexionPropia As Boolean = bd Is Nothing
        Try
            If bd Is Nothing Then bd = bdParlamento.Utilidades.NuevaConexion(bdParlamento.Utilidades.ObtieneCBD(""), NivelLogs.NINGUNO, "", "")
            Dim Cuerpo As String = "Usuario: " & bdParlamento.Utilidades.Usuario & vbCrLf
            Dim Pila As String = "Tipo excepción: " & ex.ToString & vbCrLf
            Dim excepcion As Exception = ex
            ' Walks the InnerException chain so the body carries the stack trace of every nested
            ' exception, starting with the outermost.
            Do
                Pila &= excepcion.StackTrace & vbCrLf
                excepcion = excepcion.InnerException
            Loop Until IsNothing(excepcion)
            If Pila <> "" Then Cuerpo &= vbCrLf & "StackTrace: " & Pila
            ' First throws if no account has this code, so the mail record is never written
            ' without that account row.
            Dim cuenta = bd.CUENTASCORREO.Where(Function(c) c.CODIGO = "JALBEREN").First
            GeneraRegistroCorreo(bd, "Mensaje Automático. Error en " & Rutina, Cuerpo, cuenta, "avisos@soporte.example")
        Catch ex2 As Exception
            Throw ex2
        Finally
            If ConexionPropia AndAlso bd IsNot Nothing Then bd.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Inserts one CORREOS row for the given account, copying its sender into both the sender and
    ''' reply-to fields, and commits it at once with SaveChanges.
    ''' </summary>
    Friend Shared Sub GeneraRegistroCorreo(ByVal bd As parlamentoEntities, ByVal Asunto As String, ByVal Cuerpo As String, ByVal cuenta As CUENTASCORREO, ByVal Destinatario As String)
        Try
            Dim Recurso As String = ""
            Dim Correo As CORREOS

            ' The creation time comes from bdParlamento.Utilidades.AhoraOracle, using the same
            ' context.
            Correo = New CORREOS With {.ASUNTO = Asunto, .CUERPO = Cuerpo, .DESTINATARIO = Destinatario, .DIRECCIONRESPUESTA = cuenta.REMITENTE,
                .FECHACREACION = bdParlamento.Utilidades.AhoraOracle(bd), .IDCUENTA = cuenta.IDCUENTA, .REMITENTE = cuenta.REMITENTE}
            bd.CORREOS.AddObject(Correo)
            bd.SaveChanges()
        Catch ex As Exception
            Debug.Write(ex.Message)
            ' The message is written to debug output and then rethrown, so the caller still sees
            ' the failure.
            Throw
        End Try
    End Sub
End Class
