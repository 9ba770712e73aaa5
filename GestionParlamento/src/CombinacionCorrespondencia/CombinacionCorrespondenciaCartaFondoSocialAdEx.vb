' Holds one letter's values as string properties with no logic. For each of the five aid kinds it
' pairs an amount, an admission value and an exclusion text, all set independently.
Imports System.Data.Entity.Core.Common.CommandTrees.ExpressionBuilder

Namespace CombinacionCorrespondencia
Public Class CombinacionCorrespondenciaCartaFondoSocialAdEx

	Public Property Tratamiento_corto As String
	Public Property NOMBRE_APELLIDOS As String
	Public Property DNI As String
	Public Property Ayuda_General As String
	Public Property Ayuda_Descendientes As String
	Public Property Ayuda_Discapacitados As String
	Public Property Ayuda_Excepcional As String
	Public Property Ayuda_personal_con_discapacidad As String
	''' <summary>
	''' The admission values are strings rather than Boolean, so they accept any text, and nothing
	''' ties them to the matching exclusion text.
	''' </summary>
	Public Property Admitido_general As String
	Public Property texto_exclusion_general As String
	Public Property Admitido_descendientes As String
	Public Property texto_exclusion_descendientes As String
	Public Property Admitidos_discapacitados As String
	Public Property texto_exclusion_discapacitados As String
	Public Property admitido_excepcional As String
	Public Property texto_exclusion_excepcional As String
	Public Property admitido_personal_con_discapacidad As String
	''' <summary>
	''' This property name keeps its accented character and shortened ending exactly, so any code
	''' that binds to it by name must spell it the same way.
	''' </summary>
	Public Property texto_exclusión_personal_con_discapacida As String
	Public Property DiaInicio As String
	Public Property DiaFin As String
	Public Property DiaEscrito As String

End Class
End Namespace
