''' <summary>
''' Plain data holder with auto-implemented properties and no logic, so every string starts as
''' Nothing and every Double as 0 until a caller sets it.
''' </summary>
Public Class ConceptoRetencion
    Public Property DatosBeneficiario As String
    Public Property Concepto As String
    Public Property ConceptoFichero As String
    Public Property Clave As String
    Public Property Banco As String
    Public Property Cantidad As Double
    ''' <summary>
    ''' Fecha is text, so any date format is kept exactly as given and is never parsed or compared
    ''' as a date here.
    ''' </summary>
    Public Property Fecha As String
End Class
Public Class PersonaServicioEspecial
    Public Property NombreApellidos As String
    Public Property DNI As String
    Public Property HaberRegulador As Double
    Public Property CuotaFuncionario As Double
    Public Property PeriodoIngresado As String
    ''' <summary>
    ''' TotalPersonas is a Double, and nothing ties it to a count of actual instances.
    ''' </summary>
    Public Property TotalPersonas As Double
    ''' <summary>
    ''' TotalAIngresar is stored as given and is not computed from HaberRegulador or
    ''' CuotaFuncionario.
    ''' </summary>
    Public Property TotalAIngresar As Double
End Class
Public Class PersonaMugeju
    Public Property NombreApellidos As String
    Public Property DNI As String
    Public Property CuotaMugeju As Double
    Public Property PeriodoIngresado As String
    Public Property TotalPersonas As Double
    Public Property TotalAIngresar As Double
End Class
Public Class PersonaIsfas
    Public Property NombreApellidos As String
    Public Property DNI As String
    Public Property CuotaIsfas As Double
    Public Property PeriodoIngresado As String
    Public Property TotalPersonas As Double
    Public Property TotalAIngresar As Double
End Class
Public Class PersonaDerechoPasivo
    Public Property NombreApellidos As String
    Public Property DNI As String
    Public Property Retencion As Double
    Public Property PeriodoIngresado As String
    ''' <summary>
    ''' Cantidad is a String, unlike the Double Retencion, so it needs converting before any
    ''' arithmetic.
    ''' </summary>
    Public Property Cantidad As String
    Public Property TotalPersonas As Double
    Public Property TotalAIngresar As Double
End Class
Public Class Liquidaciones
    Public Property CuentaCotizacion As String
    Public Property Importe As Double
    Public Property TipoLiquidacion As String
End Class
Public Class PersonaConSindicatos
    Public Property NombreApellidos As String
    Public Property DNI As String
    Public Property Importe As Double
    Public Property NombreSindicato As String
End Class
Public Class PersonaConAporPartido
    Public Property NombreApellidos As String
    Public Property DNI As String
    Public Property Importe As Double
    Public Property NombrePartido As String
    ''' <summary>
    ''' IbanPartido is free text, and no length or checksum check happens here.
    ''' </summary>
    Public Property IbanPartido As String
    Public Property Fecha As String
    Public Property DireccionPartido As String
    Public Property CpoPoblacion As String
    Public Property DesNomina As String
End Class
