' Holds one PERSONAS record with its idPersona and lists of related MATERNIDADES,
' PERMISOSSINRETRIBUCION and REDUCCIONDEJORNADA records.
Imports bd = bdParlamento
Public Class PersonaMatRedPer
    Public Property idPersona As Integer
    Public Property PERSONA As bd.PERSONAS
    ''' <summary>
    ''' The lists start as Nothing until assigned.
    ''' </summary>
    Public Property MATERNIDADES As List(Of bd.MATERNIDADES)
    Public Property PERMISOSSINRETRIBUCION As List(Of bd.PERMISOSSINRETRIBUCION)
    Public Property REDUCCIONJORNADA As List(Of bd.REDUCCIONDEJORNADA)
End Class
