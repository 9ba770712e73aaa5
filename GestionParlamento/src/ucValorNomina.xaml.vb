' Edits a single VALORESNOMINA record as the header part of an ApCabLin screen, supplying its
' title, key field IDVALNOMINA and base table name. The host passes its ApCabLin through
' EstableceApCabLin and calls ObtieneContexto before ObtienePermisos or ObtieneDataContext,
' because both read the bd context that ObtieneContexto creates. ObtieneDataContext yields either
' a fresh record or the stored one with the matching key.
Imports System.Data.Objects
Imports bdParlamento
Imports norbeno.Datos
Imports zendaVex
Imports zendaVex.Utilidades

Public Class ucValorNomina
    Implements IApCabLin

    Private bd As parlamentoEntities

    Private WithEvents apCL As ApCabLin

    Private Sub uccontrato_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ev As zendaVex.ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
        Dim Prop As PropiedadesTS = sender.parent.propiedadests
        If Prop IsNot Nothing Then
            Dim c As VALORESNOMINA = apCL.DataContext
            Dim campo = Prop.NombreCampo.ToLower
        End If
    End Sub

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "ValorNomina"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "IDVALNOMINA"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "VALORESNOMINA"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        Me.apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As ObjectContext Implements IApCabLin.ObtieneContexto
        ' Only the first database of the connection data is used, and each call replaces bd for
        ' later queries.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0))
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Looks up permissions under the fixed key AP.ADMINISTRATIVOS for the session user held by
        ' apCL, so EstableceApCabLin must already have run.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim c As VALORESNOMINA = apCL.DataContext
        Return c.FECHAINCIO.Value
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim v As VALORESNOMINA
        ' A Nothing key means a new record, so an empty VALORESNOMINA that is not attached to bd
        ' is returned.
        If ValorCampoIndice Is Nothing Then
            v = New VALORESNOMINA
        Else
            Dim id As Integer = ValorCampoIndice
            ' The key is first converted to Integer, and First throws when no row has that key.
            v = (From c In bd.VALORESNOMINA Where c.IDVALNOMINA = id).First
        End If
        Return v
    End Function

End Class
