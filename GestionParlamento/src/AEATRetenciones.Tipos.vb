Option Strict Off
Option Explicit On

' AEAT withholding (Modelo 145/152) schema types the xsd designer files name but do not hold.
' Their members are read by no code: each is an empty element type, as xsd writes empty complex types.
' AEATRetencionesSalida2024: the 2024 output file of the AEAT withholding program (ucPersonas, Comparativa IRPF),
' the same content as the 2023 one under its 2024 root element.

<System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class tipo_Retenciones
End Class

''' <summary>
''' AnonymousType:=True keeps XmlSerializer from naming these types in a generated schema. An
''' element read into one of them keeps none of its content, since the class has no members to fill.
''' </summary>
<System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class tipo_Error
End Class

<System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class tipo_ErrorGeneral
End Class

<System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class tipo_Discapacidad
End Class

<System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class tipo_RetenidoEntrada2023ResidenciaCeutaMelilla
End Class

<System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class tipo_RetenidoEntrada2023RdtosObtenidosCeutaMelilla
End Class

<System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class tipo_RetenidoEntrada2023PagoPrestamosVivienda
End Class

<System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class tipo_RetenidoEntrada2023SituacionFamiliarSituacion1
End Class

<System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class tipo_RetenidoEntrada2023SituacionFamiliarSituacion2
End Class

<System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class tipo_RetenidoEntrada2023SituacionFamiliarSituacion3
End Class

<System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class tipo_RetenidoEntrada2023SituacionLaboralDesempleado
End Class

<System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class tipo_RetenidoEntrada2023SituacionLaboralOtraSituacion
End Class

<System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class tipo_RetenidoEntrada2023SituacionLaboralPensionista
End Class

<System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class tipo_RetenidoEntrada2023SituacionLaboralTrabajadorActivoMovilidadGeografica
End Class

<System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class tipo_RetenidoEntrada2023DescendienteComputadoEntero
End Class

''' <summary>
''' With no ElementName, the root element takes the class name itself, with no namespace. A file
''' whose root differs in name or namespace fails to deserialize into this type.
''' </summary>
<System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True),
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)>
Public Class AEATRetencionesSalida2024
    ''' <summary>
    ''' When set, this is written as an empty IdDoc child element; when Nothing, it is left out.
    ''' XmlSerializer writes elements in declaration order, so IdDoc comes before the Retenedor
    ''' elements.
    ''' </summary>
    Public Property IdDoc As tipo_Retenciones
    ''' <summary>
    ''' Each array item becomes its own Retenedor element directly under the root, with no wrapping
    ''' element. An empty or Nothing array writes no Retenedor element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Retenedor")>
    Public Property Retenedor As tipo_RetenedorSalida2023()
    ''' <summary>
    ''' Sello is written as an attribute on the root element rather than as a child element, and a
    ''' Nothing value omits it.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property Sello As String
End Class
