Option Strict Off
Option Explicit On

Imports System

<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")>  _
Public Enum tipo_CCAA As Integer
    
    <System.Xml.Serialization.XmlEnumAttribute("01")>  _
    Item01 = 0
    
    <System.Xml.Serialization.XmlEnumAttribute("02")>  _
    Item02 = 1
    
    <System.Xml.Serialization.XmlEnumAttribute("03")>  _
    Item03 = 2
    
    <System.Xml.Serialization.XmlEnumAttribute("04")>  _
    Item04 = 3
    
    <System.Xml.Serialization.XmlEnumAttribute("05")>  _
    Item05 = 4
    
    <System.Xml.Serialization.XmlEnumAttribute("06")>  _
    Item06 = 5
    
    <System.Xml.Serialization.XmlEnumAttribute("07")>  _
    Item07 = 6
    
    <System.Xml.Serialization.XmlEnumAttribute("08")>  _
    Item08 = 7
    
    <System.Xml.Serialization.XmlEnumAttribute("09")>  _
    Item09 = 8
    
    <System.Xml.Serialization.XmlEnumAttribute("10")>  _
    Item10 = 9
    
    <System.Xml.Serialization.XmlEnumAttribute("11")>  _
    Item11 = 10
    
    <System.Xml.Serialization.XmlEnumAttribute("12")>  _
    Item12 = 11
    
    <System.Xml.Serialization.XmlEnumAttribute("13")>  _
    Item13 = 12
    
    <System.Xml.Serialization.XmlEnumAttribute("16")>  _
    Item16 = 13
    
    <System.Xml.Serialization.XmlEnumAttribute("17")>  _
    Item17 = 14
    
    <System.Xml.Serialization.XmlEnumAttribute("18")>  _
    Item18 = 15
    
    <System.Xml.Serialization.XmlEnumAttribute("19")>  _
    Item19 = 16
End Enum
