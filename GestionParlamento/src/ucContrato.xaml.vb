' Provides the contract editor's plug-in for the generic ApCabLin header/line host: it names the
' CONTRATOS table and its key field, opens the database context, loads permissions, and supplies
' the record being edited. The host is expected to call EstableceApCabLin and ObtieneContexto
' first, because later methods read the apCL and bd fields that those calls set. The host's
' DataContext then holds the CONTRATOS entity returned by ObtieneDataContext, and the tab title is
' read from it.
Imports System.Windows.Controls
Imports bdParlamento
Imports zendaVex
Imports DevExpress.Xpf.Editors
Imports System.Data.Objects
Imports norbeno
Imports DevExpress.Xpf.LayoutControl

Public Class ucContrato
Implements IApCabLin
    ''' <summary>
    ''' Entity context created by ObtieneContexto; ObtienePermisos and ObtieneDataContext query it,
    ''' so they fail if called before it is set.
    ''' </summary>
    Private bd As parlamentoEntities

    ''' <summary>
    ''' Host editor handed in through EstableceApCabLin; WithEvents lets the handler below receive
    ''' its ValidarControl events.
    ''' </summary>
    Private WithEvents apCL As ApCabLin

    Private Sub uccontrato_ValidarControl(sender As Object, e As ValidationEventArgs, ByRef ev As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
        Dim propiedadesTS As PropiedadesTS = sender.parent.propiedadests
        If propiedadesTS IsNot Nothing Then
            Dim TABJUZRER As CONTRATOS = apCL.DataContext
            Select Case propiedadesTS.NombreCampo.ToLower

            End Select
        End If
    End Sub

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Contrato"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "IDCONTRATO"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "CONTRATOS"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        Me.apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As Datos.DatosConexionCliente) As ObjectContext Implements IApCabLin.ObtieneContexto
        ' Uses only the first database listed for the client connection and keeps the context in
        ' bd for the later calls.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Normal, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Permissions come from the "AP.ADMINISTRATIVOS" key for the host's current user.
        Return GestionParlamento.Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim contratos As CONTRATOS = apCL.DataContext
        Return contratos.DESCRIPCION
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim contrato As CONTRATOS
        ' A Nothing key means a new record, so an empty CONTRATOS is returned. Otherwise the key
        ' is converted to Integer, which fails for non-numeric values, and First throws when no
        ' contract has that ID.
        If ValorCampoIndice Is Nothing Then
            contrato = New CONTRATOS
        Else
            Dim idContrato As Integer = ValorCampoIndice
            contrato = (From c In bd.CONTRATOS
                             Where c.IDCONTRATO = idContrato).First
        End If
        Return contrato
    End Function


End Class
