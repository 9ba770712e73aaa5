' Hosts a pay-calculation screen inside an ApCabLin container through the IApCabLin contract. The
' container passes itself in through EstableceApCabLin. It then calls ObtieneContexto, which opens
' the bd connection that ObtienePermisos and EstableceOrigenDatosAuxiliares query, so that call
' must come first. When the container raises Cargado, the standard save, delete, new and state
' items are hidden and a calculate button is added to the toolbar. Setting up the auxiliary data
' fills in default date bounds and the person-type list.
Imports bdParlamento
Imports zendaVex
Imports norbeno
Imports System.Data.Objects
Imports System.Data.Objects.DataClasses
Imports System.Windows.Media.Imaging
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Bars

Partial Public Class ucCalculoparapagas
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin
    ''' <summary>
    ''' Created by ObtieneContexto and used by every later query in this control.
    ''' </summary>
    Dim bd As parlamentoEntities
    Friend _idNomina As Integer
    Dim ObtieneDataContextEstablecido As Boolean

    Friend _NominaLiquidacion As String
    Dim comparacion As ComparadorNomina

#Region "Referencias a los objetos del formulario"
    ''' <summary>
    ''' WithEvents lets apCL_Cargado attach to the container's Cargado event through Handles.
    ''' </summary>
    Private WithEvents apCL As ApCabLin
#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "IApCabLin"
    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Calculo para pagas"
        End Get
    End Property

    Public ReadOnly Property CampoIndice() As String Implements IApCabLin.CampoIndice
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return ""
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Info, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Checks rights under the "AP.ADMINISTRATIVOS" key for the container's current user, so
        ' both bd and apCL must already be set.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Private Sub apCL_Cargado() Handles apCL.Cargado
        apCL.ContenedorCL.btGuardar.IsVisible = False
        apCL.ContenedorCL.btEliminar.IsVisible = False
        apCL.ContenedorCL.btNuevo.IsVisible = False
        apCL.ContenedorCL.siEstado.IsVisible = False


        Dim btImportarCierre As New BarButtonItem With {.Name = "btCalcular", .Glyph = New BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v23.2;component/GrayScaleImages/Arrows/Next_16x16.png")), .Hint = "CalculaNomina", .IsEnabled = True}
        apCL.ContenedorCL.BarraBotones.Items.Add(btImportarCierre)

        ' The link finds its button through BarItemName, so this must match the button's Name set
        ' above.
        Dim ilImportarCierre As New BarButtonItemLink With {.Name = "ilCalcular", .BarItemName = btImportarCierre.Name}

        apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Add(ilImportarCierre)

        AddHandler btImportarCierre.ItemClick, AddressOf Calcular_ItemClick


    End Sub

    Public Function ObtieneTituloPestaña() As String Implements zendaVex.IApCabLin.ObtieneTituloPestaña
        Return ""
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        Dim nominas = (From n In bd.NOMINAS Where n.ENUMERACIONES1.CODIGO = "TIPONOM.P" Order By n.AÑO Descending, n.MES, n.ENUMERACIONES.DESCRIPCION).ToList()

        ' Defaults to the first day of the month six months back, so a call made in March gives 1
        ' September.
        deFechaInicio.EditValue = DateSerial(Year(DateTime.Now.AddMonths(-6)), Month(DateTime.Now.AddMonths(-6)), 1)
        ' Day 0 of the next month is the last day of the previous month: in March, month 2 plus 1
        ' gives 3, and day 0 gives the end of February, leap years included.
        deFechaFin.EditValue = DateSerial(Year(DateTime.Now.AddMonths(-1)), Month(DateTime.Now.AddMonths(-1)) + 1, 0)

        cbTipoPersona.ItemsSource = (From x In bd.ENUMERACIONES Where x.GRUPOSENUMERACIONES.GRUPO = "GRUPER").ToList()
    End Sub
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext


    End Function

#End Region


End Class
