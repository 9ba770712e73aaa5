' Lists every row of the HORARIOS table in the grid gc and opens the ucHorario editor, either
' empty or for a clicked row. ObtieneContexto creates the entity context bd, and
' EstableceDataContext and ObtienePermisos both read it, so it must run before them. Likewise,
' EstableceApLin must supply ApLineas before Nuevo, ObtienePermisos or the Enlazar event use its
' connection, configuration and session data.
Imports zendaVex
Imports norbeno

Public Class ucHorarios
    Implements zendaVex.IApLineas
    Dim bd As bdParlamento.parlamentoEntities
    Private WithEvents ApLineas As ApLineas
    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Horarios"
        End Get
    End Property

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            ' The query is deferred, so the same unexecuted query goes both to the caller through
            ' the ByRef parameter and to the grid, which runs it when it enumerates; errors raised
            ' while building it, such as bd not yet set, are shown in a message box and not
            ' rethrown.
            Dim q = From h In bd.HORARIOS
            DataContext = q
            gc.ItemsSource = q
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "HORARIOS"
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo
        Dim uc As New ucHorario
        Dim wd As dxwInicio = System.Windows.Window.GetWindow(Me)
        ' Passes Nothing where ApLineas_Enlazar passes the row id, so the editor opens without an
        ' existing HORARIOS row.
        Comun.AbrirUcCL(uc, wd.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.Errores)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", ApLineas.dsc.idUsuario)
    End Function

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        ' The row of the clicked cell is opened, whatever the selection.
        Dim id As Integer = Celda.RowData.Row.idHorario
        Dim uc As New ucHorario
        Dim wd As dxwInicio = System.Windows.Window.GetWindow(Me)
        Comun.AbrirUcCL(uc, wd.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, id, True)
    End Sub

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDHORARIO"
    End Function
End Class
