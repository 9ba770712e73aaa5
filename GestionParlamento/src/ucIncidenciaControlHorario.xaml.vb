' Lets a generic header-line host (ApCabLin) show and edit one control-schedule incidence record.
' The host calls ObtieneContexto first, which opens the entity context stored in bd. Every later
' query depends on that context: record loading, lookup lists, permissions and cleanup after
' deletion. Host events keep the subgroup list in step with the chosen group. Deleting a record
' passes its code from the before-delete handler to the after-delete handler through a field.
Imports bdFirmas
Imports bdParlamento
Imports zendaVex
Imports bdParlamento.Utilidades
Imports DevExpress.Xpf.Ribbon
Imports bdTablasCombo
Imports norbeno.Datos
Imports System.Data.Objects
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Grid
Imports DevExpress.XtraPrinting
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.Xpf.PdfViewer
Imports DevExpress.Data
Imports DevExpress.Spreadsheet
Imports DevExpress.Pdf
Imports DevExpress.XtraPdfViewer
Imports DevExpress.Data.Filtering

Partial Public Class ucIncidenciaControlHorario
    Implements IApCabLin

    ''' <summary>
    ''' Nothing until ObtieneContexto runs, so any query member called earlier fails.
    ''' </summary>
    Private bd As parlamentoEntities

    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind once EstableceApCabLin assigns the host.
    ''' </summary>
    Private WithEvents apCL As ApCabLin

    Private Sub apCL_AntesEliminar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable) Handles apCL.AntesEliminar
        Dim registro As INCIDENCIASCONTROLHORARIO
        ' The record's code is saved in a field because the after-delete handler receives only
        ' sender and still needs it.
        registro = apCL.DataContext
        CodigoIncidencia = registro.CODIGO
    End Sub
    ''' <summary>
    ''' Holds the code of the record from the latest delete request, shared by the two delete
    ''' handlers.
    ''' </summary>
    Private CodigoIncidencia As String
    Private Sub apCL_DespuesEliminar(sender As Object) Handles apCL.DespuesEliminar
        Comun.EliminaIncidencias(bd, CodigoIncidencia)
    End Sub

    Private Sub ucpersona_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ev As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
        ' Late-bound lookup of field metadata on the editor's parent; only editors bound to a
        ' field yield a value.
        Dim pr As PropiedadesTS = sender.parent.propiedadests
        If pr IsNot Nothing Then
            Dim registro As INCIDENCIASCONTROLHORARIO = apCL.DataContext
            Select Case pr.NombreCampo.ToLower
            End Select
        End If
    End Sub

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Incidencia control horario"
        End Get
    End Property
    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "IDINCIDENCIA"
        End Get
    End Property
    Public ReadOnly Property NombreTablaBase As String Implements zendaVex.IApCabLin.NombreTablaBase
        Get
            Return "INCIDENCIASCONTROLHORARIO"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As DatosConexionCliente) As ObjectContext Implements IApCabLin.ObtieneContexto
        ' Opens a new context on the first database in the connection data and keeps it in bd for
        ' all other members.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), CType(2, NivelLogs), "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Permissions come from the "AP.ADMINISTRATIVOS" key for the user id held by the host.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim registro As INCIDENCIASCONTROLHORARIO = apCL.DataContext
        Return registro.DESCRIPCION
    End Function
    Public Sub EstableceOrigenDatosAuxiliares(Optional ByVal BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        ' Type and attachment combos take enumerations filtered by group code, copied to lists
        ' when this runs.
        cbTipo.ItemsSource = bd.ENUMERACIONES.Where(Function(x) x.GRUPOSENUMERACIONES.GRUPO = "TICH").ToList
        cbAdjunto.ItemsSource = bd.ENUMERACIONES.Where(Function(x) x.GRUPOSENUMERACIONES.GRUPO = "ADJINCHOR").ToList

        cbGrupoIncidencia.ItemsSource = bd.GRUPOSINCIDENCIAS.OrderBy(Function(x) x.DESCRIPCION).ToList

    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional ByVal BackGround As Boolean = False) As Object Implements zendaVex.IApCabLin.ObtieneDataContext
        Dim registro As INCIDENCIASCONTROLHORARIO
        ' A Nothing key means a new, unsaved record. Otherwise the key is converted to Integer,
        ' and First throws if no row matches.
        If ValorCampoIndice Is Nothing Then
            registro = New INCIDENCIASCONTROLHORARIO

        Else
            Dim ipm As Integer = ValorCampoIndice
            registro = (From ic In bd.INCIDENCIASCONTROLHORARIO
                        Where ic.IDINCIDENCIA = ipm).First
        End If

        Return registro
    End Function

    Private Sub apCL_CampoActualizado(sender As Object, e As System.Windows.Data.DataTransferEventArgs) Handles apCL.CampoActualizado
        ' Any error while refreshing is swallowed, so a failed query leaves the previous subgroup
        ' list in place.
        Try
            Dim pr As PropiedadesTS = sender.parent.propiedadests
            If pr IsNot Nothing Then
                Dim registro As INCIDENCIASCONTROLHORARIO = apCL.DataContext
                Select Case pr.NombreCampo
                    Case "IDGRUPOINCIDENCIA"
                        'Constituye un cambio de grupo de incidencias
                        Dim ipm = registro.IDGRUPOINCIDENCIA
                        ' Clearing the group empties the subgroup list instead of querying.
                        If ipm Is Nothing Then
                            cbSubgrupoIncidencia.ItemsSource = Nothing
                        Else
                            ' Subgroups are limited to the selected group and sorted by
                            ' description.
                            cbSubgrupoIncidencia.ItemsSource = bd.SUBGRUPOSINCIDENCIAS.Where(Function(x) x.IDGRUPOINCIDENCIA = ipm).OrderBy(Function(x) x.DESCRIPCION).ToList
                        End If
                End Select
            End If
        Catch
        End Try

    End Sub
    Private Sub apCL_EstadoCambiado(EstadoAnterior As EstadosCablin, EstadoNuevo As EstadosCablin) Handles apCL.EstadoCambiado
        Try
            Select Case EstadoNuevo
                Case EstadosCablin.Navegando

                ' Field-update events only fire on edits, so entering insert mode rebuilds the
                ' subgroup list for the new record's current group.
                Case EstadosCablin.Insertando
                    Dim registro As INCIDENCIASCONTROLHORARIO = apCL.DataContext
                    Dim ipm = registro.IDGRUPOINCIDENCIA
                    cbSubgrupoIncidencia.ItemsSource = bd.SUBGRUPOSINCIDENCIAS.Where(Function(x) x.IDGRUPOINCIDENCIA = ipm).OrderBy(Function(x) x.DESCRIPCION).ToList
            End Select
        Catch ex As Exception
            ' Errors are rethrown unchanged to the host.
            Throw
        End Try

    End Sub
End Class
