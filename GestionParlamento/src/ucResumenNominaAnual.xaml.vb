' A WPF user control that plugs into a generic line-editing host through the IApLineas interface.
' It supplies the host with a database context, a key field, a base table name, permissions and
' the grid to work on. ObtienePermisos and EstableceDataContext read both bd and apLineas, so they
' need ObtieneContexto and EstableceApLin to have run first. EstableceDataContext fills the action
' list, the personnel-type grid and the payroll-type combo. It also defaults the filter to the
' current year, months 1 to 12.
Imports System.Data.Linq.SqlClient
Imports DevExpress.Spreadsheet.Model
Imports DevExpress.Xpo
Imports DevExpress.XtraPrinting.Native
Imports Oracle.ManagedDataAccess.Client
Imports zendaVex
Imports DevExpress.XtraReports
Imports bdParlamento
Imports norbeno
Imports Renci.SshNet
Imports System.ComponentModel
Imports DevExpress.Xpo.DB.DataStoreLongrunWorks
Imports EntityState = System.Data.Entity.EntityState
Imports DevExpress.Xpf.Editors
Imports DevExpress.Data
Imports DevExpress.Xpf.DocumentViewer
Imports tsPdfUtils

Partial Public Class ucResumenNominaAnual
    Inherits System.Windows.Controls.UserControl
    Implements IApLineas
    Dim bd As bdParlamento.parlamentoEntities
    Private WithEvents apLineas As ApLineas
    Friend _idNomina As Integer


    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "ENUMERACIONES"
        End Get
    End Property
    ''' <summary>
    ''' Opens a new connection to the first database listed in dcn and stores it in bd, which every
    ''' later query here uses.
    ''' </summary>
    Function ObtieneContexto(dcn As Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApLineas.ObtieneContexto

        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.SinLogs, "", "")
        Return bd
    End Function
    Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDENUMERACION"
    End Function
    Sub Nuevo() Implements IApLineas.Nuevo
    End Sub

    Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        apLineas = ApLin
    End Sub
    ''' <summary>
    ''' Loads the stored permissions for "AP.ADMINISTRATIVOS" and the current user. It then turns
    ''' off delete and new, so rows can't be added or removed whatever is stored.
    ''' </summary>
    Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        Dim permisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apLineas.dsc.idUsuario)
        permisos.Eliminar = False
        permisos.Nuevos = False

        Return permisos

    End Function
    ''' <summary>
    ''' Runs when the host raises Cargado, hiding its select and invert buttons.
    ''' </summary>
    Private Sub apLineas_Cargado() Handles apLineas.Cargado

        apLineas.ContenedorL.btSeleccionar.IsVisible = False
        apLineas.ContenedorL.btInvertir.IsVisible = False

    End Sub

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext

        Dim l As New List(Of zendaVex.Accion)
        l.Add(New Accion With {.idAccion = accionBase.Imprimir, .Descripcion = "GENERAR FICHEROS SELECCIONADOS"})
        apLineas.ContenedorL.cbAcciones.ItemsSource = l
        apLineas.ContenedorL.beAcciones.EditValue = l.First.idAccion

        ' The combo is bound again after the second action is added, and the default stays on the
        ' first action.
        l.Add(New Accion With {.idAccion = accionBase.Exportar, .Descripcion = "GENERAR FICHEROS SELECCIONADOS 2"})
        apLineas.ContenedorL.cbAcciones.ItemsSource = l
        apLineas.ContenedorL.beAcciones.EditValue = l.First.idAccion

        Dim ltp As New List(Of TipoPersonal)
        ' Each TIPPER enumeration becomes one grid row. idCT ends with the id of the last entry
        ' named "DIPUTADOS", or 0 if none.
        Dim lcv = (From c In bd.ENUMERACIONES Where c.GRUPOSENUMERACIONES.GRUPO = "TIPPER").ToList
        Dim idCT As Integer
        For Each rCv In lcv
            Dim it As New TipoPersonal With {.id = rCv.IDENUMERACION, .Tipo = rCv.DESCRIPCION}
            ltp.Add(it)
            If rCv.DESCRIPCION = "DIPUTADOS" Then
                idCT = rCv.IDENUMERACION
            End If

        Next
        gcTipo.ItemsSource = ltp

        cbTipoNomina.ItemsSource = (From c In bd.ENUMERACIONES Where c.GRUPOSENUMERACIONES.GRUPO = "TIPONOM").ToList

        teAño.EditValue = Now.Year
        teMesIni.EditValue = 1
        teMesFin.EditValue = 12

        cbTipoNomina.EditValue = 95


    End Sub


    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "RC"
        End Get
    End Property

    ''' <summary>
    ''' Hands gcTipo to the host as the grid it drives.
    ''' </summary>
    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gcTipo
    End Function

End Class
