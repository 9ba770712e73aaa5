' A user control, hosted by an ApCabLin container, regularizes one payroll into another: the user
' picks an origin and a destination payroll, and the resulting incidents are listed in a grid.
' ObtieneContexto must run first, because it creates the entity context in bd that
' ObtienePermisos, ObtieneDataContext and the click handler all reuse. When the container raises
' Cargado, its standard save, delete, new and state items are hidden and a runtime Regularizar
' button is added. ObtieneDataContext fills both combos with the same payroll list.
Imports System.Data.Objects

Imports bdParlamento
Imports zendaVex
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Grid

Public Class ucRegularizacionNomina
    Implements IApCabLin

    ''' <summary>
    ''' Stays Nothing until ObtieneContexto assigns it.
    ''' </summary>
    Private bd As parlamentoEntities
    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Regularización de Nomina"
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
    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind to whichever container EstableceApCabLin
    ''' assigns.
    ''' </summary>
    Private WithEvents apCL As ApCabLin

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        Me.apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As ObjectContext Implements IApCabLin.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Ninguno, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Needs both bd and apCL already set, since it reads the user id from the container's dsc.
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

        ' The item is registered in the bar's Items, then shown through a link that finds it by
        ' matching BarItemName to this Name, so the two strings must agree.
        Dim btRegularizar As New BarButtonItem
        btRegularizar.Name = "btRegularizar"
        btRegularizar.Glyph = New Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v23.2;component/GrayScaleImages/Arrows/Next_16x16.png"))
        btRegularizar.Hint = "Regularizar Nómina"
        btRegularizar.IsEnabled = True

        apCL.ContenedorCL.BarraBotones.Items.Add(btRegularizar)

        Dim ilGenerar As New BarButtonItemLink
        ilGenerar.Name = "ilGenerar"
        ilGenerar.BarItemName = btRegularizar.Name
        apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Add(ilGenerar)
        AddHandler btRegularizar.ItemClick, AddressOf Regularizar_ItemClick

    End Sub

    Private Sub Regularizar_ItemClick(sender As Object, e As ItemClickEventArgs)
        ' Whatever RegularizaNomina leaves in this string is appended to any error message.
        Dim Cadena As String = ""
        Try
            ' Either empty combo aborts before any database work, and the Catch reports the
            ' message.
            If cbNominaOrigen.EditValue Is Nothing Or cbNominaDestino.EditValue Is Nothing Then Throw New Exception("La nómina de origen y destino son obligatorias")
            ' DirectCast succeeds only on a boxed Integer; any other type throws
            ' InvalidCastException, which the Catch reports.
            Dim IDNominaOrigen As Integer = DirectCast(cbNominaOrigen.EditValue, Integer)
            Dim IDNominaDestino As Integer = DirectCast(cbNominaDestino.EditValue, Integer)
            Dim listaincidencias = AccionesNominas.RegularizaNomina(bd, IDNominaOrigen, IDNominaDestino, Cadena)
            gcIncidencias.ItemsSource = listaincidencias
            DXMessageBox.Show($"Nómina {cbNominaOrigen.Text} regularizada en {cbNominaDestino.Text}")
        Catch ex As Exception
            ' Shows the message, the stack trace and Cadena together in one box.
            DXMessageBox.Show(ex.Message + " " + ex.StackTrace + " " + Cadena, "Error")
        End Try

    End Sub

    Private Sub apCL_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
    End Sub

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
    End Sub

    Private _idNominaOrigen As Integer?
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext

        ' Keeps only payrolls whose ENUMERACIONES1 code is "TIPONOM.N", newest year and month
        ' first, then by ENUMERACIONES description.
        Dim listaNominasConsulta As List(Of NOMINAS) = (From n In bd.NOMINAS Where n.ENUMERACIONES1.CODIGO = "TIPONOM.N" Order By n.AÑO Descending, n.MES Descending, n.ENUMERACIONES.DESCRIPCION).ToList
        cbNominaOrigen.ItemsSource = listaNominasConsulta
        ' A Nothing index value converts to 0 here rather than leaving the combo empty.
        cbNominaOrigen.EditValue = CType(ValorCampoIndice, Integer)
        cbNominaDestino.ItemsSource = listaNominasConsulta
        ' Clears incidents left over from an earlier run.
        gcIncidencias.ItemsSource = New List(Of INCIDENCIAS)

        ' The controls are filled directly, so the container receives no data context.
        Return Nothing
    End Function

End Class
