Imports System.Collections.Generic

Namespace Datos

    ''' <summary>Connection data of one database: where it is and who connects (filled from the settings).</summary>
    Public Class BBDD
        Public Property Servidor As String
        Public Property Puerto As Integer
        Public Property BaseDatos As String
        Public Property Usuario As String
        Public Property Contraseña As String
    End Class

    ''' <summary>The databases the client connects to; the program works on BasesDatos(0).</summary>
    Public Class DatosConexionCliente
        Public Property BasesDatos As New List(Of BBDD)
    End Class

    ''' <summary>The logged-in session.</summary>
    Public Class DatosSesionCliente
        Public Property idUsuario As Integer
    End Class

    ''' <summary>Client configuration handed on to the screens (no member is read by the callers).</summary>
    Public Class DatosConfiguracionCliente
    End Class

End Namespace
