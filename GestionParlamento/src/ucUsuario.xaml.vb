Imports bdParlamento
Imports zendaVex

''' <summary>
''' Editor of one USUARIOS row (login account, name, group), opened by ucUsuarios.
''' </summary>
Public Class ucUsuario
    Implements IApCabLin

    ''' <summary>
    ''' Set only by ObtieneContexto; the permission lookup, the group list and the record query all
    ''' read it, so ObtieneContexto must run before them.
    ''' </summary>
    Private bd As parlamentoEntities

    Private WithEvents apCL As ApCabLin

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Usuario"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "IDUSUARIO"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "USUARIOS"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        Me.apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As ObjectContext Implements IApCabLin.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0))
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' The permissions of the "AP.ADMINISTRATIVOS" entry are returned unchanged, so whatever
        ' that entry grants, including deleting and adding, applies here.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        ' The bound record is taken as a USUARIOS row, and its account name becomes the tab title.
        Dim u As USUARIOS = apCL.DataContext
        Return u.USUARIO
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        ' ToList runs the query once, so the combo holds the groups loaded now, ordered by name.
        cbGrupo.ItemsSource = (From g In bd.GRUPOSUSUARIOS Order By g.NOMBRE).ToList
    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        ' A null key means a new, unsaved account.
        If ValorCampoIndice Is Nothing Then Return New USUARIOS
        Dim id As Integer = CInt(ValorCampoIndice)
        ' CInt above throws on a non-numeric key; First throws when no account has that id.
        Return (From u In bd.USUARIOS Where u.IDUSUARIO = id).First
    End Function

End Class
