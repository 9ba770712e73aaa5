''' <summary>
''' The program's Utilidades: bdParlamento.Utilidades (inherited, so Utilidades.NuevaConexion, .dsc ... work
''' unqualified in files that import both bdParlamento and norbeno, whose classes Utilidades would clash)
''' and the connection to a clock's database that Comun.RelojTarjetasIncidencias calls as Utilidades.Conectar.
''' </summary>
Public Class Utilidades
    Inherits bdParlamento.Utilidades

    Public Shared Function Conectar(IP As String, BaseDatos As String, Usuario As String, Contraseña As String, Puerto As Integer) As bdReloj.controlhorarioEntities
        Return bdReloj.Utilidades.Conectar(IP, BaseDatos, Usuario, Contraseña, Puerto)
    End Function

End Class
