' Provides the editing screen for one permission record (PERMISOS) and the group and user
' authorizations that hang from it. The host first passes its ApCabLin through EstableceApCabLin,
' then calls ObtieneContexto, which creates the shared context bd. The data, lookup, permission
' and title methods all query bd, and the permission and title methods also read apCL, so they
' only work after those two calls. ObtieneDataContext loads or creates the record and binds both
' authorization grids to its child collections.
Imports System.Data.Objects
Imports bdParlamento
Imports DevExpress.XtraPrinting.Native.WebClientUIControl
Imports zendaVex

''' <summary>
''' Lógica de interacción para ucPermiso.xaml
''' </summary>
Partial Public Class ucPermiso
    Implements IApCabLin

    ''' <summary>
    ''' Context shared by every query in this control; it stays Nothing until ObtieneContexto runs.
    ''' </summary>
    Private bd As parlamentoEntities

    Private WithEvents apCL As ApCabLin

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    ''' <summary>
    ''' El programador que realiza el componente hace aquí lo que es necesario para devolver un contexto de datos Entity Framework creado a partir de los datos de conexión recibidos.
    ''' </summary>
    ''' <param name="dcn"></param>
    ''' <returns></returns>
    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As ObjectContext Implements IApCabLin.ObtieneContexto
        ' Only the first entry of dcn.BasesDatos is used to open the connection.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.MAXIMO, "", "")
        Return bd
    End Function


    ''' <summary>
    ''' A new group authorization row starts with all five flags False, so it grants nothing until
    ''' boxes are ticked.
    ''' </summary>
    Private Sub tvAutorizacionesGrupos_InitNewRow(sender As Object, e As DevExpress.Xpf.Grid.InitNewRowEventArgs) Handles tvAutorizacionesGrupos.InitNewRow
        AutorizacionesGruposGridControl.SetCellValue(e.RowHandle, "PERMITIRCONSULTAS", False)
        AutorizacionesGruposGridControl.SetCellValue(e.RowHandle, "PERMITIRNUEVOS", False)
        AutorizacionesGruposGridControl.SetCellValue(e.RowHandle, "PERMITIRMODIFICACIONES", False)
        AutorizacionesGruposGridControl.SetCellValue(e.RowHandle, "PERMITIRELIMINACIONES", False)
        AutorizacionesGruposGridControl.SetCellValue(e.RowHandle, "OTROSPERMISOS", False)
    End Sub

    ''' <summary>
    ''' Same all-False defaults as the group grid, for user rows.
    ''' </summary>
    Private Sub tvAutorizacionesUsuarios_InitNewRow(sender As Object, e As DevExpress.Xpf.Grid.InitNewRowEventArgs) Handles tvAutorizacionesUsuarios.InitNewRow
        AutorizacionesUsuariosGridControl.SetCellValue(e.RowHandle, "PERMITIRCONSULTAS", False)
        AutorizacionesUsuariosGridControl.SetCellValue(e.RowHandle, "PERMITIRNUEVOS", False)
        AutorizacionesUsuariosGridControl.SetCellValue(e.RowHandle, "PERMITIRMODIFICACIONES", False)
        AutorizacionesUsuariosGridControl.SetCellValue(e.RowHandle, "PERMITIRELIMINACIONES", False)
        AutorizacionesUsuariosGridControl.SetCellValue(e.RowHandle, "OTROSPERMISOS", False)
    End Sub

    ''' <summary>
    ''' El programador que realiza el componente hace aquí lo que es necesario para devolver un objeto Permisos.
    ''' </summary>
    ''' <returns></returns>
    Public Function ObtienePermisos() As zendaVex.Permisos Implements IApCabLin.ObtienePermisos
        Dim p As zendaVex.Permisos
        ' Rights are looked up under the key "AP.ADMINISTRATIVOS" for the user id held in
        ' apCL.dsc, so both bd and apCL must already be set.
        p = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
        Return p
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim R As bdParlamento.PERMISOS

        ' Expects the host's DataContext to hold the PERMISOS returned by ObtieneDataContext; the
        ' tab then shows its CODIGOPERMISO.
        R = apCL.DataContext
        Return R.CODIGOPERMISO
    End Function

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Permiso"
        End Get
    End Property
    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            ' Must match the key compared in ObtieneDataContext.
            Return "IDPERMISO"
        End Get
    End Property
    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "PERMISOS"
        End Get
    End Property


    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        ' Loads every group and every user as the choices for the two combo boxes.
        Dim grupos As List(Of GRUPOSUSUARIOS) = (From gru In bd.GRUPOSUSUARIOS Select gru).ToList
        cbGrupo.ItemsSource = grupos
        Dim usuarios As List(Of USUARIOS) = (From usu In bd.USUARIOS Select usu).ToList
        cbUsuario.ItemsSource = usuarios
    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim R As bdParlamento.PERMISOS

        If ValorCampoIndice Is Nothing Then
            R = New bdParlamento.PERMISOS

        Else
            ' The key may arrive as any value CInt accepts, for example "7" or 7; First throws
            ' when no PERMISOS has that id.
            Dim idPermiso As Integer = CInt(ValorCampoIndice)
            R = (From r1 In bd.PERMISOS Where r1.IDPERMISO = idPermiso Select r1).First

        End If
        ' The grids edit the record's own child collections directly, so added or changed rows
        ' belong to R.
        AutorizacionesGruposGridControl.ItemsSource = R.AUTORIZACIONESGRUPOS
        AutorizacionesUsuariosGridControl.ItemsSource = R.AUTORIZACIONESUSUARIOS
        Return R
    End Function


End Class
