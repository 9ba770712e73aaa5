' Lists contract records in a grid and opens a contract editor for a new or the selected contract,
' as one implementation of IApLineas. The host must call EstableceApLin and ObtieneContexto first,
' because loading, permissions and editing read the ApLineas object and the bd context those calls
' store. EstableceDataContext starts an async load that runs the query either on a worker thread
' with the container disabled or on the calling thread behind a splash screen, then binds the list
' to gc.
Imports System.Windows
Imports bdParlamento
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports norbeno.Datos
Imports zendaVex

Public Class ucContratos
    Implements IApLineas
    Private bd As bdParlamento.parlamentoEntities
    Private WithEvents ApLineas As ApLineas

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Contratos"
        End Get
    End Property

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            ObtieneRegistrosAsync(BackGround)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads every CONTRATOS row into a list; on any exception TB stays unassigned, so Nothing is
    ''' returned, with a message box for exceptions other than InvalidOperationException.
    ''' </summary>
    Private Function ObtieneRegistros() As List(Of CONTRATOS)
        Dim TB As List(Of CONTRATOS)
        Try
            TB = (From Cm As CONTRATOS In bd.CONTRATOS
                             Select Cm).ToList
        Catch ex As InvalidOperationException
            'NO RECORD
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return TB

    End Function

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "CONTRATOS"
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo
        Dim uc As New ucContrato
        ' The control must sit inside a dxwInicio window, whose document group receives the
        ' editor; passing Nothing as the id opens it without a contract.
        Dim CL As dxwInicio = Window.GetWindow(Me)
        Comun.AbrirUcCL(uc, CL.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        ' Opens a new context on the first database in the connection data and keeps it in bd, the
        ' context the query and permission check then use.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.logdebug, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As zendaVex.Permisos Implements IApLineas.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", ApLineas.dsc.idUsuario)
    End Function

    Public Function ObtieneRejilla() As zendaVex.tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        ' Takes the id from the first selected row through late binding, so at least one row must
        ' be selected.
        Dim IdcontratoSel As Integer = CInt(gc.SelectedItems(0).idContrato)
        Dim uc As New ucContrato
        Dim CL As dxwInicio = Window.GetWindow(Me)
        Comun.AbrirUcCL(uc, CL.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, IdcontratoSel, True)
    End Sub

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDCONTRATO"
    End Function

    Private Async Sub ObtieneRegistrosAsync(Background As Boolean)
        Try
            Dim TB As New List(Of CONTRATOS)
            If Background Then
                ApLineas.ContenedorL.IsEnabled = False
                ' The await resumes on the UI thread, so the grid is bound there; if the query
                ' failed, TB is Nothing and the grid gets no items.
                Await Task.Run(Sub() TB = ObtieneRegistros())
            Else
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
                DXSplashScreen.SetState("Obteniendo contratos...")
                TB = ObtieneRegistros()
            End If
            gc.DataContext = TB
            gc.ItemsSource = TB
        Finally
            ' Runs for both paths and on failure, closing the splash if one is shown and
            ' re-enabling the container.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            ApLineas.ContenedorL.IsEnabled = True
        End Try
    End Sub
End Class
