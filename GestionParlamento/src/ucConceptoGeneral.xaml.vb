Imports bdParlamento
Imports zendaVex

''' <summary>
''' Editor of one CONCEPTOSGENERALES row (payroll concept), opened by ucConceptosGenerales.
''' </summary>
Public Class ucConceptoGeneral
    Implements IApCabLin

    ''' <summary>
    ''' Only ObtieneContexto assigns bd; ObtienePermisos, ObtieneDataContext and the after-save
    ''' handler all query it, so that call has to come first.
    ''' </summary>
    Private bd As parlamentoEntities

    Private WithEvents apCL As ApCabLin

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "ConceptoGeneral"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "IDCONCEPTOSGENERALES"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "CONCEPTOSGENERALES"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        Me.apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As ObjectContext Implements IApCabLin.ObtieneContexto
        ' Only the first database of the connection is used.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Normal, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        ' The tab title is the description of the concept now held in apCL.DataContext.
        Dim c As CONCEPTOSGENERALES = apCL.DataContext
        Return c.DESCRIPCION
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        ' With no key value, a new unsaved concept is returned, so the editor opens blank for
        ' creating one.
        If ValorCampoIndice Is Nothing Then Return New CONCEPTOSGENERALES
        Dim id As Integer = CInt(ValorCampoIndice)
        ' First throws if no row has this id, so a stale or wrong key ends in an exception instead
        ' of an empty editor.
        Return (From c In bd.CONCEPTOSGENERALES Where c.IDCONCEPTOSGENERALES = id).First
    End Function

    Private Sub apCL_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, Cancelar As Boolean) Handles apCL.DespuesGuardar
        ' A new concept's IDCONCEPTOGENERAL is its own key, as the seed writes it: the payroll engine finds a merged
        ' line's concept by it.
        Dim c As CONCEPTOSGENERALES = apCL.DataContext
        ' This runs after the save, so the row's own key is already there to copy. A value that is
        ' already set is kept, so later saves leave it alone. The copied value only reaches the
        ' database through this second SaveChanges.
        If c.IDCONCEPTOGENERAL Is Nothing Then
            c.IDCONCEPTOGENERAL = c.IDCONCEPTOSGENERALES
            bd.SaveChanges()
        End If
    End Sub

End Class
