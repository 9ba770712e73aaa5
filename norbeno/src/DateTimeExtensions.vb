Imports System.Runtime.CompilerServices

Namespace Extensiones

    Public Module DateTimeExtensions

        Private ReadOnly Meses As String() = {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"}

        ''' <summary>The month's name in Spanish, capitalised ("Enero" ... "Diciembre").</summary>
        <Extension()>
        Public Function MesCastellano(ByVal Fecha As Date) As String
            Return Meses(Fecha.Month - 1)
        End Function

        ''' <summary>The later of two dates; an empty one is ignored (both empty: Nothing).</summary>
        <Extension()>
        Public Function Maximo(ByVal a As Date?, ByVal b As Date?) As Date?
            If Not a.HasValue Then Return b
            If Not b.HasValue Then Return a
            Return If(a.Value >= b.Value, a, b)
        End Function

        ''' <summary>The earlier of two dates; an empty one is ignored (both empty: Nothing).</summary>
        <Extension()>
        Public Function Minimo(ByVal a As Date?, ByVal b As Date?) As Date?
            If Not a.HasValue Then Return b
            If Not b.HasValue Then Return a
            Return If(a.Value <= b.Value, a, b)
        End Function

    End Module

End Namespace
