' Opens application screens in zendaVex hosts and logs their unhandled errors, then defines WPF
' value converters. Each opener hands the host Comun.Diseño for saving grid layouts and one of the
' ErrorNoControlado handlers. Each handler passes the exception and the failing screen's type name
' to GeneraRegistroCorreoExcepcion, which builds the message text and stores it as a CORREOS row
' through GeneraRegistroCorreo. The converters turn bound values into text, flags or images.
' ConvertBack returns its value unchanged in each of them except ImagenConverter, which returns
' the image's bytes.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media.Imaging
Imports zendaVex
Imports DevExpress.Xpf.Grid
Imports bdParlamento
Imports DevExpress.XtraReports.Parameters
Imports System.Data.SqlClient
Imports GestionParlamento.Auditoria
Imports Oracle.ManagedDataAccess.Client
Imports System.IO
Imports System.Runtime.CompilerServices
Imports norbeno.Datos
Imports bdReloj
Imports DevExpress.Xpf.Spreadsheet

Partial Public Class Comun

    ''' <summary>
    ''' Opens uc as a tab in the main window's document group (dwi, typed by IVentanaInicio).
    ''' Layouts are kept through Comun.Diseño and unhandled errors go to ErrorNoControladoAp.
    ''' </summary>
    Friend Shared Sub AbrirAP(ByVal uc As zendaVex.tsUserControl)
        uc.AbreAplicacionEnPestaña(dwi.grupodoc,,, New zendaVex.tsUserControl.Diseño(AddressOf Comun.Diseño),
                                        New zendaVex.tsUserControl.ErrorNoControlado(AddressOf ErrorNoControladoAp))
    End Sub
    ''' <summary>
    ''' Header-and-lines screen: forwards its arguments to zendaVex.ApCabLin.AbrirUcCL, adding the
    ''' layout delegate and ErrorNoControladoApCL as the error handler.
    ''' </summary>
    Friend Shared Sub AbrirUcCL(Aplicacion As zendaVex.IApCabLin, DocumentGroup As DevExpress.Xpf.Docking.DocumentGroup,
                                TagsApARefrescar() As String,
                                dcfg As norbeno.Datos.DatosConfiguracionCliente, dcn As norbeno.Datos.DatosConexionCliente, NumeroBD As Integer,
                                dsc As norbeno.Datos.DatosSesionCliente, OtrosParametros As String, ValorCampoIndice As Object, Optional SoloUnNuevo As Boolean = True)
        zendaVex.ApCabLin.AbrirUcCL(Aplicacion, DocumentGroup, TagsApARefrescar, dcfg, dcn, NumeroBD, dsc, OtrosParametros, ValorCampoIndice, SoloUnNuevo,,, New zendaVex.ApCabLin.Diseño(AddressOf Comun.Diseño), New zendaVex.ApCabLin.ErrorNoControlado(AddressOf Comun.ErrorNoControladoApCL))
    End Sub

    ''' <summary>
    ''' Lines-only screen without a database number: calls the overload below with NumeroBD 0.
    ''' </summary>
    Friend Shared Sub AbrirUcL(ByVal uc As zendaVex.IApLineas, ByVal DocumentGroup As DevExpress.Xpf.Docking.DocumentGroup,
                                         ByVal dcfg As DatosConfiguracionCliente, ByVal dcn As DatosConexionCliente, ByVal dsc As DatosSesionCliente, ByVal OtrosParametros As String,
                                         Optional ByVal EditarEnDobleClick As Boolean = True, Optional ByVal FuncionAyuda As ApCabLin.Ayuda = Nothing, Optional ByVal FuncionDiseño As ApCabLin.Diseño = Nothing)
        AbrirUcL(uc, DocumentGroup, dcfg, dcn, 0, dsc, OtrosParametros, EditarEnDobleClick, FuncionAyuda, FuncionDiseño)
    End Sub
    ''' <summary>
    ''' Forwards to zendaVex.ApLineas.AbrirUcL with Comun.Diseño as the layout delegate and
    ''' ErrorNoControladoApL as the error handler.
    ''' </summary>
    Friend Shared Sub AbrirUcL(ByVal uc As zendaVex.IApLineas, ByVal DocumentGroup As DevExpress.Xpf.Docking.DocumentGroup,
                                         ByVal dcfg As DatosConfiguracionCliente, ByVal dcn As DatosConexionCliente, ByVal NumeroBD As Integer, ByVal dsc As DatosSesionCliente, ByVal OtrosParametros As String,
                                         Optional ByVal EditarEnDobleClick As Boolean = True, Optional ByVal FuncionAyuda As ApCabLin.Ayuda = Nothing, Optional ByVal FuncionDiseño As ApCabLin.Diseño = Nothing)
        zendaVex.ApLineas.AbrirUcL(uc, DocumentGroup, dcfg, dcn, dsc, OtrosParametros, EditarEnDobleClick,,
        New zendaVex.ApCabLin.Diseño(AddressOf Comun.Diseño),
        New zendaVex.ApLineas.ErrorNoControlado(AddressOf Comun.ErrorNoControladoApL))
    End Sub


    ''' <summary>
    ''' Error handler for header-and-lines screens: reports the exception under the full type name
    ''' of the hosted user control. It passes Nothing so that GeneraRegistroCorreoExcepcion opens,
    ''' and later disposes, a connection of its own.
    ''' </summary>
    Private Shared Sub ErrorNoControladoApCL(Aplicacion As zendaVex.ApCabLin, ex As Exception)
        GeneraRegistroCorreoExcepcion(Nothing, ex, Aplicacion.uc.GetType.ToString)
    End Sub
    ''' <summary>
    ''' Same as above for lines-only screens.
    ''' </summary>
    Friend Shared Sub ErrorNoControladoApL(Aplicacion As zendaVex.ApLineas, ex As Exception)
        GeneraRegistroCorreoExcepcion(Nothing, ex, Aplicacion.uc.GetType.ToString)
    End Sub

    ''' <summary>
    ''' For plain tsUserControl screens the control is itself the screen, so its own type names the
    ''' routine.
    ''' </summary>
    Friend Shared Sub ErrorNoControladoAp(Aplicacion As zendaVex.tsUserControl, ex As Exception)
        GeneraRegistroCorreoExcepcion(Nothing, ex, Aplicacion.GetType.ToString)
    End Sub


    ''' <summary>
    ''' Records an exception as an outgoing error mail row. bd may be Nothing; then a connection is
    ''' opened here and disposed in Finally, while a caller's connection is left open. A failure
    ''' while building or saving the row is shown by MuestraErrorCorreoExcepcion rather than thrown,
    ''' so an error handler calling this does not fail in turn.
    ''' </summary>
    Public Shared Sub GeneraRegistroCorreoExcepcion(bd As parlamentoEntities, ex As Exception, Rutina As String)
        Dim ConexionPropia As Boolean = bd Is Nothing
        Try

            Dim body As String
            If IsNothing(bd) Then bd = bdParlamento.Utilidades.NuevaConexion(bdParlamento.Utilidades.ObtieneCBD, NivelLogs.LogAplicaciones)
            body = "Usuario: " & bdParlamento.Utilidades.Usuario & vbCrLf
            ' ex.ToString already carries the type, message and inner exceptions. The loop below
            ' then appends each stack trace down the InnerException chain, outermost first; for
            ' example, a wrapper exception and its cause give two traces.
            Dim StackTrace As String = "Tipo excepción: " & ex.ToString & vbCrLf
            Dim ex2 As Exception = ex
            Do
                StackTrace &= ex2.StackTrace & vbCrLf
                ex2 = ex2.InnerException
            Loop While Not IsNothing(ex2)
            If StackTrace <> "" Then
                body = body & vbCrLf & "StackTrace: " & StackTrace
            End If
            ' First throws when no account has this code; the Catch below then shows that error
            ' and no row is stored.
            Dim Cuenta As CUENTASCORREO = (From c In bd.CUENTASCORREO Where c.CODIGO = "JALBEREN").First
            Dim Logo As Byte() = Nothing
            ' The subject is the fixed prefix followed by Rutina, the type name given by the error
            ' handlers.
            GeneraRegistroCorreo(bd, "Mensaje Automático. Error en " & Rutina, body, Cuenta, "soporte@correo.example")


        Catch ex2 As Exception
            MuestraErrorCorreoExcepcion(ex2)
        Finally
            ' Disposes only a connection opened here.
            If ConexionPropia AndAlso bd IsNot Nothing Then bd.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Adds one CORREOS row built from the arguments and saves it at once with bd.SaveChanges, so
    ''' any other pending changes in bd are saved with it. Sender and reply address both come from
    ''' the account, and the creation time comes from bdParlamento.Utilidades.AhoraOracle(bd).
    ''' Failures are written to debug output and rethrown to the caller.
    ''' </summary>
    Friend Shared Sub GeneraRegistroCorreo(bd As parlamentoEntities,
      Asunto As String, Cuerpo As String, cuenta As CUENTASCORREO,
      Destinatario As String)
        Try

            Dim ldr As String = ""
            Dim Correo As New bdParlamento.CORREOS With {
                .ASUNTO = Asunto,
                .CUERPO = Cuerpo,
                .DESTINATARIO = Destinatario,
                .DIRECCIONRESPUESTA = cuenta.REMITENTE,
                .FECHACREACION = bdParlamento.Utilidades.AhoraOracle(bd),
                .IDCUENTA = cuenta.IDCUENTA,
                .REMITENTE = cuenta.REMITENTE
            }


            bd.CORREOS.AddObject(Correo)
            bd.SaveChanges()

        Catch ex As Exception
            System.Diagnostics.Debug.Write(ex.Message)
            Throw
        End Try
    End Sub



    ''' <summary>
    ''' Deletes the FICHEROSCONFIGURACION row with this id on a connection of its own; Diseño calls
    ''' it for the Eliminar operation. First throws if the row no longer exists.
    ''' </summary>
    Private Shared Sub DelegadoEliminarPlantilla(idDiseño As Integer)
        Dim bd = bdParlamento.Utilidades.NuevaConexion(bdParlamento.Utilidades.ObtieneCBD(), bdParlamento.NivelLogs.LogAplicaciones)
        bd.FICHEROSCONFIGURACION.DeleteObject((From x In bd.FICHEROSCONFIGURACION Where x.IDFICHEROCONFIGURACION = idDiseño).First)
        bd.SaveChanges()
    End Sub

End Class

Namespace Convertidores
''' <summary>
''' Shows a Date as its short date text, formatted with the thread's current culture rather than the
''' culture argument.
''' </summary>
Public Class FechaHoraAFechaConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return DirectCast(value, Date).ToShortDateString
    End Function
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return value
    End Function

End Class

''' <summary>
''' True when the bound sequence has at least one item. The value must convert to IEnumerable(Of
''' Object), so a collection of value types such as List(Of Integer) fails the conversion.
''' </summary>
Public Class ExistenLineasConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim valores As IEnumerable(Of Object) = value
        Return valores.Count > 0
    End Function
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return value
    End Function

End Class
''' <summary>
''' Late-bound comparison: True when the value is below 30. For example, 29.5 gives True and 30
''' gives False.
''' </summary>
Public Class MenorCeroConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return value < 30
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return value
    End Function
End Class
''' <summary>
''' True when the value is above zero, compared with late binding.
''' </summary>
Public Class deduccionesMayorCero
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return value > 0
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return value
    End Function
