''' <summary>Codes of the templates (PLANTILLAS.CODIGO) the program looks up by name.</summary>
Public Class cPLANTILLAS
    Public Const TRANSPARENCIAWEB As String = "TRAWEB"
    Public Const TRANSPARENCIAWEBSE As String = "TRAWEBSE"
End Class

''' <summary>Codes of enumerations (ENUMERACIONES.CODIGO) the program looks up by name.</summary>
Public Class cENUMERACIONES
    ''' <summary>Payroll types.</summary>
    Public Class TIPONOM
        Public Const Nomina As String = "TIPONOM.N"
    End Class
End Class
