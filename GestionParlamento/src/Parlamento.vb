'''<remarks/>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.Xml.Serialization.XmlTypeAttribute(IncludeInSchema:=false)>  _
Public Enum ItemChoiceType

    '''<remarks/>
    Desempleado

    '''<remarks/>
    Pensionista
End Enum

'''<remarks/>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")>  _
Public Enum tipo_Computo

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Por mitad")>  _
    Pormitad

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Por entero")>  _
    Porentero
End Enum
Namespace siltra

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Bases"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Bases", IsNullable:=false)>  _
    Public Enum AceptarBasesAnteriores

        '''<remarks/>
        S
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),  _
     System.Xml.Serialization.XmlRootAttribute("AceptarBasesAnteriores", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=false)>  _
    Public Enum AceptarBasesAnteriores1

        '''<remarks/>
        S
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/SolicitudBorrador"),  _
     System.Xml.Serialization.XmlRootAttribute("AceptarBasesAnteriores", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/SolicitudBorrador", IsNullable:=false)>  _
    Public Enum AceptarBasesAnteriores2

        '''<remarks/>
        S
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IsNullable:=false)>  _
    Public Enum Cambio

        '''<remarks/>
        M

        '''<remarks/>
        B
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/SolicitudCalculos"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/SolicitudCalculos", IsNullable:=false)>  _
    Public Enum IndicadorCalculosDesglosados

        '''<remarks/>
        S
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos", IsNullable:=false)>  _
    Public Enum IndicadorDeActividad

        '''<remarks/>
        S

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute(" ")>  _
        Item
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados"),  _
     System.Xml.Serialization.XmlRootAttribute("IndicadorDeActividad", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IsNullable:=false)>  _
    Public Enum IndicadorDeActividad1

        '''<remarks/>
        S

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute(" ")>  _
        Item
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute("IndicadorDeActividad", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos", IsNullable:=false)>  _
    Public Enum IndicadorDeActividad2

        '''<remarks/>
        S

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute(" ")>  _
        Item
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos", IsNullable:=false)>  _
    Public Enum IndicadorObligatoriedad

        '''<remarks/>
        B

        '''<remarks/>
        P
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Bases"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Bases", IsNullable:=false)>  _
    Public Enum IndicadorRectificacion

        '''<remarks/>
        S
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),  _
     System.Xml.Serialization.XmlRootAttribute("IndicadorRectificacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=false)>  _
    Public Enum IndicadorRectificacion1

        '''<remarks/>
        S
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos", IncludeInSchema:=false)>  _
    Public Enum ItemChoiceType

        '''<remarks/>
        Epigrafe

        '''<remarks/>
        Ocupacion
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IncludeInSchema:=false)>  _
    Public Enum ItemChoiceType1

        '''<remarks/>
        Epigrafe

        '''<remarks/>
        Ocupacion
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos", IncludeInSchema:=false)>  _
    Public Enum ItemChoiceType2

        '''<remarks/>
        Epigrafe

        '''<remarks/>
        Ocupacion
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Bases", IncludeInSchema:=false)>  _
    Public Enum ItemsChoiceType

        '''<remarks/>
        AceptarBasesAnteriores

        '''<remarks/>
        CccConcertado

        '''<remarks/>
        FechaControl

        '''<remarks/>
        PeriodoDesde

        '''<remarks/>
        PeriodoHasta

        '''<remarks/>
        RectificacionFueraPlazo

        '''<remarks/>
        Tipo
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IncludeInSchema:=false)>  _
    Public Enum ItemsChoiceType1

        '''<remarks/>
        AceptarBasesAnteriores

        '''<remarks/>
        CccConcertado

        '''<remarks/>
        FechaControl

        '''<remarks/>
        NumeroLiquidacionSolicitado

        '''<remarks/>
        PeriodoDesde

        '''<remarks/>
        PeriodoHasta

        '''<remarks/>
        RectificacionFueraPlazo

        '''<remarks/>
        Tipo
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V120/SolicitudBorrador", IncludeInSchema:=false)>  _
    Public Enum ItemsChoiceType2

        '''<remarks/>
        AceptarBasesAnteriores

        '''<remarks/>
        CccConcertado

        '''<remarks/>
        FechaControl

        '''<remarks/>
        PeriodoDesde

        '''<remarks/>
        PeriodoHasta

        '''<remarks/>
        Tipo
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Bases"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Bases", IsNullable:=false)>  _
    Public Enum MarcaBorrado

        '''<remarks/>
        N

        '''<remarks/>
        S
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),  _
     System.Xml.Serialization.XmlRootAttribute("MarcaBorrado", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=false)>  _
    Public Enum MarcaBorrado1

        '''<remarks/>
        S
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Bases"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Bases", IsNullable:=false)>  _
    Public Enum Mes

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("12")>  _
        Item12

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("11")>  _
        Item11

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("10")>  _
        Item10

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("09")>  _
        Item09

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("08")>  _
        Item08

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("07")>  _
        Item07

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("06")>  _
        Item06

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("05")>  _
        Item05

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("04")>  _
        Item04

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("03")>  _
        Item03

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("02")>  _
        Item02

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("01")>  _
        Item01
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos"),  _
     System.Xml.Serialization.XmlRootAttribute("Mes", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos", IsNullable:=false)>  _
    Public Enum Mes1

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("12")>  _
        Item12

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("11")>  _
        Item11

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("10")>  _
        Item10

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("09")>  _
        Item09

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("08")>  _
        Item08

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("07")>  _
        Item07

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("06")>  _
        Item06

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("05")>  _
        Item05

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("04")>  _
        Item04

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("03")>  _
        Item03

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("02")>  _
        Item02

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("01")>  _
        Item01
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/SolicitudBorrador"),  _
     System.Xml.Serialization.XmlRootAttribute("Mes", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/SolicitudBorrador", IsNullable:=false)>  _
    Public Enum Mes10

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("12")>  _
        Item12

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("11")>  _
        Item11

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("10")>  _
        Item10

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("09")>  _
        Item09

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("08")>  _
        Item08

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("07")>  _
        Item07

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("06")>  _
        Item06

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("05")>  _
        Item05

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("04")>  _
        Item04

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("03")>  _
        Item03

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("02")>  _
        Item02

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("01")>  _
        Item01
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/SolicitudCalculos"),  _
     System.Xml.Serialization.XmlRootAttribute("Mes", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/SolicitudCalculos", IsNullable:=false)>  _
    Public Enum Mes11

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("12")>  _
        Item12

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("11")>  _
        Item11

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("10")>  _
        Item10

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("09")>  _
        Item09

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("08")>  _
        Item08

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("07")>  _
        Item07

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("06")>  _
        Item06

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("05")>  _
        Item05

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("04")>  _
        Item04

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("03")>  _
        Item03

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("02")>  _
        Item02

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("01")>  _
        Item01
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/SolicitudConfirmacion"),  _
     System.Xml.Serialization.XmlRootAttribute("Mes", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/SolicitudConfirmacion", IsNullable:=false)>  _
    Public Enum Mes12

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("12")>  _
        Item12

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("11")>  _
        Item11

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("10")>  _
        Item10

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("09")>  _
        Item09

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("08")>  _
        Item08

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("07")>  _
        Item07

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("06")>  _
        Item06

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("05")>  _
        Item05

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("04")>  _
        Item04

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("03")>  _
        Item03

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("02")>  _
        Item02

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("01")>  _
        Item01
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/SolicitudTrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute("Mes", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/SolicitudTrabajadoresTramos", IsNullable:=false)>  _
    Public Enum Mes13

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("12")>  _
        Item12

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("11")>  _
        Item11

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("10")>  _
        Item10

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("09")>  _
        Item09

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("08")>  _
        Item08

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("07")>  _
        Item07

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("06")>  _
        Item06

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("05")>  _
        Item05

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("04")>  _
        Item04

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("03")>  _
        Item03

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("02")>  _
        Item02

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("01")>  _
        Item01
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute("Mes", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos", IsNullable:=false)>  _
    Public Enum Mes14

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("12")>  _
        Item12

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("11")>  _
        Item11

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("10")>  _
        Item10

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("09")>  _
        Item09

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("08")>  _
        Item08

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("07")>  _
        Item07

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("06")>  _
        Item06

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("05")>  _
        Item05

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("04")>  _
        Item04

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("03")>  _
        Item03

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("02")>  _
        Item02

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("01")>  _
        Item01
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ConsultaDatosBancarios"),  _
     System.Xml.Serialization.XmlRootAttribute("Mes", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ConsultaDatosBancarios", IsNullable:=false)>  _
    Public Enum Mes2

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("12")>  _
        Item12

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("11")>  _
        Item11

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("10")>  _
        Item10

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("09")>  _
        Item09

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("08")>  _
        Item08

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("07")>  _
        Item07

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("06")>  _
        Item06

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("05")>  _
        Item05

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("04")>  _
        Item04

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("03")>  _
        Item03

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("02")>  _
        Item02

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("01")>  _
        Item01
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones"),  _
     System.Xml.Serialization.XmlRootAttribute("Mes", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones", IsNullable:=false)>  _
    Public Enum Mes3

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("12")>  _
        Item12

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("11")>  _
        Item11

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("10")>  _
        Item10

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("09")>  _
        Item09

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("08")>  _
        Item08

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("07")>  _
        Item07

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("06")>  _
        Item06

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("05")>  _
        Item05

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("04")>  _
        Item04

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("03")>  _
        Item03

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("02")>  _
        Item02

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("01")>  _
        Item01
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados"),  _
     System.Xml.Serialization.XmlRootAttribute("Mes", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IsNullable:=false)>  _
    Public Enum Mes4

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("12")>  _
        Item12

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("11")>  _
        Item11

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("10")>  _
        Item10

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("09")>  _
        Item09

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("08")>  _
        Item08

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("07")>  _
        Item07

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("06")>  _
        Item06

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("05")>  _
        Item05

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("04")>  _
        Item04

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("03")>  _
        Item03

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("02")>  _
        Item02

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("01")>  _
        Item01
    End Enum

End Namespace
