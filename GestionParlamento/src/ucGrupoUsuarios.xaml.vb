Imports bdParlamento
Imports zendaVex

''' <summary>
''' Editor of one GRUPOSUSUARIOS row (the group's name), opened by ucGruposUsuarios.
''' </summary>
Public Class ucGrupoUsuarios
    Implements IApCabLin

    ''' <summary>
    ''' Created by ObtieneContexto, and read by ObtienePermisos and ObtieneDataContext, so
    ''' ObtieneContexto must run before either of them.
    ''' </summary>
    Private bd As parlamentoEntities

    ''' <summary>
    ''' Set by EstableceApCabLin. ObtienePermisos reads its dsc, and ObtieneTituloPestaña reads its
    ''' DataContext.
    ''' </summary>
    Private WithEvents apCL As ApCabLin

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Grupo de usuarios"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "IDGRUPO"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "GRUPOSUSUARIOS"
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
        ' Uses the same AP.ADMINISTRATIVOS permission key as ucGenerarFicheroSILTRA, but leaves
        ' Eliminar and Nuevos as the profile returns them.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        ' The current DataContext must be a GRUPOSUSUARIOS, as ObtieneDataContext returns.
        Dim g As GRUPOSUSUARIOS = apCL.DataContext
        Return g.NOMBRE
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        ' With no key, a new group is returned without being added to bd.
        If ValorCampoIndice Is Nothing Then Return New GRUPOSUSUARIOS
        Dim id As Integer = CInt(ValorCampoIndice)
        ' CInt converts the key first. First throws when no group has that IDGRUPO.
        Return (From g In bd.GRUPOSUSUARIOS Where g.IDGRUPO = id).First
    End Function

End Class
