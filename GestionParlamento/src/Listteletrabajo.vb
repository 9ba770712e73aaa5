''' <summary>
''' Wraps a list of teletrabajoalm records; tele stays Nothing until a list is assigned.
''' </summary>
Class Listteletrabajo
    Public Property tele As List(Of teletrabajoalm)
End Class
