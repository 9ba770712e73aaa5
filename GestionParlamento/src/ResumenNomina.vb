''' <summary>
''' One section of the payroll summary report (Informes.ResumenNomina): its persons (Cabeceras) and the
''' totals per budget line (Totales). Mostrar/MasdeUnResumen tell the layout which sections to print.
''' </summary>
Public Class ResumenNomina
    Public Property Descripcion As String
    Public Property Mostrar As Boolean
    Public Property MasdeUnResumen As Boolean
    Public Property AplicacionPresupuestariaPagEsp As String
    Public Property Cabeceras As New List(Of ResumenNominaCabecera)
    Public Property Totales As New List(Of TotalPorAplicacionPresupuestaria)
End Class

''' <summary>A person's row of the payroll summary (ordinary, liquidation or in-kind payment summary).</summary>
Public Class ResumenNominaCabecera
    Public Property NiF As String
    Public Property Nombre As String
    Public Property Puesto As String
    Public Property Trienios As String
    Public Property PorIrpf As String
    Public Property ImpIrpf As Double
    Public Property Total As Double
    Public Property TotalDeducciones As Double
    Public Property OtrasDeducciones As Double
    Public Property TotalLiquido As Double
    Public Property SegSoc As Double
    Public Property Prestamo As Double
    Public Property NumeroDiputados As Integer
    Public Property PerteneceAMesa As Boolean
    Public Property BasePagEsp As Double
    Public Property TipoPagEsp As Double
    Public Property ICPagEsp As Double
    Public Property GasICPagEsp As Double
    Public Property LiqPagEsp As Double
    Public Property SegVidPagEsp As Double
    Public Property Conceptos As New List(Of ResumenNominaLineas)
End Class

''' <summary>The data source type named by the xrResumenNomina designer (its bindings are by name only).</summary>
Public Class ResumenLiquidacion
End Class
