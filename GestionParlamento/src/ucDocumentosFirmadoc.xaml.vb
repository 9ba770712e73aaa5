' A WPF user control that a zendaVex.ApLineas host drives through IApLineas. The host obtains the
' Entity Framework context from ObtieneContexto, passes itself in through EstableceApLin, then
' calls EstableceDataContext to fill the grids and editors, and raises the Cargado and
' EjecutarAccion events handled here. The shared field bd is only assigned in ObtieneContexto, so
' that call must come before any member that queries it. The payroll identified by _idNomina must
' exist, because both the setup and the Cargado handler fetch it with First.
Imports System.IO
Imports System.Linq
Imports bd = bdParlamento
Imports devEx = DevExpress.Xpf
Imports devExBar = DevExpress.Xpf.Bars
Imports devExEdit = DevExpress.Xpf.Editors
Imports devExPrinting = DevExpress.XtraPrinting
Imports devExReport = DevExpress.XtraReports.UI
Imports devExWpfLayout = DevExpress.Xpf.LayoutControl
Imports devExWpfRender = DevExpress.XtraPrinting
Imports Renci.SshNet

Partial Public Class ucDocumentosFirmadoc
    Inherits System.Windows.Controls.UserControl
    Implements zendaVex.IApLineas

#Region "Declaraciones Clase"
    ''' <summary>
    ''' Context shared by every query in the control; it stays Nothing until ObtieneContexto runs.
    ''' </summary>
    Dim bd As bdParlamento.parlamentoEntities

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below attach once EstableceApLin assigns the
    ''' host.
    ''' </summary>
    WithEvents apLineas As zendaVex.ApLineas
    Dim ElementosSeleccionados As zendaVex.SelectionHelper(Of Integer)
    Friend _idNomina As Integer
    ''' <summary>
    ''' Picks which enumeration group fills the document grid; only LIQUIDACIONES, NOMINAS and
    ''' SEGSOC are handled, and anything else throws during setup.
    ''' </summary>
    Private _Tipo As String
#End Region

#Region "Implementación de interface IAPLineas"
    Public ReadOnly Property NombreTablaBase As String Implements zendaVex.IApLineas.NombreTablaBase
        Get
            Return "ENUMERACIONES"
        End Get
    End Property

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements zendaVex.IApLineas.ObtieneContexto
        ' Connects to the first database in the connection data with logging set to NINGUNO.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.NINGUNO, "", "")
        Return bd
    End Function

    Public Function ObtieneCampoIndice() As String Implements zendaVex.IApLineas.ObtieneCampoIndice
        Return "IDENUMERACION"
    End Function
    Public Sub Nuevo() Implements zendaVex.IApLineas.Nuevo

    End Sub


    Public Sub EstableceApLin(ApLin As zendaVex.ApLineas) Implements zendaVex.IApLineas.EstableceApLin
        apLineas = ApLin
    End Sub


    Public Function ObtienePermisos() As zendaVex.Permisos Implements zendaVex.IApLineas.ObtienePermisos
        Dim permiso As zendaVex.Permisos
        ' Takes the user's rights on AP.ADMINISTRATIVOS, then always switches off deleting and
        ' adding rows, whatever those rights allow.
        permiso = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apLineas.dsc.idUsuario)

        permiso.Eliminar = False
        permiso.Nuevos = False

        Return permiso
    End Function


    Private Sub apLineas_Cargado() Handles apLineas.Cargado
        ' First throws if no payroll has id _idNomina.
        lgFiltro.Header = $"Generación Documentos para Firmadoc Nómina: {bd.NOMINAS.First(Function(x) x.IDNOMINAS = _idNomina).DESCRIPCION}"

        apLineas.ContenedorL.btSeleccionar.IsVisible = False
        apLineas.ContenedorL.btInvertir.IsVisible = False
    End Sub

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional ByVal BackGround As Boolean = False) Implements zendaVex.IApLineas.EstableceDataContext
        Dim lstTipos As New List(Of TipoPersonal)
        Dim tipo As TipoPersonal

        Dim lstAcciones As New List(Of zendaVex.Accion)

        ' The only action offered; its id 1 is what apLineas_EjecutarAccion maps to
        ' GenerarFicheros.
        lstAcciones.Add(New zendaVex.Accion With {.idAccion = 1, .Descripcion = "GENERAR FICHEROS SELECCIONADOS"})

        apLineas.ContenedorL.cbAcciones.ItemsSource = lstAcciones
        apLineas.ContenedorL.beAcciones.EditValue = lstAcciones.First.idAccion

        Dim lstEnumeraciones = (From X In bd.ENUMERACIONES
                                Where X.GRUPOSENUMERACIONES.GRUPO = "TIPPER").ToList

        For Each enumeracion In lstEnumeraciones
            tipo = New TipoPersonal() With {.id = enumeracion.IDENUMERACION, .Tipo = enumeracion.DESCRIPCION}
            lstTipos.Add(tipo)
        Next
        Me.gcTipo.ItemsSource = lstTipos

        Dim tiponomina As String = bd.NOMINAS.Where(Function(x) x.IDNOMINAS = _idNomina).First.TIPONOMINA.DESCRIPCION


        ' A Social Security payroll overrides _Tipo, so it always lists the FIRMADOCSS group
        ' whatever _Tipo held before.
        If tiponomina = "SEGURIDAD SOCIAL" Then
            _Tipo = "SEGSOC"
        End If

        Dim lstDocumentos As List(Of bdParlamento.ENUMERACIONES)

        Select Case _Tipo

            Case "LIQUIDACIONES"
                lstDocumentos = (From X In bd.ENUMERACIONES
                                 Where X.GRUPOSENUMERACIONES.GRUPO = "FIRMADOCLIQ").ToList

            Case "NOMINAS"
                lstDocumentos = (From X In bd.ENUMERACIONES
                                 Where X.GRUPOSENUMERACIONES.GRUPO = "FIRMADOC").ToList
            Case "SEGSOC"
                lstDocumentos = (From X In bd.ENUMERACIONES
                                 Where X.GRUPOSENUMERACIONES.GRUPO = "FIRMADOCSS").ToList
            Case Else
                ' Also reached when _Tipo is still Nothing, which aborts the whole setup.
                Throw New Exception("Tipo no soportado")
        End Select

        Me.gc.ItemsSource = lstDocumentos
        ' Every document starts selected, so running the action without touching the grid covers
        ' them all.
        Me.gc.SelectAll()

        'Ponemos por defecto el Directorio manual con la última ruta accedida
        Dim directorio As String = My.Settings.UltimaRuta
        ' Falls back to My Documents when the saved path is empty or no longer exists.
        If Not Directory.Exists(directorio) Then
            directorio = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        End If

        beDirectorioManual.EditValue = directorio
        Dim lstCuenta = (From enumeracion In bd.ENUMERACIONES
                         Order By enumeracion.DESCRIPCION
                         Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPCUEN").ToList

        cbCuenta.ItemsSource = lstCuenta

        ' Preselects the account type whose CODIGO is TIPCUEN.001; First throws if that entry is
        ' missing.
        cbCuenta.EditValue = lstCuenta.First(Function(X) X.CODIGO = "TIPCUEN.001").IDENUMERACION

        ' Default values for the remaining editors: 1 in the MUFACE field, and the current date
        ' and time for both dates.
        teEnvioMUFACE.EditValue = 1
        txtFechaEjecucion.EditValue = Now
        txtFechaEmision.EditValue = Now
    End Sub

    Public ReadOnly Property Titulo As String Implements zendaVex.IApLineas.Titulo
        Get
            Return "Generacion Ficheros Firmadoc"
        End Get
    End Property


    Public Function ObtieneRejilla() As zendaVex.tsGridControl Implements zendaVex.IApLineas.ObtieneRejilla
        Return gc
    End Function


    Private Sub apLineas_EjecutarAccion(sender As Object, e As devExBar.ItemClickEventArgs, idAccion As Integer) Handles apLineas.EjecutarAccion
        Select Case idAccion
            ' Any other action id is ignored.
            Case 1 'GENERAR FICHEROS SELECCIONADOS
                GenerarFicheros()
        End Select
    End Sub

#End Region

End Class
