Imports zendaVex
Imports System.ComponentModel
Imports DevExpress.XtraPrinting.Native
Imports DevExpress.Xpf.Editors
Imports DevExpress.Utils.Frames
Imports DevExpress.Utils
Imports DevExpress.Xpf.Core
Imports DevExpress.Printing
Imports bdParlamento
Imports DevExpress.Spreadsheet
Imports System.IO
Imports GestionParlamento.FuncionesGlobales
Imports System.Data.Objects

Public Class ucCesantia
    Implements IApCabLin

    ''' <summary>
    ''' Entity context opened by ObtieneContexto. ObtienePermisos and EstableceOrigenDatosAuxiliares
    ''' both query it, so ObtieneContexto must run before either of them.
    ''' </summary>
    Private bd As bdParlamento.parlamentoEntities
    ''' <summary>
    ''' Declared WithEvents so that apCL_Cargado is bound to the container's Cargado event as soon
    ''' as EstableceApCabLin assigns it.
    ''' </summary>
    Private WithEvents apCL As ApCabLin
    Private ObtieneDataContextEstablecido As Boolean
    Friend _NominaLiquidacion As String

    Private comparacion As ComparadorNomina

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Calculo Cesantia"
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
        bd = NuevaConexion(dcn.BasesDatos(0))
        Return bd
    End Function

    ''' <summary>
    ''' Looks up this user's permissions under the "AP.ADMINISTRATIVOS" key. It needs bd from
    ''' ObtieneContexto and apCL from EstableceApCabLin, since it reads the user id from apCL.
    ''' </summary>
    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Return ""
    End Function

    ''' <summary>
    ''' Hides the standard editing buttons and adds a calculate button. The link finds the button
    ''' through its matching Name.
    ''' </summary>
    Private Sub apCL_Cargado() Handles apCL.Cargado
        ' The screen only runs a calculation, so the container's save, delete, new and state items
        ' are hidden.
        apCL.ContenedorCL.btGuardar.IsVisible = False
        apCL.ContenedorCL.btEliminar.IsVisible = False
        apCL.ContenedorCL.btNuevo.IsVisible = False
        apCL.ContenedorCL.siEstado.IsVisible = False
        Dim _btCalcular As New DevExpress.Xpf.Bars.BarButtonItem()
        _btCalcular.Name = "btCalcular"
        _btCalcular.Glyph = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v23.2;component/GrayScaleImages/Arrows/Next_16x16.png"))
        _btCalcular.Hint = "CalculaNomina"
        _btCalcular.IsEnabled = True
        ' The button must be in the manager's Items collection first. Only then can the link added
        ' to the first bar resolve it by name.
        apCL.ContenedorCL.BarraBotones.Items.Add(_btCalcular)

        Dim _ilCalcular As New DevExpress.Xpf.Bars.BarButtonItemLink()
        _ilCalcular.Name = "ilCalcular"
        _ilCalcular.BarItemName = _btCalcular.Name
        apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Add(_ilCalcular)
        ' The handler is attached in code because the button is created at run time. If Cargado
        ' fired twice, a second button and a second handler would be added.
        AddHandler _btCalcular.ItemClick, AddressOf Calcular_ItemClick
    End Sub

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

        Dim lNominas = (From n In bd.NOMINAS Where n.ENUMERACIONES1.CODIGO = "TIPONOM.P" Order By n.AÑO Descending, n.MES Descending, n.ENUMERACIONES.DESCRIPCION).ToList()


        ' Legislatures are sorted by NUMERO, highest first, so the most recent one heads the combo
        ' list.
        Dim lLegis = (From n In bd.LEGISLATURAS Order By n.NUMERO Descending).ToList()
        cbLegislatura.ItemsSource = lLegis

        Dim ruta As String = My.Settings.UltimaRuta
        If Not IO.Directory.Exists(ruta) Then
            ruta = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        End If
        ' Day 0 of the next month is the last day of the previous month. On 15/03/2024 both dates
        ' default to 29/02/2024.
        deFechaFin.EditValue = DateSerial(Year(Now.AddMonths(-1)), Month(Now.AddMonths(-1)) + 1, 0)
        deFechaFinDipPer.EditValue = DateSerial(Year(Now.AddMonths(-1)), Month(Now.AddMonths(-1)) + 1, 0)

    End Sub


    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext

    End Function


    Private Sub Calcular_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        Try
            ' Both dates come from the defaults set in EstableceOrigenDatosAuxiliares unless the
            ' user changes them. An empty editor fails this conversion, and the Catch below
            ' reports that failure.
            Dim fechaf As Date = deFechaFin.EditValue
            Dim fechaDipPer As Date = deFechaFinDipPer.EditValue
            ' The combo's edit value is parsed as an integer. It must therefore hold a numeric
            ' legislature value, not a display text.
            Dim legislatura As Integer = Integer.Parse(cbLegislatura.EditValue)
            ' A separate context per click, so tracked leaving changes do not touch the screen's
            ' own context.
            Dim bd As parlamentoEntities = NuevaConexion(Comun.dcn.BasesDatos(0))
            ' The whole calculation happens in Cesantia.GeneraCesantia. It takes the fresh
            ' context, the legislature number and the two cutoff dates, and returns a spreadsheet
            ' workbook.
            Dim LibroLiquida As Workbook = Cesantia.GeneraCesantia(bd, legislatura, fechaf, fechaDipPer)


            ' Overwrites any existing file. A missing folder throws, and the Catch reports it.
            System.IO.File.WriteAllBytes("c:\tmp\CESANTIA2026.xls", LibroLiquida.SaveDocument(DocumentFormat.Xls))
            ' The saved file opens in the program associated with .xls. A later click overwrites
            ' the same file.
            Process.Start("c:\tmp\CESANTIA2026.xls")

        Catch ex As Exception
            ' Only the exception message is shown. Nothing is written to disk when the calculation
            ' fails, because the write comes after it.
            DXMessageBox.Show(ex.Message, "Error")

        End Try
    End Sub

End Class
