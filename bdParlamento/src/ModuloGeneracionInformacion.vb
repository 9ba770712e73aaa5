Imports System.Linq

''' <summary>Information the screens derive from the database.</summary>
Public Module ModuloGeneracionInformacion

    ''' <summary>
    ''' The rights of user idUsuario on the screens of permission Codigo: the user "Ramiro" has them
    ''' all; otherwise zendaVex's reading of the authorisations (the user's own, else the group's, else
    ''' none; export follows print).
    ''' </summary>
    Public Function ObtienePermisos(ByVal bd As parlamentoEntities, ByVal Codigo As String, ByVal idUsuario As Integer) As zendaVex.Permisos
        If bd.USUARIOS.First(Function(u) u.IDUSUARIO = idUsuario).USUARIO.ToLower() = "ramiro" Then
            Return New zendaVex.Permisos With {.Consultar = True, .Nuevos = True, .Modificar = True, .Eliminar = True, .Impresion = True, .Exportar = True, .Otros = True}
        End If
        Return zendaVex.LecturaPermisos.Obtiene(bd, Codigo, idUsuario)
    End Function

End Module
