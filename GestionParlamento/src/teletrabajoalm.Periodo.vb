''' <summary>
''' Record of two integer identifiers, a name, start and end dates and a type, all filled by the
''' constructor.
''' </summary>
Class teletrabajoalm
    ''' <summary>
    ''' Stores each argument unchanged, with no check that fechafin falls after fechainicio.
    ''' </summary>
    Public Sub New(id As Integer, idtrab As Integer, nombre As String, fechainicio As Date, fechafin As Date, tipo As String)
        Me.Id = id
        Me.Idtrab = idtrab
        Me.Nombre = nombre
        Me.Fechainicio = fechainicio
        Me.Fechafin = fechafin
        Me.Tipo = tipo
    End Sub

    Public Property Id As Integer
    Public Property Idtrab As Integer
    Public Property Nombre As String
    Public Property Fechainicio As Date
    Public Property Fechafin As Date
    Public Property Tipo As String

End Class
