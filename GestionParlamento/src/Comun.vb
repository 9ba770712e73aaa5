' Works out a Permisos set (consult, delete, new, other, modify, print, export) for one user and
' one permission code. One overload reads from lists already in memory and the other queries the
' parlamentoEntities context directly. Both use the same precedence: one hardcoded user name gets
' every right, then a user-specific authorization row wins, then the user's group row, and
' otherwise everything is False. The class also holds shared configuration and connection data
' objects.
Imports zendaVex
Imports System.Windows
Imports bdParlamento
Imports System.Data.Objects
Imports norbeno.Datos
Imports System.Windows.Controls
Imports Renci.SshNet
Partial Public Class Comun
    Public Shared dwi As IVentanaInicio
    Friend Shared dcfg As New DatosConfiguracionCliente, dcn As New DatosConexionCliente

    Friend Shared OtrosParametros As String = ""
    ''' <summary>
    ''' The user rows are matched on the idUsuario argument, but the group rows use Usuario.IDGRUPO,
    ''' so callers must pass an id that belongs to Usuario.
    ''' </summary>
    Public Shared Function ObtienePermisos(Usuario As USUARIOS, autorizacionesusuarios As List(Of AUTORIZACIONESUSUARIOS), autorizacionesgrupos As List(Of AUTORIZACIONESGRUPOS), Codigo As String, idUsuario As Integer) As Permisos

        Dim pnv As New Permisos
        ' This comparison is exact and case-sensitive, unlike the query overload, which lowercases
        ' the name first. The GoTo skips every lookup.
        If Usuario.USUARIO = "Ramiro" Then
            pnv.Consultar = True
            pnv.Eliminar = True
            pnv.Nuevos = True
            pnv.Otros = True
            pnv.Modificar = True
            pnv.Impresion = True
            pnv.Exportar = True
            GoTo saleya
        End If

        ' The query is deferred, so Count and each First call enumerate the list again. If there
        ' are duplicate matches, only the first is used.
        Dim paut = From a In autorizacionesusuarios
                   Where a.PERMISOS.CODIGOPERMISO = Codigo And a.IDUSUARIO = idUsuario

        If paut.Count = 0 Then
            ' The group fallback runs only when no user row exists. A user row with every flag
            ' False still overrides a granting group row.
            Dim paut1 = From g In autorizacionesgrupos Where g.PERMISOS.CODIGOPERMISO = Codigo And g.IDGRUPO = Usuario.IDGRUPO
            If paut1.Count = 0 Then
                pnv.Consultar = False
                pnv.Eliminar = False
                pnv.Nuevos = False
                pnv.Otros = False
                pnv.Modificar = False
                pnv.Impresion = False
                pnv.Exportar = False
            Else
                pnv.Consultar = paut1.First.PERMITIRCONSULTAS
                pnv.Eliminar = paut1.First.PERMITIRELIMINACIONES
                pnv.Nuevos = paut1.First.PERMITIRNUEVOS
                pnv.Otros = paut1.First.OTROSPERMISOS
                pnv.Modificar = paut1.First.PERMITIRMODIFICACIONES
                pnv.Impresion = paut1.First.PERMITIRIMPRESIONES
                ' Export has no column of its own here and always mirrors the print permission.
                pnv.Exportar = pnv.Impresion
            End If

        Else
            pnv.Consultar = paut.First.PERMITIRCONSULTAS
            pnv.Eliminar = paut.First.PERMITIRELIMINACIONES
            pnv.Nuevos = paut.First.PERMITIRNUEVOS
            pnv.Otros = paut.First.OTROSPERMISOS
            pnv.Modificar = paut.First.PERMITIRMODIFICACIONES
            pnv.Impresion = paut.First.PERMITIRIMPRESIONES
            pnv.Exportar = pnv.Impresion
        End If
saleya:
        Return pnv
    End Function


    Public Shared Function ObtienePermisos(bd As parlamentoEntities, Codigo As String, idUsuario As Integer) As Permisos
        'permisos de un usuario
        Dim pnv As New Permisos
        ' First throws if no user has this id.
        If bd.USUARIOS.Where(Function(u) u.IDUSUARIO = idUsuario).First.USUARIO.ToLower = "ramiro" Then
            pnv.Consultar = True
            pnv.Eliminar = True
            pnv.Nuevos = True
            pnv.Otros = True
            pnv.Modificar = True
            pnv.Impresion = True
            pnv.Exportar = True
            GoTo saleya
        End If
        Dim paut = bd.AUTORIZACIONESUSUARIOS.Where(Function(a) a.PERMISOS.CODIGOPERMISO = Codigo And a.IDUSUARIO = idUsuario)


        If paut.Count = 0 Then
            ' Value throws if the user has no group assigned.
            Dim idGrupo As Integer = bd.USUARIOS.Where(Function(u) u.IDUSUARIO = idUsuario).First.IDGRUPO.Value
            Dim autgru = bd.AUTORIZACIONESGRUPOS.Where(Function(g) g.PERMISOS.CODIGOPERMISO = Codigo And g.IDGRUPO = idGrupo)
            If autgru.Count = 0 Then
                pnv.Consultar = False
                pnv.Eliminar = False
                pnv.Nuevos = False
                pnv.Otros = False
                pnv.Modificar = False
                pnv.Impresion = False
                pnv.Exportar = False
            Else
                pnv.Consultar = autgru.First.PERMITIRCONSULTAS
                pnv.Eliminar = autgru.First.PERMITIRELIMINACIONES
                pnv.Nuevos = autgru.First.PERMITIRNUEVOS
                pnv.Otros = autgru.First.OTROSPERMISOS
                pnv.Modificar = autgru.First.PERMITIRMODIFICACIONES
                pnv.Impresion = autgru.First.PERMITIRIMPRESIONES
                pnv.Exportar = pnv.Impresion
            End If

        Else
            ' For example, if the user row allows only consulting and the group row allows
            ' everything, the result allows only consulting.
            pnv.Consultar = paut.First.PERMITIRCONSULTAS
            pnv.Eliminar = paut.First.PERMITIRELIMINACIONES
            pnv.Nuevos = paut.First.PERMITIRNUEVOS
            pnv.Otros = paut.First.OTROSPERMISOS
            pnv.Modificar = paut.First.PERMITIRMODIFICACIONES
            pnv.Impresion = paut.First.PERMITIRIMPRESIONES
            pnv.Exportar = pnv.Impresion
        End If
saleya:
        Return pnv
    End Function

End Class
