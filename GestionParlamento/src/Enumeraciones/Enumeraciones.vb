' Turns three enumerations into lists of entries pairing each member's numeric value with its
' name, underscores shown as spaces.
Namespace EnumeracionesApp
''' <summary>
''' Holds one entry: id is the enum value, Descripcion the display text.
''' </summary>
Public Class TipoFichero
    Public Property id As Integer
    Public Property Descripcion As String
End Class
Public Class TipoPersonas
    Public Property id As Integer
    Public Property Descripcion As String
End Class
Friend Class Utilidades
    Friend Shared Function ListadoTipoFicheros() As List(Of TipoFichero)
        Dim Listado = New List(Of TipoFichero)
        ' Enum.GetValues returns members sorted by value rather than declaration order, so the
        ' list follows that order.
        For Each item As EnumTiposFicheros In [Enum].GetValues(GetType(EnumTiposFicheros))
            With Listado
                ' A member named Tipo_A becomes "Tipo A"; CInt keeps its underlying number as id.
                .Add(New TipoFichero With {.id = CInt(item), .Descripcion = item.ToString.Replace("_", " ")})
            End With
        Next

        Return Listado
    End Function
    ''' <summary>
    ''' Builds the same kind of list over the export file types, reusing TipoFichero.
    ''' </summary>
    Friend Shared Function ListadoTipoFicherosExportacion() As List(Of TipoFichero)
        Dim ListadoTipoFicheros = New List(Of TipoFichero)
        For Each item As EnumTiposFicherosExportacion In [Enum].GetValues(GetType(EnumTiposFicherosExportacion))
            With ListadoTipoFicheros
                .Add(New TipoFichero With {.id = CInt(item), .Descripcion = item.ToString.Replace("_", " ")})
            End With
        Next

        Return ListadoTipoFicheros
    End Function
    ''' <summary>
    ''' Builds TipoPersonas entries from the export person types in the same way.
    ''' </summary>
    Friend Shared Function ListadoTipoPersonasExportar() As List(Of TipoPersonas)
        Dim ListadoTipoPersonas = New List(Of TipoPersonas)
        For Each item As EnumPersonasExportacion In [Enum].GetValues(GetType(EnumPersonasExportacion))
            With ListadoTipoPersonas
                .Add(New TipoPersonas With {.id = CInt(item), .Descripcion = item.ToString.Replace("_", " ")})
            End With
        Next

        Return ListadoTipoPersonas
    End Function
End Class
End Namespace
