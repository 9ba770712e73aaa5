' Holds one payslip's worth of mail-merge values as a flat set of read/write String properties,
' with no logic of its own. Header data comes first, then fourteen numbered slots in each of
' several parallel line groups, then totals and contribution rows stored as triplets. Because
' every value is text, nothing here parses, checks or adds up numbers. Whatever fills an instance
' must format amounts and keep totals consistent with the lines.
Namespace CombinacionCorrespondencia
''' <summary>
''' Only auto-implemented properties and the implicit parameterless constructor, so every property
''' starts as Nothing until it is assigned.
''' </summary>
Public Class CombinacionCorrespondenciaNominas
    ''' <summary>
    ''' Header values for the document, stored exactly as given, with no trimming or validation.
    ''' </summary>
    Public Property empresa As String
    Public Property nombre As String
    Public Property numeroOrden As String
    Public Property domicilioDeLaEmpresa As String
    Public Property categoria As String
    Public Property antiguedad As String
    Public Property numeroAfiliacionSeguridadSocial As String
    Public Property localidad As String
    Public Property numeroInscripcionSeguridadSocial As String
    Public Property periodoDeLiquidacion As String
    Public Property totalDias As String
    ''' <summary>
    ''' Each numbered group (clave, concepto, unidades, precios, devengos, retenciones) has exactly
    ''' fourteen slots, so at most fourteen lines fit. A fifteenth line would need a new property in
    ''' every group. Unused slots stay Nothing unless the caller sets them.
    ''' </summary>
    Public Property clave1 As String
    Public Property clave2 As String
    Public Property clave3 As String
    Public Property clave4 As String
    Public Property clave5 As String
    Public Property clave6 As String
    Public Property clave7 As String
    Public Property clave8 As String
    Public Property clave9 As String
    Public Property clave10 As String
    Public Property clave11 As String
    Public Property clave12 As String
    Public Property clave13 As String
    Public Property clave14 As String
    Public Property concepto1 As String
    Public Property concepto2 As String
    Public Property concepto3 As String
    Public Property concepto4 As String
    Public Property concepto5 As String
    Public Property concepto6 As String
    Public Property concepto7 As String
    Public Property concepto8 As String
    Public Property concepto9 As String
    Public Property concepto10 As String
    Public Property concepto11 As String
    Public Property concepto12 As String
    Public Property concepto13 As String
    Public Property concepto14 As String
    Public Property unidades1 As String
    Public Property unidades2 As String
    Public Property unidades3 As String
    Public Property unidades4 As String
    Public Property unidades5 As String
    Public Property unidades6 As String
    Public Property unidades7 As String
    Public Property unidades8 As String
    Public Property unidades9 As String
    Public Property unidades10 As String
    Public Property unidades11 As String
    Public Property unidades12 As String
    Public Property unidades13 As String
    Public Property unidades14 As String
    Public Property precios1 As String
    Public Property precios2 As String
    Public Property precios3 As String
    Public Property precios4 As String
    Public Property precios5 As String
    Public Property precios6 As String
    Public Property precios7 As String
    Public Property precios8 As String
    Public Property precios9 As String
    Public Property precios10 As String
    Public Property precios11 As String
    Public Property precios12 As String
    Public Property precios13 As String
    Public Property precios14 As String
    ''' <summary>
    ''' devengos and retenciones are kept apart from each other and from the totals below, so an
    ''' entry can be left blank in one group and filled in the other.
    ''' </summary>
    Public Property devengos1 As String
    Public Property devengos2 As String
    Public Property devengos3 As String
    Public Property devengos4 As String
    Public Property devengos5 As String
    Public Property devengos6 As String
    Public Property devengos7 As String
    Public Property devengos8 As String
    Public Property devengos9 As String
    Public Property devengos10 As String
    Public Property devengos11 As String
    Public Property devengos12 As String
    Public Property devengos13 As String
    Public Property devengos14 As String
    Public Property retenciones1 As String
    Public Property retenciones2 As String
    Public Property retenciones3 As String
    Public Property retenciones4 As String
    Public Property retenciones5 As String
    Public Property retenciones6 As String
    Public Property retenciones7 As String
    Public Property retenciones8 As String
    Public Property retenciones9 As String
    Public Property retenciones10 As String
    Public Property retenciones11 As String
    Public Property retenciones12 As String
    Public Property retenciones13 As String
    Public Property retenciones14 As String
    ''' <summary>
    ''' These totals are independent properties, not sums computed from the fourteen numbered slots.
    ''' Changing a line value does not update them.
    ''' </summary>
    Public Property totalDevengos As String
    Public Property totalRetenciones As String
    Public Property remuneracionTotal As String
    Public Property prorrataPagasExtras As String
    Public Property baseAccidentes As String
    ''' <summary>
    ''' Rows from here to IRPF follow an Importes/Porcentaje/Aportacion pattern, three separate
    ''' strings per row. No relation between them, such as aportacion equalling importe times
    ''' porcentaje, is enforced.
    ''' </summary>
    Public Property contingenciasGeneralesImportes As String
    Public Property contingenciasGeneralesPorcentaje As String
    Public Property contingenciaGeneralesAportacion As String
    Public Property horasExtrasImportes As String
    Public Property horasExtrasPorcentaje As String
    Public Property horasExtrasAportacion As String
    Public Property horasExtrasEstrucImportes As String
    Public Property horasExtrasEstrucPorcentaje As String
    Public Property horasExtrasEstrucAportacion As String
    Public Property DesempleoImportes As String
    Public Property DesempleoPorcentaje As String
    Public Property DesempleoAportacion As String
    Public Property IRPFimportes As String
    Public Property IRPFporcentaje As String
    Public Property IRPFaportacion As String
    ''' <summary>
    ''' Payment and remarks values sit between the two contribution blocks and have no link to the
    ''' amounts around them.
    ''' </summary>
    Public Property grupo As String
    Public Property liquidoAPercibir As String
    Public Property formaDePago As String
    Public Property observaciones As String
    Public Property importeRemuneracionMensual As String
    Public Property importeProrrataPagasExtras As String
    ''' <summary>
    ''' This block uses a Base/Tipo/Aportacion pattern instead of Importes/Porcentaje/Aportacion, so
    ''' a caller filling both blocks must use each block's own suffixes.
    ''' </summary>
    Public Property totalBase As String
    Public Property totalTipo As String
    Public Property totalAportacionEmpresa As String
    Public Property reduccion As String
    Public Property ATyEPBase As String
    Public Property ATyEPTipo As String
    Public Property ATyEPAportacion As String
    Public Property contingenciasProfesionalesDesempleoBase As String
    Public Property contingenciasProfesionalesDesempleoTipo As String
    Public Property contingenciasProfesionalesDesempleoAportacion As String
    Public Property formacionProfesionalBase As String
    Public Property formacionProfesionalTipo As String
    Public Property formacionProfesionalAportacion As String
    Public Property fondoGarantiaSalarialBase As String
    Public Property fondoGarantiaSalarialTipo As String
    Public Property fondoGarantiaSalarialAportacion As String
    Public Property cotizacionAdicionalHorasExtrasBase As String
    Public Property cotizacionAdicionalHorasExtrasTipo As String
    Public Property cotizacionAdicionalHorasExtrasAportacion As String
    ''' <summary>
    ''' The closing totals are plain strings like the rest. Any agreement with the figures above
    ''' depends entirely on the code that assigns them.
    ''' </summary>
    Public Property baseSujetaARetencionIRPF As String
    Public Property sumaTotal As String
    Public Property totalDeTotales As String
End Class
End Namespace
