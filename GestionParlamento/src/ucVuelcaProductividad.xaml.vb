' Lets the user pick a productivity payroll and passes a chosen file for it to
' AccionesNominas.VuelcaProductividad. The host supplies the connection through ObtieneContexto,
' which creates the bd context that every later query uses. The host also supplies the ApCabLin
' instance through EstableceApCabLin; its Cargado event hides the standard save, delete and new
' buttons and adds a calculate button. EstableceOrigenDatosAuxiliares fills the payroll combo, and
' the calculate handler reads the selection from it. No index field, table or data context is
' used, so those members return empty strings or Nothing.
Imports System.ComponentModel
Imports System.Data.Entity.Core.Common.CommandTrees.ExpressionBuilder
Imports System.Data.Objects.DataClasses
Imports System.Windows.Forms
Imports System.Windows.Media.Imaging
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.NavBar
Imports bdParlamento
Imports zendaVex

Public Class ucVuelcaProductividad
    Implements IApCabLin

    ''' <summary>
    ''' Stays Nothing until ObtieneContexto runs, so the permission check, the payroll list and the
    ''' calculate action all depend on that call coming first.
    ''' </summary>
    Private bd As bdParlamento.parlamentoEntities
    ''' <summary>
    ''' Declared WithEvents so that apCL_Cargado can handle its Cargado event; it also provides the
    ''' current user id for the permission check.
    ''' </summary>
    Private WithEvents apCL As ApCabLin
    Friend _idNomina As Integer
    Private ObtieneDataContextEstablecido As Boolean
    Friend _NominaLiquidacion As String
    Private comparacion As ComparadorNomina
    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Vuelco Productividad"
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
        ' Only the first database in the connection data is used.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Todos, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Needs both bd and apCL to be set, since the lookup uses the "AP.ADMINISTRATIVOS" key for
        ' the current user.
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

        Dim btcalcular = New BarButtonItem
        btcalcular.Name = "btCalcular"
        btcalcular.Glyph = New BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v23.2;component/GrayScaleImages/Arrows/Next_16x16.png"))
        btcalcular.Hint = "CalculaNomina"
        btcalcular.IsEnabled = True
        apCL.ContenedorCL.BarraBotones.Items.Add(btcalcular)
        Dim ilcalcular = New BarButtonItemLink
        ilcalcular.Name = "ilCalcular"
        ' The link finds its button by name, so BarItemName must equal the button's Name for the
        ' button to appear in the first bar.
        ilcalcular.BarItemName = btcalcular.Name
        apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Add(ilcalcular)
        AddHandler btcalcular.ItemClick, AddressOf Calcular_ItemClick
    End Sub

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        ' Ordering is by year descending, then month ascending, so 2024 payrolls list before 2023
        ' ones, and within a year month 1 comes before month 2.
        Dim listanomina = (From n In bd.NOMINAS Where n.ENUMERACIONES1.CODIGO = "TIPONOM.P" Order By n.AÑO Descending, n.MES, n.ENUMERACIONES.DESCRIPCION).ToList
        Me.cbNominaProductividad.ItemsSource = listanomina

    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Return Nothing
    End Function

    Private Sub Calcular_ItemClick(sender As Object, e As ItemClickEventArgs)
        Try
            Dim IdNomina As Integer
            ' An empty selection throws, and the Catch below shows that message in an error box
            ' instead of processing anything.
            If Me.cbNominaProductividad.EditValue Is Nothing Then
                Throw New Exception("La nómina de Productividad es obligatoria")
            Else
                IdNomina = Me.cbNominaProductividad.EditValue
            End If
            Dim dialogo = New OpenFileDialog
            If dialogo.ShowDialog = True Then

            End If
            ' The payroll id and the file name taken from the dialog are passed with the shared
            ' context; any exception raised in that call is shown by the Catch below.
            AccionesNominas.VuelcaProductividad(bd, IdNomina, dialogo.FileName)

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

End Class
