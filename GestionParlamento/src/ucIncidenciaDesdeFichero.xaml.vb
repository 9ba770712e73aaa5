' A WPF screen for the ApLineas host that loads incidences from a user-chosen text file into a
' selected payroll and shows them in a grid. The host hands over its ApLineas instance, gets a
' database context from ObtieneContexto, then has EstableceDataContext fill the payroll and
' concept pickers. When the host raises Cargado, the code hides the standard toolbar buttons and
' adds one import button. Clicking that button reads the file through
' AccionesNominas.IncorporaIncidencias, shows the returned rows and saves the context.
Imports System.Data.Objects
Imports System.Linq
Imports System.Linq.Expressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.LayoutControl
Imports bdParlamento
Imports norbeno.Datos
Imports zendaVex
Imports Microsoft.Win32
Imports System.IO

Public Class ucIncidenciaDesdeFichero
    Implements IApLineas
    ''' <summary>
    ''' Payroll id to preselect in the destination picker. When it is Nothing, the picker starts
    ''' empty.
    ''' </summary>
    Friend idnomina As Integer?
    ''' <summary>
    ''' Assigned only in ObtieneContexto, so that call must come before the methods that query or
    ''' save through it.
    ''' </summary>
    Private bd As parlamentoEntities
    Private WithEvents ApLineas As zendaVex.ApLineas

    Private Sub apLineas_Cargado() Handles ApLineas.Cargado
        Me.ApLineas.ContenedorL.btImprimirPlantilla.IsVisible = False
        Me.ApLineas.ContenedorL.btAcciones.IsVisible = False
        Me.ApLineas.ContenedorL.btActualizar.IsVisible = False
        Me.ApLineas.ContenedorL.btEliminar.IsVisible = False
        Me.ApLineas.ContenedorL.btInvertir.IsVisible = False
        Me.ApLineas.ContenedorL.btNuevo.IsVisible = False
        Me.ApLineas.ContenedorL.btSeleccionar.IsVisible = False
        ' The link below adds this button to the first toolbar bar. The click handler is attached
        ' last.
        Dim redondear As New BarButtonItem With {.Name = "btIncorporacionIncidenciaDesdeFichero", .Glyph = New BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v23.2;component/GrayScaleImages/Arrows/Next_16x16.png")),
            .Hint = "Incorporar Incidencia Desde Fichero", .IsEnabled = True}
        Me.ApLineas.ContenedorL.BarraBotones.Items.Add(redondear)
        Dim ilgenerar As New BarButtonItemLink With {.Name = "ilGenerar", .BarItemName = redondear.Name}
        Me.ApLineas.ContenedorL.BarraBotones.Bars(0).ItemLinks.Add(ilgenerar)
        AddHandler redondear.ItemClick, AddressOf IncorporarIncidenciaDesdeFichero_ItemClick
    End Sub

    Private Sub IncorporarIncidenciaDesdeFichero_ItemClick(sender As Object, e As ItemClickEventArgs)
        Try
            ' Checked before the dialog opens, so no file is read without a destination payroll.
            If cbNominaDestino.EditValue Is Nothing Then
                Throw New Exception("La nómina de destino es obligatoria")
            End If
            Dim openFileDlg = New OpenFileDialog()
            Dim result = openFileDlg.ShowDialog()
            ' ShowDialog returns a nullable Boolean. Cancel gives False and closing gives Nothing,
            ' and in both cases nothing is read or saved.
            If result = True Then
                Using reader As TextReader = File.OpenText(openFileDlg.FileName)
                Dim linea As String = ""
                Dim linea2 As String = ""
                Dim ion As Integer = Integer.Parse(cbNominaDestino.EditValue)
                ' First throws if no payroll has this id, which ends the import before any rows
                ' are built.
                Dim nom As NOMINAS = (From x In bd.NOMINAS Where x.IDNOMINAS = ion).First
                Dim incidenciasI As New List(Of INCIDENCIAS)
                Dim idConcepto As Integer = cbConceptos.EditValue
                Dim ceg As CONCEPTOSGENERALES = bd.CONCEPTOSGENERALES.First(Function(x) x.IDCONCEPTOSGENERALES = idConcepto)
                ' The open reader, the resolved payroll and concept, and the option checkboxes all
                ' go to the shared routine. Its messages are shown as message boxes.
                incidenciasI.AddRange(AccionesNominas.IncorporaIncidencias(bd, reader, ion, nom, ceg, cbConceptos.EditValue, texto.EditValue, ceNominaNormal.EditValue, ceNominaSeguriadSocial.EditValue,
                    ceCotizaSeguridadSocial.EditValue, ceSustituyeConcepto.EditValue, ceIRPFFicha.EditValue, Sub(t) MessageBox.Show(t)))
                gcIncidencias.ItemsSource = incidenciasI
                reader.Close()
                End Using
                ' Runs only after the file is closed, so any changes made during the import are
                ' saved in one call.
                bd.SaveChanges()
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    Private Sub apCL_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles ApLineas.EjecutarAccion
    End Sub

    Public Sub EstableceApLin(ApLin As zendaVex.ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        ' Only payrolls whose ENUMERACIONES1 belongs to group "TIPONOM" are listed. They are
        ' ordered newest year and month first, then by description.
        Dim nominasLista = (From n In bd.NOMINAS Where n.ENUMERACIONES1.GRUPOSENUMERACIONES.GRUPO = "TIPONOM" Order By n.AÑO Descending, n.MES Descending, n.ENUMERACIONES.DESCRIPCION).ToList
        cbNominaDestino.ItemsSource = nominasLista
        If idnomina IsNot Nothing Then
            cbNominaDestino.EditValue = idnomina
        End If
        Dim conceptos = (From conceptosgenerales In bd.CONCEPTOSGENERALES Order By conceptosgenerales.DESCRIPCION).ToList
        cbConceptos.ItemsSource = conceptos
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "INCIDENCIAS"
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo
    End Sub

    ''' <summary>
    ''' Reports the payroll id as the index field, although the base table is INCIDENCIAS.
    ''' </summary>
    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDNOMINAS"
    End Function

    Public Function ObtieneContexto(dcn As DatosConexionCliente) As ObjectContext Implements IApLineas.ObtieneContexto
        ' Connects to the first database listed in the connection data and logs only errors.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Errores, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        ' Permissions are for the "AP.ADMINISTRATIVOS" key and the host's current user, so
        ' ApLineas and bd must both be set.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Me.ApLineas.dsc.idUsuario)
    End Function

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gcIncidencias
    End Function

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Incorporar incidencia desde fichero"
        End Get
    End Property
End Class
