Imports System.Collections.Generic

''' <summary>
''' The type of the collection navigation properties: an ICollection whose Count is reached through the
''' LINQ extension, so that the callers' x.Count and x.Count(predicate) both resolve.
''' </summary>
Public Class Coleccion(Of T)
    Implements ICollection(Of T)
    ''' <summary>
    ''' Every member hands its work to this list, so items come back in the order they were added,
    ''' and duplicates and Nothing items are kept just as List(Of T) keeps them.
    ''' </summary>
    Private ReadOnly Elementos As New List(Of T)
    Public Sub Add(ByVal item As T) Implements ICollection(Of T).Add
        Elementos.Add(item)
    End Sub
    Public Sub Clear() Implements ICollection(Of T).Clear
        Elementos.Clear()
    End Sub
    ''' <summary>
    ''' Contains, CopyTo, Count and IsReadOnly are Private and reachable only through the interface,
    ''' so x.Contains(item) binds to the LINQ extension, which calls this method because the
    ''' collection is an ICollection(Of T).
    ''' </summary>
    Private Function ContieneElemento(ByVal item As T) As Boolean Implements ICollection(Of T).Contains
        Return Elementos.Contains(item)
    End Function
    Private Sub CopyTo(ByVal array() As T, ByVal arrayIndex As Integer) Implements ICollection(Of T).CopyTo
        Elementos.CopyTo(array, arrayIndex)
    End Sub
    Private ReadOnly Property Cuenta As Integer Implements ICollection(Of T).Count
        Get
            Return Elementos.Count
        End Get
    End Property
    ''' <summary>
    ''' Always False, so callers and the data layer may Add, Remove and Clear through the interface.
    ''' </summary>
    Private ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of T).IsReadOnly
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' List.Remove takes out only the first equal item and returns False, without throwing, when
    ''' there is none.
    ''' </summary>
    Public Function Remove(ByVal item As T) As Boolean Implements ICollection(Of T).Remove
        Return Elementos.Remove(item)
    End Function
    ''' <summary>
    ''' The list's own enumerator is returned, so adding or removing items during a For Each over
    ''' this collection throws InvalidOperationException.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        Return Elementos.GetEnumerator()
    End Function
    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Elementos.GetEnumerator()
    End Function
End Class
