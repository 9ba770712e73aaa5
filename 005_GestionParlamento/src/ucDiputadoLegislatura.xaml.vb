Imports zendaVex
Imports norbeno.Datos
Imports DevExpress.Xpf.Bars
Imports DevExpress.Spreadsheet
Imports System.Windows
Imports System.IO
Imports DevExpress.Office


Public Class ucDiputadoLegislatura
    Implements IApCabLin


    Dim bd As bdParlamento.parlamentoEntities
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
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.Errores, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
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

        apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Add(ilbtGeneraFicherosDiputadoLegislatura)

        AddHandler btgeneraFicherosDiputadoLegislatura.ItemClick, AddressOf DiputadoLegislatura_ItemClick

    End Sub


    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        ' Newest legislature first.
        Dim legislaturas = (From n In bd.LEGISLATURAS Order By n.NUMERO Descending).ToList
        cbLegislatura.ItemsSource = legislaturas
        Dim directorio = My.Settings.UltimaRuta

        If Not Directory.Exists(directorio) Then directorio = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)


    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim NadaQue As Object


        Return NadaQue


    End Function

    Private Sub biVerDirectorio_Click(sender As Object, e As RoutedEventArgs)

        Try


        Catch ex As Exception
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
            Dim gxg = Integer.Parse(cbLegislatura.EditValue)

            Dim workbook As New Workbook()

            ' Crear un documento vacío para trabajar desde cero
            workbook.CreateNewDocument()
            workbook.SaveDocument("c:\tmp\DiputadosLegislatura.xlsx", DocumentFormat.Xlsx)

            Dim PERSONASLEGISLATURAS = (From n In bd.PERSONASLEGISLATURAS Where n.IDLEGISLATURA = gxg).ToList

            Dim i As Integer

            i = 1

            ' Members are grouped by their full name, so two people with the same APELLIDOSNOMBRE
            ' share one block, and the block shows the first row's NIF and identity.
            For Each xGrupoPersona In (From n In PERSONASLEGISLATURAS Order By n.PERSONAS.APELLIDOSNOMBRE).GroupBy(Function(n) n.PERSONAS.APELLIDOSNOMBRE)
                ' Obtener la primera persona asociada al grupo actual
                workbook.Worksheets(0).Cells("A" & i.ToString).Value = xGrupoPersona(0).PERSONAS.NIF
                workbook.Worksheets(0).Cells("B" & i.ToString).Value = xGrupoPersona(0).PERSONAS.APELLIDOSNOMBRE
                Dim gxh = xGrupoPersona(0).IDPERSONA

                ' Lists every term the person served, not only the selected legislature, oldest
                ' first. This makes one database query per member.
                For Each xLegislatura In (From n In bd.PERSONASLEGISLATURAS Where n.IDPERSONA = gxh Order By n.LEGISLATURAS.NUMERO).ToList

                    i += 1
                    ' Written as text so single digits keep a leading zero: 5 becomes "05", while
                    ' 12 stays "12".
                    workbook.Worksheets(0).Cells("A" & i.ToString).Value = xLegislatura.LEGISLATURAS.NUMERO.ToString.PadLeft(2, "0")
                    workbook.Worksheets(0).Cells("B" & i.ToString).Value = xLegislatura.FECHAINICIO.Value
                    ' Column C stays empty when the term has no end date. FECHAINICIO.Value throws
                    ' if the start date is missing, and the catch below shows that message.
                    If xLegislatura.FECHAFIN.HasValue Then workbook.Worksheets(0).Cells("C" & i.ToString).Value = xLegislatura.FECHAFIN.Value

                Next

                ' Leaves one blank row between members. For example, a member with two terms gets
                ' the name on row 1, terms on rows 2 and 3, and the next member starts on row 5.
                i = i + 2

            Next

            ' Replaces whatever file is already at this path.
            File.WriteAllBytes("c:\tmp\DiputadosLegislatura.xlsx", workbook.SaveDocument(DocumentFormat.Xlsx))

            Process.Start("c:\tmp\DiputadosLegislatura.xlsx")


        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

End Class
