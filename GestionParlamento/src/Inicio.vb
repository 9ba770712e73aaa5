Imports bdParlamento

''' <summary>Login and menu of the start (dxwInicio), without WPF types.</summary>
Public Class Inicio

    ''' <summary>The USUARIOS row of the account Nombre (any casing), or Nothing.</summary>
    Public Shared Function ObtieneUsuario(bd As parlamentoEntities, Nombre As String) As USUARIOS
        Dim n = Nombre.ToLower
        Return bd.USUARIOS.FirstOrDefault(Function(u) u.USUARIO.ToLower = n)
    End Function

    ''' <summary>The menu entries of the group idGrupo (GRUPOSMENUS), by ORDEN.</summary>
    Public Shared Function ObtieneMenu(bd As parlamentoEntities, idGrupo As Integer?) As List(Of MENUS)
        Return (From gm In bd.GRUPOSMENUS, m In bd.MENUS
                Where gm.IDMENU = m.IDMENUS AndAlso gm.IDGRUPO = idGrupo
                Order By m.ORDEN, m.IDMENUS Select m).ToList
    End Function

End Class
