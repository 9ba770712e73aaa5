Imports zendaVex
Imports norbeno.Datos
Imports DevExpress.Xpf.Bars
Imports DevExpress.Spreadsheet
Imports System.Windows
Imports System.IO
Imports DevExpress.Office


''' <summary>
''' User control that a header/line host (ApCabLin) loads through IApCabLin to produce a spreadsheet
''' of the deputies of one legislature. The host must call EstableceApCabLin and ObtieneContexto
''' before ObtienePermisos or EstableceOrigenDatosAuxiliares, because those read apCL and bd. When
''' the host raises Cargado, the control hides the standard record buttons and adds its own button.
''' Clicking it reads the legislature chosen in cbLegislatura, has
''' DiputadosLegislatura.GeneraFichero write the workbook from bd, and opens the file. No record is
''' bound, and errors are shown in message boxes instead of propagating.
''' </summary>
Public Class ucDiputadoLegislatura
    Implements IApCabLin


    ''' <summary>
    ''' Set only by ObtieneContexto; queries, permissions and GeneraFichero all use it, so it is
    ''' Nothing until the host calls that method.
    ''' </summary>
    Dim bd As bdParlamento.parlamentoEntities
    ''' <summary>
    ''' WithEvents lets apCL_Cargado handle the host's Cargado event.
    ''' </summary>
    WithEvents apCL As ApCabLin
    Friend _idNomina As Integer
    Dim ObtieneDataContextEstablecido As Boolean
    Friend _NominaLiquidacion As String
    Dim comparacion As ComparadorNomina


    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Titulo = "Generación Ficheros Diputados Legislatura"
        End Get
    End Property

    ''' <summary>
    ''' With no index field or base table, the host has no table to edit through this control.
    ''' </summary>
    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            CampoIndice = ""
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            NombreTablaBase = ""
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' Only the first database listed in dcn is opened, logging errors only.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.Errores, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Permissions are looked up under the fixed key "AP.ADMINISTRATIVOS" for the host's
        ' current user.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Return ""
    End Function

    Private Sub apCL_Cargado() Handles apCL.Cargado

        ' Hidden because the control saves, deletes and creates nothing; its only action is file
        ' generation.
        apCL.ContenedorCL.btGuardar.IsVisible = False
        apCL.ContenedorCL.btEliminar.IsVisible = False
        apCL.ContenedorCL.btNuevo.IsVisible = False
        apCL.ContenedorCL.siEstado.IsVisible = False

        'asignamos eventos a botones
        Dim btgeneraFicherosDiputadoLegislatura = New BarButtonItem
        btgeneraFicherosDiputadoLegislatura.Name = "btDiputadoLegislatura"
        btgeneraFicherosDiputadoLegislatura.Glyph = New Media.Imaging.BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v23.2;component/GrayScaleImages/Arrows/Next_16x16.png"))
        btgeneraFicherosDiputadoLegislatura.Hint = "GeneraFicheroDiputadoLegislatura"
        btgeneraFicherosDiputadoLegislatura.IsEnabled = True
        apCL.ContenedorCL.BarraBotones.Items.Add(btgeneraFicherosDiputadoLegislatura)

        Dim ilbtGeneraFicherosDiputadoLegislatura = New BarButtonItemLink

        ilbtGeneraFicherosDiputadoLegislatura.Name = "ilDiputadoLegislatura"
        ' The link finds its button by name, so the two names must match.
        ilbtGeneraFicherosDiputadoLegislatura.BarItemName = btgeneraFicherosDiputadoLegislatura.Name

        ' Adding to Items only registers the button; this link on the first bar is what displays
        ' it.
        apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Add(ilbtGeneraFicherosDiputadoLegislatura)

        ' The button is created at run time, so its click handler is attached here rather than
        ' declared.
        AddHandler btgeneraFicherosDiputadoLegislatura.ItemClick, AddressOf DiputadoLegislatura_ItemClick

    End Sub


    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        ' Newest legislature first.
        Dim legislaturas = (From n In bd.LEGISLATURAS Order By n.NUMERO Descending).ToList
        cbLegislatura.ItemsSource = legislaturas
        ' Last folder used, from user settings; it falls back to My Documents when that folder no
        ' longer exists.
        Dim directorio = My.Settings.UltimaRuta

        If Not Directory.Exists(directorio) Then directorio = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)


    End Sub

    ''' <summary>
    ''' Returns Nothing because the form binds no record and works only from cbLegislatura.
    ''' </summary>
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext


        Return Nothing


    End Function

    Private Sub biVerDirectorio_Click(sender As Object, e As RoutedEventArgs)

        Try


        Catch ex As Exception
            ' Any failure in the folder handling gets this fixed message, not the exception text.
            DevExpress.Xpf.Core.DXMessageBox.Show("Directorio no válido o permiso denegado", "Error")
        End Try
    End Sub

    Private Sub beDirectorioManual_DefaultButtonClick(sender As Object, e As RoutedEventArgs)

    End Sub

    ''' <summary>
    ''' Builds the sheet for the selected legislature, saves it and opens it with the program
    ''' associated with .xlsx files.
    ''' </summary>
    Private Sub DiputadoLegislatura_ItemClick(sender As Object, e As ItemClickEventArgs)

        Try

            ' EditValue holds the legislature ID, not its number. With nothing selected, Parse
            ' throws and the error is shown.
            Dim idLegislatura = Integer.Parse(cbLegislatura.EditValue)

            ' The sheet is built and written by DiputadosLegislatura.GeneraFichero (this routine's lines, moved there
            ' unchanged); the file is opened here.
            DiputadosLegislatura.GeneraFichero(bd, idLegislatura)

            ' This path must be the one GeneraFichero saves to; if the file is missing, Start
            ' throws and the catch below reports it.
            Process.Start("c:\tmp\DiputadosLegislatura.xlsx")


        Catch ex As Exception
            ' Only the exception message is shown; the error goes no further.
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

End Class
