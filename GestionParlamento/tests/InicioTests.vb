Imports bdParlamento
Imports Xunit

''' <summary>
''' These tests save through plain connections with no transaction, so the groups, menus, users and
''' templates they add remain after each run.
''' </summary>
Public Class InicioTests

    Private Shared Function Conexion() As parlamentoEntities
        Return Utilidades.NuevaConexion(Utilidades.ObtieneCBD(), NivelLogs.Normal)
    End Function

    <Fact>
    Public Sub ElMenuDelGrupoDaSusPantallasConSusParametrosYElUsuarioWindowsSeReconoce()
        Using bd = Conexion()
            ' The group starts with no menus, so its menu holds only the two GRUPOSMENUS rows
            ' added below.
            Dim g As New GRUPOSUSUARIOS
            bd.GRUPOSUSUARIOS.AddObject(g)
            Dim m1 As New MENUS With {.GRUPO = "PERSONAL", .DESCRIPCION = "Control horario", .APLICACION = "ucPersonas", .PARAMETROS = "controlhorario", .ORDEN = 2}
            Dim m2 As New MENUS With {.GRUPO = "PERSONAL", .DESCRIPCION = "Tarjetas", .APLICACION = "ucPersonas", .PARAMETROS = "tarjetas", .ORDEN = 1}
            Dim otro As New MENUS With {.GRUPO = "NOMINAS", .DESCRIPCION = "Nóminas", .APLICACION = "ucNominasMaestro", .ORDEN = 0}
            bd.MENUS.AddObject(m1) : bd.MENUS.AddObject(m2) : bd.MENUS.AddObject(otro)
            ' This save gives the group and menus the ids that the GRUPOSMENUS rows need.
            bd.SaveChanges()
            For Each m In {m1, m2}
                bd.GRUPOSMENUS.AddObject(New GRUPOSMENUS With {.IDGRUPO = g.IDGRUPO, .IDMENU = m.IDMENUS})
            Next
            ' This menu is linked to group 1, not to g, so it must be absent from g's menu.
            bd.GRUPOSMENUS.AddObject(New GRUPOSMENUS With {.IDGRUPO = 1, .IDMENU = otro.IDMENUS})
            bd.SaveChanges()

            Dim menu = GestionParlamento.Inicio.ObtieneMenu(bd, g.IDGRUPO)
            ' The expected order follows ORDEN (Tarjetas 1, then Control horario 2), not the order
            ' of insertion.
            Assert.Equal({"ucPersonas tarjetas", "ucPersonas controlhorario"}, menu.Select(Function(m) m.APLICACION & " " & m.PARAMETROS))
            ' A lookup by "ADMINISTRADOR" finds the user stored as "administrador", so the match
            ' ignores case; an unknown name gives Nothing.
            Assert.Equal("administrador", GestionParlamento.Inicio.ObtieneUsuario(bd, "ADMINISTRADOR").USUARIO)
            Assert.Null(GestionParlamento.Inicio.ObtieneUsuario(bd, "nadie"))
        End Using
    End Sub

    <Fact>
    Public Sub UnUsuarioSinAutorizacionesNoPuedeConsultar()
        Using bd = Conexion()
            ' A permission code with no AUTORIZACIONESUSUARIOS/AUTORIZACIONESGRUPOS row, for a user of group 1
            bd.PERMISOS.AddObject(New PERMISOS With {.CODIGOPERMISO = "AP.SINAUTORIZACIONES"})
            ' Group 1 does grant AP.NOMINA (checked just below), so the False result comes from
            ' the code having no authorisation row at all.
            Dim u As New USUARIOS With {.USUARIO = "sinpermisos", .IDGRUPO = 1}
            bd.USUARIOS.AddObject(u)
            bd.SaveChanges()
            Assert.False(GestionParlamento.Comun.ObtienePermisos(bd, "AP.SINAUTORIZACIONES", u.IDUSUARIO).Consultar)
            Assert.True(GestionParlamento.Comun.ObtienePermisos(bd, "AP.NOMINA", u.IDUSUARIO).Consultar)
        End Using
    End Sub

    <Fact>
    Public Sub LasPlantillasSonLasDeLosGruposPedidosYElDiseñoSeGuardaPorUsuarioYPantalla()
        Using bd = Conexion()
            Dim grupo = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "GRUPLA.MOD111").IDENUMERACION
            Dim p111 As New PLANTILLAS With {.CODIGO = "P111", .DESCRIPCION = "MODELO 111", .IDGRUPOPLANTILLA = grupo}
            ' This template has no IDGRUPOPLANTILLA, so it belongs to no group and must be left
            ' out.
            Dim otra As New PLANTILLAS With {.CODIGO = "OTRA", .DESCRIPCION = "OTRA"}
            bd.PLANTILLAS.AddObject(p111) : bd.PLANTILLAS.AddObject(otra)
            bd.SaveChanges()
            Dim ids = GestionParlamento.Comun.ObtienePlantillas(bd, {"GRUPLA.MOD111"}, False).Select(Function(p) p.idPlantilla)
            Assert.Contains(p111.IDPLANTILLA, ids)
            Assert.DoesNotContain(otra.IDPLANTILLA, ids)

            ' Diseño keys the stored layout by user as well as by screen, and it takes the user
            ' from this shared setting.
            Utilidades.dsc.idUsuario = 1
            Dim c = "" : Dim ws = False
            GestionParlamento.Comun.Diseño(bd, zendaVex.OperacionDiseñoEnum.Guardar, "ucPrueba", c, ws, {1, 2})
            ' Obtener returns the bytes saved just before, even with Nothing in place of the
            ' context.
            Assert.Equal({CByte(1), CByte(2)}, GestionParlamento.Comun.Diseño(Nothing, zendaVex.OperacionDiseñoEnum.Obtener, "ucPrueba", c, ws, Nothing))
            GestionParlamento.Comun.Diseño(bd, zendaVex.OperacionDiseñoEnum.Eliminar, "ucPrueba", c, ws, Nothing)
            ' After Eliminar, the same screen and user give Nothing.
            Assert.Null(GestionParlamento.Comun.Diseño(bd, zendaVex.OperacionDiseñoEnum.Obtener, "ucPrueba", c, ws, Nothing))
        End Using
    End Sub

End Class