End Class
''' <summary>
''' True when the value is below zero.
''' </summary>
Public Class RetribucionesMenorCero
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return value < 0
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return value
    End Function
End Class
''' <summary>
''' Compares the bound text with "00:00" as strings, not as times: the result is True when the text
''' sorts before "00:00".
''' </summary>
Public Class SALDOSEMESTREANTERIORSTRINGMenorCero
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return value < "00:00"
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return value
    End Function
End Class
''' <summary>
''' Same text comparison with "00:00" as the class above.
''' </summary>
Public Class COMPENSACIONSEMESTREANTERIORSTRINGMenorCero
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return value < "00:00"
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return value
    End Function
End Class
''' <summary>
''' Same text comparison with "00:00".
''' </summary>
Public Class SALDOSEMESTRESTRINGMenorCero
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return value < "00:00"
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return value
    End Function
End Class
''' <summary>
''' Same text comparison with "00:00".
''' </summary>
Public Class SALDOMESSTRINGMenorCero
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return value < "00:00"
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return value
    End Function
End Class
''' <summary>
''' Same text comparison with "00:00".
''' </summary>
Public Class SALDOSEMESTREHORASRECUPERABLESSTRINGMenorCero
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return value < "00:00"
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return value
    End Function
End Class
''' <summary>
''' Turns stored image bytes into a BitmapImage. OnLoad caching reads the whole stream during
''' EndInit, which lets the stream be closed right after, and Freeze makes the image usable from
''' other threads. Nothing gives Nothing, and bytes that cannot be decoded also give Nothing instead
''' of an error in the binding.
''' </summary>
Public Class ImagenConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Try
            If value Is Nothing Then Return Nothing

            Dim memoryStream1 = New MemoryStream(CType(value, Byte()))
            Dim bitmapImage = New BitmapImage()
            bitmapImage.BeginInit()
            bitmapImage.StreamSource = memoryStream1
            bitmapImage.CacheOption = BitmapCacheOption.OnLoad
            bitmapImage.EndInit()
            bitmapImage.Freeze()

            memoryStream1.Close()
            memoryStream1.Dispose()

            Return bitmapImage
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns the bytes of the MemoryStream the image was built from; ToArray still works on the
    ''' stream that Convert closed. A failure is rethrown, wrapped with the same message.
    ''' </summary>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Try
            If value Is Nothing Then Return Nothing
            Dim bitmapImage As BitmapImage = CType(value, BitmapImage)
            Dim mStream As MemoryStream = bitmapImage.StreamSource
            Return mStream.ToArray
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Function
End Class

End Namespace
