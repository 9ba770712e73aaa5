' A WPF user control that plugs into an ApCabLin header/line host through IApCabLin to offer a
' productivity payroll calculation screen. The host hands over its ApCabLin through
' EstableceApCabLin and gets the database context from ObtieneContexto. That context, kept in bd,
' is what ObtienePermisos and EstableceOrigenDatosAuxiliares query. When the host raises Cargado,
' the control hides the standard save, delete, new and status items and adds a calculate button
' wired to Calcular_ItemClick. ObtieneDataContext returns Nothing, so no record is bound to the
' control.
Imports System.Data.Objects.DataClasses
Imports DevExpress.Mvvm.Native
Imports DevExpress.Xpf.Editors
Imports Renci.SshNet.Messages
Imports norbeno.parl
Imports zendaVex

Partial Public Class ucCalculoProductividad
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin
    Private bd As bdParlamento.parlamentoEntities
    ''' <summary>
    ''' Declared WithEvents so that apCL_Cargado can handle its Cargado event through a Handles
    ''' clause.
    ''' </summary>
    Private WithEvents apCL As ApCabLin
    Friend _idNomina As Integer
    Dim ObtieneDataContextEstablecido As Boolean
    Friend _NominaLiquidacion As String
    Dim comparacion As ComparadorNomina

    Public Sub New()
        InitializeComponent()
    End Sub

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Calculo Productividad"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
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

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' Opens the connection against the first database listed in the connection data and keeps
        ' it in bd for the later queries.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.basesdatos(0), bdParlamento.NivelLogs.Normal, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Depends on ObtieneContexto having set bd and on EstableceApCabLin having set apCL.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Return ""
    End Function

    Private Sub apCL_Cargado() Handles apCL.Cargado
        apCL.ContenedorCL.btGuardar.IsVisible = False
        apCL.ContenedorCL.btEliminar.IsVisible = False
        apCL.ContenedorCL.btNuevo.IsVisible = False
        apCL.ContenedorCL.siEstado.IsVisible = False

        Dim btCalcular As New DevExpress.Xpf.Bars.BarButtonItem()
        btCalcular.Name = "btCalcular"
        btCalcular.Glyph = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v23.2;component/GrayScaleImages/Arrows/Next_16x16.png"))
        btCalcular.Hint = "CalculaNomina"
        btCalcular.IsEnabled = True
        apCL.ContenedorCL.BarraBotones.Items.Add(btCalcular)

        Dim ilCalcular As New DevExpress.Xpf.Bars.BarButtonItemLink
        ilCalcular.Name = "ilCalcular"
        ilCalcular.BarItemName = btCalcular.Name
        ' The button appears in the first bar only through this link, which finds it by name, so
        ' it must match the Name given above.
        CType(apCL.ContenedorCL.BarraBotones.Bars(0), DevExpress.Xpf.Bars.Bar).ItemLinks.Add(ilCalcular)
        AddHandler btCalcular.ItemClick, AddressOf Calcular_ItemClick

    End Sub

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

        ' Only payrolls whose type enumeration code is "TIPONOM.P" are listed, newest year first,
        ' then by month ascending and description.
        Dim nominas As List(Of bdParlamento.NOMINAS) = (From n In bd.NOMINAS Where n.ENUMERACIONES1.CODIGO = "TIPONOM.P" Order By n.AÑO Descending, n.MES, n.ENUMERACIONES.DESCRIPCION).ToList

        cbNominaProductividad.ItemsSource = nominas
        teImporteSemestreProductividad.EditValue = 0
        ' Default range starts on the first day of the month six months back; run in July, this
        ' gives 1 January.
        deFechaInicio.EditValue = DateSerial(Year(Now.AddMonths(-6)), Month(Now.AddMonths(-6)), 1)
        ' Day 0 of the following month is the last day of the previous month. Run in January, the
        ' month becomes 13 and rolls into the current year, giving 31 December of the year before.
        deFechaFin.EditValue = DateSerial(Year(Now.AddMonths(-1)), Month(Now.AddMonths(-1)) + 1, 0)

    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Return Nothing
    End Function

End Class
