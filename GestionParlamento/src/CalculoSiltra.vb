''' <summary>One worker of a SILTRA calculation response compared with the database (ucLecturaFicherosSiltra).</summary>
Public Class CalculoSiltra
    Public Property IDPERSONA As Integer
    Public Property NOMBRECOMPLETO As String
    Public Property NAFM As String
    Public Property NIF As String
    Public Property PERIODOS As List(Of CalculoSiltraPeriodo)
End Class

''' <summary>One contribution period of a worker, with its bands.</summary>
Public Class CalculoSiltraPeriodo
    Public Property DIAS As Integer
    Public Property FECHAINICIO As Date
    Public Property FECHAFIN As Date
    Public Property TRAMOS As List(Of CalculoSiltraTramo)
End Class

''' <summary>One band (TIPOSTRAMOS code) of a period: amounts in euros, rates in percent, mismatches in INCIDENCIAS.</summary>
Public Class CalculoSiltraTramo
    Public Property CODIGO As String
    Public Property DESCRIPCION As String
    Public Property INCIDENCIAS As String
    Public Property IMPORTEBASE As Double
    Public Property IMPORTEEMPRESA As Double
    Public Property IMPORTETRABAJADOR As Double
    Public Property PORCENTAJEEMPRESA As Double
    Public Property PORCENTAJETRABAJADOR As Double
End Class

''' <summary>One line of a CRA file (ucGenerarFicheroSILTRA.FicheroCRA): pay-concept type, its text, exempt flag, amount.</summary>
Public Class DatosFicherosCra
    Public Property TipoTramoCra As String
    Public Property DescripcionTramoCra As String
    Public Property ExentoSioNo As String
    Public Property ImporteTramoCra As Double
End Class

''' <summary>Predicates over SILTRA periods (the bases file sums only the periods they accept).</summary>
Public Module dto
    ''' <summary>
    ''' Inferred: a regular period of the month is one that starts in the year and month of its payslip
    ''' (periods carried from earlier months, e.g. regularisations, are left out).
    ''' </summary>
    Public Function EsAltaRegularMes(p As bdParlamento.PERIODOSSILTRA) As Boolean
        Return p.FECHAINICIO.HasValue AndAlso p.NOMINATRABAJADORCABECERA IsNot Nothing AndAlso
            p.FECHAINICIO.Value.Year = p.NOMINATRABAJADORCABECERA.AÑONOMINA.GetValueOrDefault AndAlso p.FECHAINICIO.Value.Month = p.NOMINATRABAJADORCABECERA.MESNOMINA.GetValueOrDefault
    End Function
End Module
