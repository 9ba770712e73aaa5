' Exports loan balances for a chosen payroll from a user control hosted by the ApCabLin framework
' through IApCabLin. The host hands over its ApCabLin in EstableceApCabLin and a connection in
' ObtieneContexto, which sets bd. ObtienePermisos and EstableceOrigenDatosAuxiliares both read bd,
' so ObtieneContexto must run before them. When Cargado fires, the standard editing buttons are
' hidden and one toolbar button is added. Clicking it takes the payroll selected in cbNomina,
' builds a file through SaldoPrestamos and opens it.
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports System.Data.Objects
Imports bdParlamento
Imports DevExpress.Data
Imports zendaVex
Imports norbeno.Extensiones
Imports DevExpress.Spreadsheet
Imports System.Drawing

Public Class ucSaldoDePrestamos
    Implements zendaVex.IApCabLin
    ''' <summary>
    ''' Set only in ObtieneContexto, so it stays Nothing until the host calls that method.
    ''' </summary>
    Dim bd As parlamentoEntities

    ''' <summary>
    ''' WithEvents is required for the Handles apCL.Cargado clause below.
    ''' </summary>
    Private WithEvents apCL As zendaVex.ApCabLin
    Friend _idNomina As Integer
    Dim ObtieneDataContextEstablecido As Boolean
    Friend _NominaLiquidacion As String
    Dim comparacion As ComparadorNomina

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Saldo de Prestamos"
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
        Me.apCL = ApCabLin
    End Sub
    Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As ObjectContext Implements IApCabLin.ObtieneContexto
        ' Only the first database listed in the connection data is used.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Normal, "", "")

        Return bd
    End Function
    Function ObtienePermisos() As zendaVex.Permisos Implements IApCabLin.ObtienePermisos
        ' Permissions are read for the "AP.ADMINISTRATIVOS" key and the host's current user; this
        ' fails if bd has not been set yet.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Me.apCL.dsc.idUsuario)
    End Function
    Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña

        Return ""
    End Function
    Private Sub apCL_Cargado() Handles apCL.Cargado

        ' Save, delete, new and the status item are hidden, leaving the export button as the only
        ' action.
        Me.apCL.ContenedorCL.btGuardar.IsVisible = False
        Me.apCL.ContenedorCL.btEliminar.IsVisible = False
        Me.apCL.ContenedorCL.btNuevo.IsVisible = False
        Me.apCL.ContenedorCL.siEstado.IsVisible = False

        '-----------------------------------------------------------------------------------------------------------
        Dim btSaldoDePrestamos As New DevExpress.Xpf.Bars.BarButtonItem With {.Name = "btSaldoDePrestamos",
          .Glyph = New BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v23.2;component/GrayScaleImages/Arrows/Next_16x16.png")),
          .Hint = "CalculaSaldoDePrestamos",
          .IsEnabled = True}

        ' The item must be registered in Items before the link below refers to it by BarItemName;
        ' the link is what shows it in the first bar.
        Me.apCL.ContenedorCL.BarraBotones.Items.Add(btSaldoDePrestamos)

        Dim ILbtSaldoDePrestamos As New DevExpress.Xpf.Bars.BarButtonItemLink With {.Name = "ilSaldoDePrestamos",
                                                                                    .BarItemName = btSaldoDePrestamos.Name}
        Me.apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Add(ILbtSaldoDePrestamos)

        AddHandler btSaldoDePrestamos.ItemClick, AddressOf SaldoDePrestamos_ItemClick

    End Sub

    Sub EstableceOrigenDatosAuxiliares(Optional ByVal BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        ' Only payrolls whose type code is "TIPONOM.N" are listed, newest year and month first,
        ' with ties ordered by description.
        Dim q = (From n In bd.NOMINAS
                 Where n.ENUMERACIONES1.CODIGO = "TIPONOM.N"
                 Order By n.AÑO Descending,
                         n.MES Descending,
                         n.ENUMERACIONES.DESCRIPCION).ToList

        cbNomina.ItemsSource = q

    End Sub
    Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext

    End Function
    Private Sub SaldoDePrestamos_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        Try
            ' With no payroll selected or a non-numeric value, this throws and the Catch below
            ' shows the message.
            Dim idNomina As Integer = Integer.Parse(Me.cbNomina.EditValue)
            ' The sheet is built and written by SaldoPrestamos.GeneraSaldoPrestamos (this handler's code, moved there unchanged).
            Dim fichero As String = SaldoPrestamos.GeneraSaldoPrestamos(bd, idNomina)


            ' The generated path is opened with the application associated with its file type.
            System.Diagnostics.Process.Start(fichero)

        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub
End Class
