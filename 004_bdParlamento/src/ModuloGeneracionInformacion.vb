Imports System.Linq

''' <summary>Information the screens derive from the database.</summary>
Public Module ModuloGeneracionInformacion

    ''' <summary>
    ''' The rights of user idUsuario on the screens of permission Codigo: the user "Ramiro" has them
    ''' all; otherwise the user's own authorisation, else the user's group's, else none. Export
    ''' follows print.
    ''' </summary>
    Public Function ObtienePermisos(ByVal bd As parlamentoEntities, ByVal Codigo As String, ByVal idUsuario As Integer) As zendaVex.Permisos
        Dim usuario = bd.USUARIOS.First(Function(u) u.IDUSUARIO = idUsuario)
        If usuario.USUARIO.ToLower() = "ramiro" Then
            Return New zendaVex.Permisos With {.Consultar = True, .Nuevos = True, .Modificar = True, .Eliminar = True, .Impresion = True, .Exportar = True, .Otros = True}
        End If
        Dim a = bd.AUTORIZACIONESUSUARIOS.Where(Function(x) x.PERMISOS.CODIGOPERMISO = Codigo AndAlso x.IDUSUARIO = idUsuario).
            Select(Function(x) New With {x.PERMITIRCONSULTAS, x.PERMITIRNUEVOS, x.PERMITIRMODIFICACIONES, x.PERMITIRELIMINACIONES, x.PERMITIRIMPRESIONES, x.OTROSPERMISOS}).FirstOrDefault()
        If a Is Nothing Then
            a = bd.AUTORIZACIONESGRUPOS.Where(Function(x) x.PERMISOS.CODIGOPERMISO = Codigo AndAlso x.IDGRUPO = usuario.IDGRUPO).
                Select(Function(x) New With {x.PERMITIRCONSULTAS, x.PERMITIRNUEVOS, x.PERMITIRMODIFICACIONES, x.PERMITIRELIMINACIONES, x.PERMITIRIMPRESIONES, x.OTROSPERMISOS}).FirstOrDefault()
        End If
        If a Is Nothing Then Return New zendaVex.Permisos()
        Return New zendaVex.Permisos With {.Consultar = a.PERMITIRCONSULTAS, .Nuevos = a.PERMITIRNUEVOS, .Modificar = a.PERMITIRMODIFICACIONES,
            .Eliminar = a.PERMITIRELIMINACIONES, .Impresion = a.PERMITIRIMPRESIONES, .Exportar = a.PERMITIRIMPRESIONES, .Otros = a.OTROSPERMISOS}
    End Function

End Module
