' Edits one TIPOSESTADOSASISTENCIA record together with its POSIBLESESTADOSASISTENCIA children
' shown in a grid, inside the tsUserControl framework. The id given to the constructor decides the
' mode: with no id EstableceDCPrincipal creates a new record, otherwise it loads the stored one
' through the context ObtieneBD creates, so ObtieneBD must run first. The Estado it leaves then
' drives the caption in EstableceTitulo and the key in idRegistroAplicacionActual.
Imports zendaVex
Imports System.Data.Objects
Imports bdParlamento
Imports System.ComponentModel.DataAnnotations
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports System.Linq.Expressions
Imports System.Data.Objects.DataClasses

Public Class ucPosiblesEstadosAsistencia
    Inherits tsUserControl
    Dim bd As parlamentoEntities
    ''' <summary>
    ''' Id of the record to load; Nothing means a new record.
    ''' </summary>
    Dim _idTipoEstadoAsistencia As Integer?

    Public Overrides Sub Cargado()
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As zendaVex.Comun.EstadosAplicacion
        Dim dcprincipal As TIPOSESTADOSASISTENCIA
        ' Once the control is in Nuevo state, a refresh keeps producing a blank record even if an
        ' id was given.
        If Estado = zendaVex.Comun.EstadosAplicacion.Nuevo OrElse _idTipoEstadoAsistencia Is Nothing Then
            dcprincipal = New TIPOSESTADOSASISTENCIA
            DataContext = dcprincipal

            ' Clearing the id keeps later calls in new mode.
            _idTipoEstadoAsistencia = Nothing
            Estado = zendaVex.Comun.EstadosAplicacion.Nuevo
        Else
            ' First throws when no row has this id, so a missing record fails to open.
            dcprincipal = (From n In bd.TIPOSESTADOSASISTENCIA Where n.IDTIPOESTADOASISTENCIA = _idTipoEstadoAsistencia).First
            Estado = zendaVex.Comun.EstadosAplicacion.Modificado
        End If
        ' The grid edits the record's own child collection directly.
        gcPosiblesEstadosAsistencias.ItemsSource = dcprincipal.POSIBLESESTADOSASISTENCIA
        DataContext = dcprincipal
        Return Estado
    End Function

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        ' ToList runs the query once; the combo lists every state type, including the one being
        ' edited.
        Dim le = (From n In bd.TIPOSESTADOSASISTENCIA Select n).ToList()
        Dim l = From TIP In le Select TIP
        cbEstadoSiguiente.ItemsSource = l

    End Sub

    Public Overrides Sub EstableceTitulo()
        If Estado = zendaVex.Comun.EstadosAplicacion.Modificado Then
            Dim dc As TIPOSESTADOSASISTENCIA = DataContext
            docpanel.Caption = "Tipo de estado " & dc.ESTADO.ToString
            docpanel.Tag = "Tipo de estado." & dc.ESTADO.ToString
        Else
            docpanel.Caption = "Tipo de estado Nuevo"
            docpanel.Tag = "Tipo de estado.Nuevo"
        End If
    End Sub
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            If Estado = zendaVex.Comun.EstadosAplicacion.Nuevo Then
                Return "PosibleEstadoAsistencia.Nuevo"
            Else
                ' A stored record with id 7 gives "PosibleEstadoAsistencia.7".
                Return "PosibleEstadoAsistencia." & CType(DataContext, bdParlamento.TIPOSESTADOSASISTENCIA).IDTIPOESTADOASISTENCIA.ToString
            End If
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "TIPOSESTADOSASISTENCIA"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Posible estado asistencia"
        End Get
    End Property

    Public Overrides Function ObtieneBD() As Object

        'Creamos una nueva conexión para cada contenedor
        bd = Utilidades.NuevaConexion(Comun.dcn.BasesDatos(0), NivelLogs.Information)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As Permisos
        ' Permissions come from the AP.ADMINISTRATIVOS entry for the logged-in user, read through
        ' bd, so ObtieneBD must have run.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Utilidades.dsc.idUsuario)
    End Function

    Public Sub New(Optional idTipoEstadoAsistencia As Integer? = Nothing)
        InitializeComponent()
        _idTipoEstadoAsistencia = idTipoEstadoAsistencia

    End Sub
    Private Sub ap_AntesGuardar(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer) Handles MyBase.AntesGuardar
    End Sub

    Private Sub ap_DespuesGuardar(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles MyBase.DespuesGuardar

    End Sub
End Class
