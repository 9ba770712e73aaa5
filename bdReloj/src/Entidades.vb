' Rows of a clock's own database (one database "controlhorario" per clock), with the members the
' program reads and writes (Comun.RelojPersonas/Comun.RelojTarjetasIncidencias, ucReloj). Navigation properties are Overridable for
' lazy loading.
' They sit in a module: bdReloj.personas etc. still name them, while in files importing both bdReloj and
' bdParlamento a bare PERSONAS/TARJETAS/CUENTASCORREO finds bdParlamento's types (a namespace's type wins over a module member).
Public Module Entidades

Public Class personas
    Public Property Id As Integer
    Public Property NumeroPersonal As String
    Public Property DocumentoIdentidad As String
    Public Property Nombre As String
    Public Property Apellidos As String
    Public Property FechaBaja As Date?
    Public Property PermisoReloj As String
    Public Overridable Property tarjetas As ICollection(Of tarjetas) = New HashSet(Of tarjetas)
    Public Overridable Property picadas As ICollection(Of picadas) = New HashSet(Of picadas)
End Class

''' <summary>A card; master cards (EsMaestra) belong to no person.</summary>
Public Class tarjetas
    Public Property Id As Integer
    Public Property NumeroTarjeta As String
    Public Property FechaAlta As Date?
    Public Property FechaBaja As Date?
    Public Property EsMaestra As Boolean
    Public Property IdPersona As Integer?
    Public Overridable Property personas As personas
    Public Overridable Property picadas As ICollection(Of picadas) = New HashSet(Of picadas)
End Class

''' <summary>A punch made on the clock.</summary>
Public Class picadas
    Public Property Id As Integer
    Public Property Hora As Date
    Public Property IdPersona As Integer?
    Public Property IdTarjeta As Integer?
    Public Overridable Property personas As personas
    Public Overridable Property tarjetas As tarjetas
End Class

Public Class incidencias
    Public Property Id As Integer
    Public Property Codigo As String
    Public Property Descripcion As String
End Class

Public Class acciones
    Public Property Id As Integer
End Class

''' <summary>A mail account of the clock; PasswordEnc holds the password as norbeno.crypt.FEncS encrypts it.</summary>
Public Class cuentascorreo
    Public Property Id As Integer
    Public Property PasswordEnc As String
End Class

''' <summary>Rows of the set "enumeraciones" (named apart from bdParlamento.ENUMERACIONES: VB ignores case).</summary>
Public Class enumeracion
    Public Property Id As Integer
End Class

End Module
