Imports System.Windows.Controls
Imports zendaVex
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Editors
Imports bdParlamento
Imports System.Data.Objects
Imports DevExpress.Spreadsheet

''' <summary>
''' User control, hosted by an ApCabLin container, that offers one action: computing seniority into
''' a spreadsheet. The host passes itself through EstableceApCabLin and builds the database context
''' through ObtieneContexto, which stores it in bd for the permission check and the calculation.
''' When the container raises Cargado, the control hides the record buttons and adds a calculation
''' button. EstableceOrigenDatosAuxiliares sets the base date to today. Clicking the button
''' generates the workbook from bd and that date, saves it as ANTIGUEDAD.xls in a chosen folder and
''' opens it.
''' </summary>
Public Class ucAntiguedad
    Implements IApCabLin


    ''' <summary>
    ''' Set only in ObtieneContexto; both ObtienePermisos and Calcular_ItemClick read it.
    ''' </summary>
    Private bd As parlamentoEntities
    Private WithEvents apCL As ApCabLin
    Friend _idNomina As Integer
    Private ObtieneDataContextEstablecido As Boolean

    Friend _NominaLiquidacion As String
    Private comparacion As ComparadorNomina


    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Antigüedad"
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


    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As ObjectContext Implements IApCabLin.ObtieneContexto
        ' Connects to the first database listed in dcn, with logging turned off.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.SinLogs, "", "")

        Return bd
    End Function


    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos

        ' Uses bd, so ObtieneContexto must have run first.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)

    End Function


    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Return ""
    End Function


    Private Sub apCL_Cargado() Handles apCL.Cargado

        ' Hides the generic record buttons, so the bar offers only the calculation action added
        ' below.
        apCL.ContenedorCL.btGuardar.IsVisible = False
        apCL.ContenedorCL.btEliminar.IsVisible = False
        apCL.ContenedorCL.btNuevo.IsVisible = False
        apCL.ContenedorCL.siEstado.IsVisible = False

        Dim btn As New BarButtonItem()
        btn.Name = "btCalcular"
        btn.Glyph = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v23.2;component/GrayScaleImages/Arrows/Next_16x16.png"))
        btn.Hint = "CalculaAntigüedad"
        btn.IsEnabled = True
        apCL.ContenedorCL.BarraBotones.Items.Add(btn)

        ' The item is shown on the first bar through a link that refers to it by Name, so the two
        ' names must match.
        Dim ilBorrar As New BarButtonItemLink()
        ilBorrar.Name = "ilCalcular"
        ilBorrar.BarItemName = btn.Name
        apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Add(ilBorrar)

        AddHandler btn.ItemClick, AddressOf Me.Calcular_ItemClick


    End Sub

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

        ' DateSerial drops the time of day, e.g. a run at 15:30 gives today's date at 00:00.
        deFechaBaseCalculo.EditValue = DateSerial(Year(Now), Month(Now), Now.Day)

    End Sub


    ''' <summary>
    ''' The body is empty, so the function returns Nothing and no data context is built.
    ''' </summary>
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext


    End Function

    Private Sub Calcular_ItemClick(sender As Object, e As ItemClickEventArgs)
        Try

            ' The editor's value is passed unconverted as the base date for the calculation.
            Dim Excel As Workbook = HojaAntiguedad.GeneraHoja(bd, deFechaBaseCalculo.EditValue)

            'Proceso la salida de datos
            Dim ruta As String = "C:\tmp"
            ' Cancelling the dialog leaves the default folder in place.
            Dim fol As New System.Windows.Forms.FolderBrowserDialog
            If fol.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ruta = fol.SelectedPath
            End If
            ' Any earlier ANTIGUEDAD.xls in the folder is overwritten.
            IO.File.WriteAllBytes(ruta + "\ANTIGUEDAD.xls", Excel.SaveDocument(DocumentFormat.Xls))

            ' Opens the file with the program associated with .xls; failures here, in generation
            ' or in writing reach the handler below.
            Process.Start(ruta + "\ANTIGUEDAD.xls")

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

End Class
