' Edits a single LEGISLATURAS record for the ApCabLin object stored through EstableceApCabLin.
' ObtieneContexto creates the entity context bd, which ObtieneDataContext and ObtienePermisos
' query, so it has to run first. ObtieneDataContext either builds a new record or loads the one
' whose IDLEGISLATURA matches. The tab title and the validation handler both read the record back
' from apCL.DataContext.
Imports bdParlamento
Imports zendaVex
Imports norbeno
Imports System.Linq

Public Class ucLegislatura
    Implements zendaVex.IApCabLin
    Dim bd As parlamentoEntities

    Private WithEvents apCL As ApCabLin
    Private Sub ucpersona_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ev As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
        Dim pTS As PropiedadesTS = sender.parent.propiedadests
        If Not pTS Is Nothing Then
            Dim old As LEGISLATURAS = apCL.DataContext
            Select Case pTS.NombreCampo.ToLower
            End Select
        End If
    End Sub
    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Legislatura"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "IDLEGISLATURA"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "LEGISLATURAS"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Errores)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim mmr As LEGISLATURAS = apCL.DataContext
        ' NUMERO is read through Value, so the record must have a number before the title is
        ' requested; the integer is converted to the returned string.
        Return mmr.NUMERO.Value
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim reg As LEGISLATURAS
        ' Nothing means a new record: it is created but not added to bd here.
        If ValorCampoIndice Is Nothing Then
            reg = New LEGISLATURAS
        Else
            Dim idLegislatura = CType(ValorCampoIndice, Integer)
            ' First throws when no legislature has that id, rather than returning Nothing.
            reg = (From c In bd.LEGISLATURAS Where c.IDLEGISLATURA = idLegislatura).First
        End If
        Return reg
    End Function

End Class
