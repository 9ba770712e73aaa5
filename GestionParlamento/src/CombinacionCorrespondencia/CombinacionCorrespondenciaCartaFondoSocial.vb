' Holds one social-fund letter's values as plain string properties with no behaviour, so every
' amount and date is stored as already-formatted text.
Imports System.Data.Entity.Core.Common.CommandTrees.ExpressionBuilder

Namespace CombinacionCorrespondencia
Public Class CombinacionCorrespondenciaCartaFondoSocial

    Public Property ApellidosNombre As String
    Public Property DNI As String
    Public Property AyudaCaracterGeneral As String
    Public Property AyudaDescendientes As String
    Public Property AyudaAtencionPersonasDiscapacitada As String
    Public Property AyudaCaracterExcepcional As String
    Public Property AyudaPersonalDiscapacidad As String
    ''' <summary>
    ''' TotalAyuda is set on its own, and the class never sums the individual aid amounts into it.
    ''' </summary>
    Public Property TotalAyuda As String
    Public Property DiaInicio As String
    Public Property DiaFin As String
    Public Property DiaEscrito As String

End Class
End Namespace
