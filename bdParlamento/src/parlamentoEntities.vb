' Extends the partial parlamentoEntities class with four Friend properties, each a plain get/set
' over its own private field, holding an application name, a connection id, an IP string and a
' NivelLogs log level.
Partial Public Class parlamentoEntities

    Private _Aplicacion As String
    Friend Property Aplicacion() As String
        Get
            Return _Aplicacion
        End Get
        Set
            _Aplicacion = Value
        End Set
    End Property
    ''' <summary>
    ''' Until it is set, idConexion reads 0, the string properties read Nothing, and NivelLog reads
    ''' the NivelLogs value whose number is zero.
    ''' </summary>
    Private _idConexion As Integer
    Friend Property idConexion() As Integer
        Get
            Return _idConexion
        End Get
        Set
            _idConexion = Value
        End Set
    End Property
    Private _ip As String
    Friend Property ip() As String
        Get
            Return _ip
        End Get
        Set
            _ip = Value
        End Set
    End Property
    Private _NivelLog As NivelLogs
    Friend Property NivelLog() As NivelLogs
        Get
            Return _NivelLog
        End Get
        Set
            _NivelLog = Value
        End Set
    End Property

End Class
