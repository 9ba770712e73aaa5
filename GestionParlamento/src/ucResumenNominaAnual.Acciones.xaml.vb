Partial Public Class ucResumenNominaAnual

    ''' <summary>
    ''' The ids of the two actions EstableceDataContext lists (1 and 2), named as EjecutarAccion's Case
    ''' names them; both generate the RC workbook.
    ''' </summary>
    Friend Enum accionBase
        Imprimir = 1
        Exportar = 2
    End Enum

End Class
