' Lists political-party records in a grid and opens a ucPartidoPolitico editor for new or existing
' rows, as one implementation of the IApLineas contract. The host must call ObtieneContexto first,
' because it alone assigns bd, which both the grid query and the permission lookup read.
' EstableceApLin supplies the ApLineas object whose settings feed every editor launch and whose
' Enlazar event opens the selected row.
Imports zendaVex
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Core
Imports System.Data.Objects
Imports bdParlamento
Imports norbeno.Datos
Imports DevExpress.XtraReports.UI
Imports System.Windows
Imports System.Windows.Controls

Public Class ucPartidosPoliticos
    Implements IApLineas

#Region "Declaraciones"
    ''' <summary>
    ''' Entity context shared by the query and the permission lookup; it stays Nothing until
    ''' ObtieneContexto runs.
    ''' </summary>
    Dim bd As parlamentoEntities
#End Region

#Region "Implementacion IApLineas"

    ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "PartidosPoliticos"
        End Get
    End Property

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            ' The LINQ query is deferred, so the database is read when the grid enumerates it. The
            ' same query object goes both to the caller through the ByRef argument and to the
            ' grid.
            Dim qry = From pp In bd.PARTIDOSPOLITICOS Select pp
            DataContext = qry
            gc.ItemsSource = qry
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "PARTIDOSPOLITICOS"
        End Get
    End Property

    ''' <summary>
    ''' Passing Nothing as the record key opens the editor for a new party, whereas Enlazar passes
    ''' an existing id.
    ''' </summary>
    Public Sub Nuevo() Implements IApLineas.Nuevo
        Dim c = New ucPartidoPolitico
        Dim dxw As dxwInicio = Window.GetWindow(Me)
        Comun.AbrirUcCL(c, dxw.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Private WithEvents ApLineas As ApLineas

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As DatosConexionCliente) As ObjectContext Implements IApLineas.ObtieneContexto

        ' Only the first database listed in the connection data is used.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Errores, "", "")

        Return bd

    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        ' Permissions are looked up under the fixed key AP.ADMINISTRATIVOS for the user held by
        ' ApLineas.
        Dim p As Permisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", ApLineas.dsc.idUsuario)
        Return p
    End Function

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar

        ' Reads the id from the first selected row by late binding, so a row must be selected when
        ' the event fires.
        Dim idPP As Integer = gc.SelectedItems(0).idPartidoPolitico

        Dim c = New ucPartidoPolitico
        Dim dxw As dxwInicio = Window.GetWindow(Me)
        Comun.AbrirUcCL(c, dxw.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idPP, True)
    End Sub

    ''' <summary>
    ''' Key column name, matching the idPartidoPolitico value that Enlazar passes to the editor.
    ''' </summary>
    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDPARTIDOPOLITICO"
    End Function

#End Region


End Class
