' A flat row of whole-number counts for one person, identified by DNI, name, group and person
' type, with one column per pairing of the codes A1, A2, B, C1, C2 and E.
Namespace Capitulo1
Public Class CuadroDifTrienios
    Public Property DNI As string
    Public Property NombreApellidos As String
    Public Property Grupo As String
    Public Property TipoPersona As String
    ''' <summary>
    ''' AD columns through EEAD: 21 in all, one per pair whose second code equals or follows the
    ''' first in the order A1, A2, B, C1, C2, E.
    ''' </summary>
    Public Property A1A1AD As Integer
    Public Property A1A2AD As Integer
    Public Property A1BAD As Integer
    Public Property A1C1AD As Integer
    Public Property A1C2AD As Integer
    Public Property A1EAD As Integer
    Public Property A2A2AD As Integer
    Public Property A2BAD As Integer
    Public Property A2C1AD As Integer
    Public Property A2C2AD As Integer
    Public Property A2EAD As Integer
    Public Property BBAD As Integer
    Public Property BC1AD As Integer
    Public Property BC2AD As Integer
    Public Property BEAD As Integer
    Public Property C1C1AD As Integer
    Public Property C1C2AD As Integer
    Public Property C1EAD As Integer
    Public Property C2C2AD As Integer
    Public Property C2EAD As Integer
    Public Property EEAD As Integer
    ''' <summary>
    ''' PA columns: 16, covering only pairs of distinct codes plus EEPA, so A1A1 through C2C2 have
    ''' no PA column.
    ''' </summary>
    Public Property A1A2PA As Integer
    Public Property A1BPA As Integer
    Public Property A1C1PA As Integer
    Public Property A1C2PA As Integer
    Public Property A1EPA As Integer
    Public Property A2BPA As Integer
    Public Property A2C1PA As Integer
    Public Property A2C2PA As Integer
    Public Property A2EPA As Integer
    Public Property BC1PA As Integer
    Public Property BC2PA As Integer
    Public Property BEPA As Integer
    Public Property C1C2PA As Integer
    Public Property C1EPA As Integer
    Public Property C2EPA As Integer
    Public Property EEPA As Integer
End Class
End Namespace
