' Lets the user pick a NOMINAS record and a date, then produces the output of
' Informes.Transparencia for that record. The host ApCabLin drives the control through IApCabLin.
' EstableceApCabLin stores the host, and ObtieneContexto opens the entity context that every later
' query uses. EstableceOrigenDatosAuxiliares fills the combo, and the Cargado event swaps the
' standard editing buttons for a single generation button. The context must exist before the
' permission check, the combo load or the button click runs.
Imports GestionParlamento.ComparadorNomina
Imports zendaVex

Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Docking
Imports System.Data.Objects
Imports System.IO
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports DevExpress.XtraPrinting


Public Class ucTransparencia
    Implements zendaVex.IApCabLin

#Enable Warning BC42105 ' La función no devuelve un valor en todas las rutas de acceso del código

#Enable Warning BC42105 ' La función no devuelve un valor en todas las rutas de acceso del código

    ''' <summary>
    ''' Shared entity context, assigned only in ObtieneContexto and stays Nothing until the host
    ''' calls it.
    ''' </summary>
    Private bd As bdParlamento.parlamentoEntities



#Region "IApCabLin"

    ''' <summary>
    ''' Declared WithEvents so apCL_Cargado starts receiving Cargado as soon as EstableceApCabLin
    ''' assigns the host.
    ''' </summary>
    Private WithEvents apCL As zendaVex.ApCabLin
    Friend _idNomina As Integer
    Private ObtieneDataContextEstablecido As Boolean
    Friend _NominaLiquidacion As String
    Private comparacion As ComparadorNomina


    ReadOnly Property Titulo As String Implements zendaVex.IApCabLin.Titulo
        Get
            Return "Generación Ficheros para la Web de la Transparencia"
        End Get
    End Property

    ReadOnly Property CampoIndice() As String Implements IApCabLin.CampoIndice
        Get
            Return "" 'No cargo ningún conjunto de datos en el arranque
        End Get
    End Property

    ReadOnly Property NombreTablaBase As String Implements zendaVex.IApCabLin.NombreTablaBase
        Get
            Return "" 'No permite añadir ni eliminar registros
        End Get
    End Property

    Sub EstableceApCabLin(ApCabLin As zendaVex.ApCabLin) Implements zendaVex.IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements zendaVex.IApCabLin.ObtieneContexto

        ' Only the first database in the connection's list is used, and the same instance is both
        ' kept in bd and handed back to the host.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos.Item(0))
        Return bd

    End Function

    ''' <summary>
    ''' Needs bd and apCL already set, so it must run after ObtieneContexto and EstableceApCabLin.
    ''' </summary>
    Function ObtienePermisos() As Permisos Implements zendaVex.IApCabLin.ObtienePermisos
        'LLAMADA SIN BACKGROUND
        Return zendaVex.Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Function ObtieneTituloPestaña() As String Implements zendaVex.IApCabLin.ObtieneTituloPestaña

        Return ""

    End Function

    Private Sub apCL_Cargado() Handles apCL.Cargado

        ' The control edits no records, so the generic save, delete and new commands and the state
        ' indicator are hidden, leaving only the button added below.
        apCL.ContenedorCL.btGuardar.IsVisible = False
        apCL.ContenedorCL.btEliminar.IsVisible = False
        apCL.ContenedorCL.btNuevo.IsVisible = False

        apCL.ContenedorCL.siEstado.IsVisible = False


        'Creación del Botón y su referencia
        Dim biGeneraFicheroTransparencia As New DevExpress.Xpf.Bars.BarButtonItem
        biGeneraFicheroTransparencia.Name = "btTransparencia"
        biGeneraFicheroTransparencia.Glyph = New BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v23.2;component/GrayScaleImages/Arrows/Next_16x16.png"))
        biGeneraFicheroTransparencia.Hint = "GeneraFicheroTransparencia"
        biGeneraFicheroTransparencia.IsEnabled = True
        apCL.ContenedorCL.BarraBotones.Items.Add(biGeneraFicheroTransparencia)

        ' A bar item alone is not displayed; this link, whose BarItemName matches the item's Name,
        ' places it in the first bar, so BarraBotones needs at least one bar.
        Dim NewLink As New BarButtonItemLink
        NewLink.Name = "ilTransparencia"
        NewLink.BarItemName = biGeneraFicheroTransparencia.Name
        apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Add(NewLink)

        ' Each Cargado event adds a new button and attaches its own handler.
        AddHandler biGeneraFicheroTransparencia.ItemClick, AddressOf Transparencia_ItemClick

    End Sub


    ''' <summary>
    ''' The query runs synchronously whatever BackGround says, keeping only records whose
    ''' ENUMERACIONES1 code is TIPONOM.Nomina, newest year first, then by month and description.
    ''' </summary>
    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements zendaVex.IApCabLin.EstableceOrigenDatosAuxiliares


        '-- Carga de Tablas Auxiliares
        Dim listNominas = (From n In bd.NOMINAS Where n.ENUMERACIONES1.CODIGO = bdParlamento.cENUMERACIONES.TIPONOM.Nomina _
                           Order By n.AÑO Descending, n.MES, n.ENUMERACIONES.DESCRIPCION).ToList()

        'Cargo combo con nóminas o liquidaciones
        cbNomina.ItemsSource = listNominas
        ' This date is passed straight to the report when the button is clicked.
        deFecha.EditValue = Date.Now

        Dim ultimaRuta As String = My.Settings.UltimaRuta

        If Not IO.Directory.Exists(ultimaRuta) Then
            ultimaRuta = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        End If

    End Sub


    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements zendaVex.IApCabLin.ObtieneDataContext


    End Function

#End Region

    Private Sub biVerDirectorio_Click(sender As Object, e As System.Windows.RoutedEventArgs)


        Try
        Catch ex As Exception
            DXMessageBox.Show("Directorio no válido o permiso denegado", "Error")
        End Try

    End Sub


    Private Sub beDirectorioManual_DefaultButtonClick(sender As Object, e As RoutedEventArgs)


    End Sub

    Private Sub Transparencia_ItemClick(sender As Object, e As ItemClickEventArgs)
        Try
            ' EditValue must hold a numeric IDNOMINAS; an empty selection makes Parse throw, and
            ' the lookup's First throws if no record has that id.
            Dim idNomina As Integer = Integer.Parse(CStr(cbNomina.EditValue))

            'Busco la nómina con su identificador

            Dim n As bdParlamento.NOMINAS = (From x As bdParlamento.NOMINAS In bd.NOMINAS Where x.IDNOMINAS = idNomina).First

            Dim Plantilla As Integer
            ' PAGAEXTRA chooses the template: True uses TRANSPARENCIAWEB, False uses
            ' TRANSPARENCIAWEBSE; First throws if that template code is absent.
            If n.PAGAEXTRA Then
                Plantilla = (From x As bdParlamento.PLANTILLAS In bd.PLANTILLAS Where x.CODIGO = bdParlamento.cPLANTILLAS.TRANSPARENCIAWEB).First.IDPLANTILLA
            Else
                Plantilla = (From x As bdParlamento.PLANTILLAS In bd.PLANTILLAS Where x.CODIGO = bdParlamento.cPLANTILLAS.TRANSPARENCIAWEBSE).First.IDPLANTILLA
            End If

            ' The report gets the open context, the record, the template id, the host's document
            ' group and dock controller, the chosen date and an empty string.
            Informes.Transparencia(bd, n, Plantilla, apCL.GrupoDocumentos, zendaVex.Comun.dm.DockController, deFecha.EditValue, "")

        Catch ex As Exception
            ' The error is rethrown with the same message and the original kept as inner
            ' exception, so it propagates out of the click handler.
            Throw New Exception(ex.Message, ex)
        End Try

    End Sub
End Class
