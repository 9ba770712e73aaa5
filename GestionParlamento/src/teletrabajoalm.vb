''' <summary>
''' Holds an integer id and five Boolean flags, one per weekday from lunes to viernes.
''' </summary>
Friend Class teletrabajoalm
    Public Property idteletrabajo As Integer
    Public Property lunes As Boolean
    Public Property martes As Boolean
    Public Property miercoles As Boolean
    Public Property jueves As Boolean
    Public Property viernes As Boolean
End Class
