' Holds one comparison row per CIF: a name, the IRPF situation values from the database and from
' the file, and a difference value.
Imports System.Data.SqlClient
Imports bdParlamento


Public Class ComparativaSalidaAEAT
    Public Property CIF As String
    Public Property Nombre As String
    Public Property SituacionActualIRPF_BD As Double
    Public Property SituacionActualIRPFFichero As Double
    Public Property Diferencia As Double
End Class
