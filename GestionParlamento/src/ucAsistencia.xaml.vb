' A WPF control that edits one attendance record for a person inside a host form, which it reaches
' through the `apCL` field and serves by implementing `IApCabLin`. The host hands itself over in
' `EstableceApCabLin` and then asks for a context in `ObtieneContexto`. That call must come first,
' because it fills `bd`, and the permission, lookup-list and record-loading members all query
' through `bd`. `ObtieneDataContext` creates or loads the `ASISTENCIAS` entity and binds it to the
' host and to the child controls. Template printing sends that record's person to the shared print
' routine.
Imports System.Data.Objects
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Docking
Imports bdParlamento
Imports zendaVex
Imports System.Linq.Expressions

Partial Public Class ucAsistencia
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin


    ''' <summary>
    ''' Entity context shared by every query here. It stays Nothing until `ObtieneContexto` runs.
    ''' </summary>
    Private bd As parlamentoEntities
    ''' <summary>
    ''' Person that a new record is created for. It must match an existing `PERSONAS` row before
    ''' `ObtieneDataContext` is called with Nothing, otherwise `First` throws.
    ''' </summary>
    Friend IDPERSONA As Integer?
    ''' <summary>
    ''' Record being edited. It is replaced on each `ObtieneDataContext` call.
    ''' </summary>
    Dim ra As ASISTENCIAS

#Region "ApCabLin"
    Private Sub ucpersona_ValidarControl(ByVal sender As Object, ByVal e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ev As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
    End Sub

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Asistencia"
        End Get
    End Property
    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "IDASISTENCIA"
        End Get
    End Property
    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "ASISTENCIAS"
        End Get
    End Property
    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub
    Public Function ObtieneContexto(ByVal dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements zendaVex.IApCabLin.ObtieneContexto
        ' Only the first database of the connection data is used. It is kept in `bd` and returned,
        ' so the host and this control share one context.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Normal, "", "")
        Return bd
    End Function
    Public Function ObtienePermisos() As zendaVex.Permisos Implements zendaVex.IApCabLin.ObtienePermisos
        ' Permissions are looked up under the "AP.ADMINISTRATIVOS" key for the current user, and
        ' then `Nuevos` is forced off whatever role the user has.
        ObtienePermisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
        ObtienePermisos.Nuevos = False
    End Function
    Public Function ObtieneTituloPestaña() As String Implements zendaVex.IApCabLin.ObtieneTituloPestaña
        Dim p As ASISTENCIAS = apCL.DataContext
        ' Gives, for example, "15 NOMBRE APELLIDOS" for record 15. It needs the `PERSONAS`
        ' navigation of the bound record to be non-null.
        ObtieneTituloPestaña = p.IDASISTENCIA & " " & p.PERSONAS.NOMBRE & " " & p.PERSONAS.APELLIDOS
    End Function
    Private Sub apCL_Enlazar(ByVal Celda As DevExpress.Xpf.Grid.EditGridCellData, ByVal Defecto As Boolean) Handles apCL.Enlazar
    End Sub
    Public Sub EstableceOrigenDatosAuxiliares(Optional ByVal BackGround As Boolean = False) Implements zendaVex.IApCabLin.EstableceOrigenDatosAuxiliares
        ' Both lookup combos are filled from the same context, sorted by their text, so the
        ' selected entities belong to `bd`.
        Dim li As List(Of INCIDENCIASCONTROLHORARIO) = (From TICH In bd.INCIDENCIASCONTROLHORARIO
                                                        Order By TICH.DESCRIPCION).ToList
        cbIncidencia.ItemsSource = li
        Dim lest As List(Of TIPOSESTADOSASISTENCIA) = (From EA In bd.TIPOSESTADOSASISTENCIA
                                                       Order By EA.ESTADO).ToList
        cbEstados.ItemsSource = lest
    End Sub

#End Region
    Public Function ObtieneDataContext(ByVal ValorCampoIndice As Object, Optional ByVal BackGround As Boolean = False) As Object Implements zendaVex.IApCabLin.ObtieneDataContext
        ' The actions combo gets a single action, id 1, which is also preselected.
        Dim acciones As New List(Of Accion)
        acciones.Add(New Accion With {.idAccion = 1, .Descripcion = "COPIAR INCIDENCIA ENTRE FECHAS"})
        apCL.ContenedorCL.cbAcciones.ItemsSource = acciones
        apCL.ContenedorCL.beAcciones.EditValue = acciones.First.idAccion

        If ValorCampoIndice Is Nothing Then
            ' New record for `IDPERSONA`, dated today, with every hour field set to 0.
            ra = New ASISTENCIAS
            ra.IDPERSONA = IDPERSONA
            ra.PERSONAS = bd.PERSONAS.First(Function(x) x.IDPERSONA = IDPERSONA)
            ra.FECHA = Now.Date
            ra.HORAFINMAÑANA_D = 0
            ra.HORAFINMAÑANAEXTRA_D = 0
            ra.HORAFINTARDE_D = 0
            ra.HORAFINTARDEEXTRA_D = 0
            ra.HORAINCIDENCIA_D = 0
            ra.HORAINICIOMAÑANA_D = 0
            ra.HORAINICIOMAÑANAEXTRA_D = 0
            ra.HORAINICIOTARDE_D = 0
            ra.HORAINICIOTARDEEXTRA_D = 0
            ra.HORASCOMPENSACION_D = 0
            ra.HORASTRABAJADASMAÑANA_D = 0
            ra.HORASTRABAJADASMAÑANAEXTRA_D = 0
            ra.HORASTRABAJADASTARDE_D = 0
            ra.HORASTRABAJADASTARDEEXTRAS_D = 0
            ' Guarantees that a new record spans at least one day.
            If ra.NUMERODEDIAS = 0 Then ra.NUMERODEDIAS = 1
        Else
            ' The key is implicitly converted to Integer. `First` throws if no row has that id.
            Dim ism As Integer = ValorCampoIndice
            ra = (From asi In bd.ASISTENCIAS Select asi Where asi.IDASISTENCIA = ism).First
        End If

        ' The photo control is bound to the person rather than to the attendance record.
        Foto.DataContext = ra.PERSONAS

        apCL.DataContext = ra
        ' The states grid is bound directly to the record's `ESTADOSASISTENCIA` collection.
        gcEstadosAsistencias.ItemsSource = ra.ESTADOSASISTENCIA

        Return ra
    End Function
    Private Sub apCL_ImprimirPlantilla(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByVal idPlantilla As Integer) Handles apCL.ImprimirPlantilla
        ' The print routine takes a list of people, so the record's person is wrapped in a
        ' one-element list.
        Dim lp As New List(Of PERSONAS)
        lp.Add(CType(apCL.DataContext, ASISTENCIAS).PERSONAS)
        Comun.MuestraImpresos(bd, idPlantilla, lp, apCL.GrupoDocumentos, zendaVex.Comun.dm.DockController, "", Nothing, False)
    End Sub

End Class
