' Hosts a screen inside an ApLineas container that lists the payroll worker headers of one payroll
' and offers the SILTRA and CRA file actions. The host calls ObtieneContexto first, which opens
' the database connection in bd. Every query here depends on that connection, and on idNomina
' being set beforehand. EstableceDataContext then fills the action list, the worker grid and the
' filter combos. When the host raises Cargado, the group header shows the payroll's description
' and the selection buttons are hidden.
Imports DevExpress.Reporting.Storage
Imports DevExpress.XtraReports.Serialization
Imports System.Data.Entity
Imports bdParlamento
Imports DevExpress.Spreadsheet
Imports ListadosParlamento
Imports DevExpress.XtraRichEdit.Layout
Imports System.Data.Objects
Imports zendaVex

Partial Public Class ucGenerarFicheroSILTRA
    Inherits System.Windows.Controls.UserControl

    Implements IApLineas

#Region "Campos"

    ''' <summary>
    ''' Assigned only in ObtieneContexto, and read by every other query.
    ''' </summary>
    Dim bd As parlamentoEntities
    Dim WithEvents apLineas As ApLineas
    Dim ElementosSeleccionados As New SelectionHelper(Of Integer)
    ''' <summary>
    ''' The payroll being processed; the caller sets it before the host loads the control.
    ''' </summary>
    Friend idNomina As Integer
#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub apLineas_Cargado() Handles apLineas.Cargado
        ' First throws if no NOMINAS row matches idNomina.
        lgFiltro.Header = "Generación Fichero para Gestión Económica Nómina: " + (From x In bd.NOMINAS Where x.IDNOMINAS = idNomina).First.DESCRIPCION
        apLineas.ContenedorL.btSeleccionar.IsVisible = False
        apLineas.ContenedorL.btInvertir.IsVisible = False
    End Sub

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        apLineas = ApLin
    End Sub

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Dim accs As New List(Of Accion)
        ' Action ids 1 to 9 identify each generation option, and idAccion 1 is preselected below.
        accs.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERA FICHERO DE BASES SILTRA"})
        accs.Add(New Accion With {.idAccion = 2, .Descripcion = "GENERA SOLICITUD DE BORRADOR"})
        accs.Add(New Accion With {.idAccion = 3, .Descripcion = "GENERA SOLICITUD TRABAJADORES/TRAMOS"})
        accs.Add(New Accion With {.idAccion = 4, .Descripcion = "GENERA SOLICITUD DE CÁLCULOS"})
        accs.Add(New Accion With {.idAccion = 5, .Descripcion = "GENERA SOLICITUD DE CONFIRMACIÓN"})
        accs.Add(New Accion With {.idAccion = 6, .Descripcion = "GENERA COMUNICACIÓN DATOS BANCARIOS"})
        accs.Add(New Accion With {.idAccion = 7, .Descripcion = "GENERA FICHERO CRA"})
        accs.Add(New Accion With {.idAccion = 8, .Descripcion = "GENERA FICHERO CRA modificacion"})
        accs.Add(New Accion With {.idAccion = 9, .Descripcion = "GENERA FICHERO CRA antiguo"})
        apLineas.ContenedorL.cbAcciones.ItemsSource = accs
        apLineas.ContenedorL.beAcciones.EditValue = accs.First.idAccion

        ' The result is ignored here; the call fills and selects the grid as a side effect.
        ObtieneNominaTrabajadorCabecera()

        Dim cuentas = (From cc In bd.CUENTASCOTIZACIONPATRONAL Select cc).ToList
        cbCuentaCotizacionPatronal.ItemsSource = cuentas

        ' Each label takes the code part after the first dot plus the description, so "TIPLIQ.L00"
        ' yields "L00 ...". A code with no dot makes index 1 out of range and throws.
        cbTipo.ItemsSource = (From x In bd.ENUMERACIONES Where x.GRUPOSENUMERACIONES.GRUPO = "TIPLIQ").ToList.Select(Function(t) New With {t.IDENUMERACION, Key .Tipo = t.CODIGO.Split(".")(1) + " " + t.DESCRIPCION}).ToList
        ' Defaults the settlement type to the L00 code of the TIPLIQ group.
        cbTipo.EditValue = (From x In bd.ENUMERACIONES Where x.GRUPOSENUMERACIONES.GRUPO = "TIPLIQ" AndAlso x.CODIGO = "TIPLIQ.L00").First.IDENUMERACION
        deFecha.EditValue = (From x In bd.NOMINAS Where x.IDNOMINAS = idNomina).First.FECHAINICIO
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "NOMINATRABAJADORCABECERA"
        End Get
    End Property

    ''' <summary>
    ''' Starts from the user's permissions on "AP.ADMINISTRATIVOS", then always denies delete and
    ''' new.
    ''' </summary>
    Public Function ObtienePermisos() As zendaVex.Permisos Implements IApLineas.ObtienePermisos
        Dim permisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apLineas.dsc.idUsuario)
        permisos.Eliminar = False
        permisos.Nuevos = False
        Return permisos
    End Function

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDNOMINATRABAJADOR"
    End Function

    Private Function ObtieneNominaTrabajadorCabecera() As List(Of NOMINATRABAJADORCABECERA)
        Dim report As DevExpress.XtraReports.UI.XtraReport
        report = New DevExpress.XtraReports.UI.XtraReport
        ' With nothing chosen yet, the contribution account defaults to id 4.
        If cbCuentaCotizacionPatronal.EditValue Is Nothing Then cbCuentaCotizacionPatronal.EditValue = 4
        Try
            ' Finds the enumeration coded "MUT.SS"; only people whose mutual is that entry are
            ' listed.
            Dim ss = (From x In bd.ENUMERACIONES Where x.CODIGO = "MUT.SS").First.IDENUMERACION
            Dim cc = CInt(cbCuentaCotizacionPatronal.EditValue)

            ' Keeps headers of this payroll that have a SILTRA period on the chosen account,
            ' excluding deputy settlements.
            Dim ntc = (From x In bd.NOMINATRABAJADORCABECERA Where x.IDNOMINA = idNomina AndAlso
                           x.PERIODOSSILTRA.Any(Function(y) y.IDCUENTACOTIZACIONPATRONAL = cc) AndAlso
                           x.PERSONAS.IDMUTUA = ss AndAlso x.ESLIQUIDACIONDIPUTADO = False).ToList

            gcNominas.ItemsSource = (From x In ntc Order By x.PERSONAS.APELLIDOSNOMBRE).ToList
            ' Every listed worker starts selected.
            gcNominas.SelectAll()
            Return ntc
        Catch ex As Exception
            ' Rewraps with the same message, keeping the original as inner exception.
            Throw New Exception(ex.Message, ex)
        Finally
            report.Dispose()
        End Try
    End Function


    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Errores, "", "")
        Return bd
    End Function

    Public Sub Nuevo() Implements IApLineas.Nuevo

    End Sub
End Class
