' Provides a host tab that lists payroll records from AccionesNominas.NominasAmpliacionICO in a
' grid and offers one toolbar action that runs a bulk people load and then refills the grid. The
' host hands over the ApCabLin through EstableceApCabLin, and ObtieneContexto creates the entity
' context kept in bd. Permissions, the grid load and the bulk action all use bd, so
' ObtieneContexto must run before any of them. When the host raises Cargado, the standard edit
' buttons are hidden and the custom button is added.
Imports System.Data.Objects
Imports System.Data.Objects.SqlClient
Imports System.Data.SqlTypes
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports bdParlamento.Utilidades
Imports bdParlamento.ModuloGeneracionInformacion
Imports System.IO.StringReader
Imports System.IO.StringWriter
Imports System.Data.Objects.DataClasses
Imports Oracle.ManagedDataAccess.Client
Imports DevExpress.Xpf

Public Class ucAmpliacionJubilaciones
    Implements zendaVex.IApCabLin


    ''' <summary>
    ''' Entity context created only in ObtieneContexto; the permission lookup, the grid load and the
    ''' bulk load all share it.
    ''' </summary>
    Private bd As bdParlamento.parlamentoEntities
    <ComponentModel.Browsable(False)>
    Public WithEvents apCL As zendaVex.ApCabLin

    ''' <summary>
    ''' Hides the host's Guardar, Eliminar and Nuevo buttons and its status item, so the added bulk
    ''' load button is the only action this tab puts on the toolbar.
    ''' </summary>
    Private Sub apCL_Cargado() Handles apCL.Cargado
        apCL.ContenedorCL.btGuardar.IsVisible = False
        apCL.ContenedorCL.btEliminar.IsVisible = False
        apCL.ContenedorCL.btNuevo.IsVisible = False
        apCL.ContenedorCL.siEstado.IsVisible = False


        Dim btCargaMasivaAsistentes As New Bars.BarButtonItem
        btCargaMasivaAsistentes.Name = "btCargaMasivaGrupo"
        btCargaMasivaAsistentes.Glyph = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v23.2;component/GrayScaleImages/Arrows/Panel_16x16.png"))
        btCargaMasivaAsistentes.Hint = "Carga grupo"
        btCargaMasivaAsistentes.IsEnabled = True
        ' The item must be registered in the manager's Items before the link on the first bar can
        ' resolve it through BarItemName, which is set to the button's Name.
        apCL.ContenedorCL.BarraBotones.Items.Add(btCargaMasivaAsistentes)
        Dim ilCargaMasivaAsistentes As New Bars.BarButtonItemLink
        ilCargaMasivaAsistentes.Name = "ilCargaMasivaGrupo"
        ilCargaMasivaAsistentes.BarItemName = btCargaMasivaAsistentes.Name
        apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Add(ilCargaMasivaAsistentes)
        AddHandler btCargaMasivaAsistentes.ItemClick, AddressOf btCargaMasivaAsistentes_ItemClick

    End Sub

    ''' <summary>
    ''' Runs the bulk load on the shared context, then calls ObtieneDataContext so the grid is
    ''' queried again afterwards.
    ''' </summary>
    Private Sub btCargaMasivaAsistentes_ItemClick(sender As Object, e As Bars.ItemClickEventArgs)
        Section.CargarPersonasHastaJubilacion(bd)
        ObtieneDataContext(Nothing, True)
    End Sub


    Public Property ucDatosGeneracion As frmGeneraciones

    Public Function ObtieneContexto(ByVal dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext _
        Implements zendaVex.IApCabLin.ObtieneContexto
        ' Only the first database in the connection data is used.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0))
        Return bd
    End Function

    Public Function ObtienePermisos() As zendaVex.Permisos Implements zendaVex.IApCabLin.ObtienePermisos
        ' Permissions are resolved under the "AP.ADMINISTRATIVOS" key for the user id held by the
        ' host's apCL.dsc.
        Return bdParlamento.ModuloGeneracionInformacion.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public ReadOnly Property Titulo As String Implements zendaVex.IApCabLin.Titulo
        Get
            Return "Incremento 2%"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements zendaVex.IApCabLin.CampoIndice
        Get
            ' No index field, because ObtieneDataContext ignores ValorCampoIndice.
            Return ""
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements zendaVex.IApCabLin.NombreTablaBase
        Get
            Return "NOMINAS"
        End Get
    End Property


    Public Sub EstableceApCabLin(ByVal ApCabLin As zendaVex.ApCabLin) Implements zendaVex.IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneTituloPestaña() As String Implements zendaVex.IApCabLin.ObtieneTituloPestaña
        Return "Asistentes"
    End Function

    ''' <summary>
    ''' Ignores both arguments, binds the grid directly to the query result and returns Nothing.
    ''' </summary>
    Public Function ObtieneDataContext(ByVal ValorCampoIndice As Object, Optional ByVal BackGround As Boolean = False) As Object Implements zendaVex.IApCabLin.ObtieneDataContext

        gcPersonasAsistentes.ItemsSource = AccionesNominas.NominasAmpliacionICO(bd)


    End Function

    Public Overloads Sub EstableceOrigenDatosAuxiliares(Optional ByVal BackGround As Boolean = False) Implements zendaVex.IApCabLin.EstableceOrigenDatosAuxiliares

    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' Pushes the current selection into DatosClase under "Asistentes"; an empty selection leaves
    ''' the previously stored value untouched.
    ''' </summary>
    Private Sub gcPersonasAsistentes_SelectionChanged(sender As Object, e As DevExpress.Xpf.Grid.GridSelectionChangedEventArgs)
        If gcPersonasAsistentes.ElementosSeleccionados.Count > 0 Then
            DatosClase.SetEditValue("Asistentes", gcPersonasAsistentes.ElementosSeleccionados, Nothing)
        End If
    End Sub

End Class
