''' <summary>
''' Plain data holders with no logic: one class carries a single payroll line with its
''' AplicacionPresupuestaria, concept name, Importe, ImporteDeduccion and Mutua; the other holds
''' totals keyed by AplicacionPresupuestaria.
''' </summary>
Public Class ResumenNominaLineas
    Property AplicacionPresupuestaria As String
    Property NombreConcepto() As String
    Property Importe() As Double
    Property ImporteDeduccion() As Double
    Property Mutua() As String
End Class

''' <summary>
''' Only auto-implemented Double properties, all starting at zero; nothing here computes Deducciones
''' or Liquido from the other totals, so callers must fill them.
''' </summary>
Public Class TotalPorAplicacionPresupuestaria
    Property AplicacionPresupuestaria As String
    Property Nombre() As String
    Property Integros() As Double
    Property IntegrosDeducciones() As Double
    Property Irpf() As Double
    Property SegSoc() As Double
    Property Muface() As Double
    Property Isfas() As Double
    Property Mugenju() As Double

    Property DerPas() As Double
    Property PatrimoHuerfano() As Double
    Property HuerfanoEjercitoTierra() As Double

    Property Desempleo() As Double
    Property FormacionProfesional() As Double
    Property Prestamos() As Double
    Property ODeducciones() As Double

    Property Deducciones() As Double
    Property Liquido() As Double
End Class
