' Declares part of the Nominas class, adding only its IVentanaProgreso implementation, and
' TramConAdiSol, a plain holder of fifteen Double properties in three sets of five. No code here
' computes or checks them, and an unset property stays at 0.
Imports zendaVex
Imports System.Windows

Imports bd = bdParlamento


Imports System.Linq.Expressions

Imports System.Data.Entity


Imports gtsParlamento

Imports DevExpress.Xpf

Namespace Calculos

    Partial Public Class Nominas
        Implements IVentanaProgreso

    End Class

    ''' <summary>
    ''' Each set holds a Base value and two Por/Imp pairs, one for Emp and one for Tra. Nothing
    ''' links a Por value to its Imp value, so changing one leaves the other as it was.
    ''' </summary>
    Public Class TramConAdiSol

        Public Property BasePritra As Double
        Public Property PorEmpPritra As Double
        Public Property ImpEmpPritra As Double
        Public Property PorTraPritra As Double
        Public Property ImpTraPritra As Double

        Public Property BaseSegtra As Double
        Public Property PorEmpSegtra As Double
        Public Property ImpEmpSegtra As Double
        Public Property PorTraSegtra As Double
        Public Property ImpTraSegtra As Double

        Public Property BaseTertra As Double
        Public Property PorEmpTertra As Double
        Public Property ImpEmpTertra As Double
        Public Property PorTraTertra As Double
        Public Property ImpTraTertra As Double


    End Class
End Namespace
