Imports zendaVex
Imports bdParlamento
Imports norbeno.Datos
Imports norbeno
Imports System.Data.Objects

Partial Public Class ucTramoSiltra
    Implements IApCabLin

    ''' <summary>
    ''' Period id given to the constructor; ObtieneDataContext passes it with the index value so
    ''' each tranche lookup uses this period.
    ''' </summary>
    Friend _idPeriodoSiltra
    ''' <summary>
    ''' Set only by ObtieneContexto and read by every other data call here, so it stays Nothing
    ''' until that call has run.
    ''' </summary>
    Dim bd As parlamentoEntities

    ''' <summary>
    ''' Set through EstableceApCabLin; its DataContext gives the tab title and its dsc.idUsuario is
    ''' used for permissions.
    ''' </summary>
    Private WithEvents apCL As ApCabLin

    ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Tramo Siltra"
        End Get
    End Property
    ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "IDTRAMOSILTRA"
        End Get
    End Property
    ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "TRAMOSSILTRA"
        End Get
    End Property
    Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub
    Function ObtieneContexto(dcn As DatosConexionCliente) As ObjectContext Implements IApCabLin.ObtieneContexto
        ' Each call opens a new context on the first database in the connection data and replaces
        ' any earlier bd.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Normal, "", "")
        Return bd
    End Function
    Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Reads bd, so ObtieneContexto must have run first. apCL must already be set through
        ' EstableceApCabLin.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function
    Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        ' CType throws if DataContext is not a TRAMOSSILTRA; a tranche with id 7 gives the tab
        ' title "7".
        Dim TramoSiltra As TRAMOSSILTRA = CType(apCL.DataContext, TRAMOSSILTRA)
        Return CStr(TramoSiltra.IDTRAMOSILTRA)
    End Function
    Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        ' Needs bd from ObtieneContexto. Tranche types are sorted by description, but the two
        ' enumeration lists keep query order.
        cbTipoTramo.ItemsSource = (From tipoTramo In bd.TIPOSTRAMOS Order By tipoTramo.DESCRIPCION).ToList
        ' Both enumeration lists are filtered by their group code through the GRUPOSENUMERACIONES
        ' navigation.
        cbTipoPeriodoTramo.ItemsSource = (From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPPERTRAM").ToList
        cbTipoLiquidacion.ItemsSource = (From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPLIQ").ToList
    End Sub

    Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        ' Uses the bd opened by ObtieneContexto together with the period stored at construction.
        Return ReglasTramoSiltra.ObtieneTramo(bd, _idPeriodoSiltra, ValorCampoIndice)
    End Function

    Sub New(idPeriodoSiltra As Integer)
        ' The period is stored before InitializeComponent, so it is already set when the XAML
        ' loads.
        _idPeriodoSiltra = idPeriodoSiltra
        InitializeComponent()
    End Sub
End Class
