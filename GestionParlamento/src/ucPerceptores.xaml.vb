Imports zendaVex
Imports DevExpress.Xpf.Core
Imports norbeno.Datos
Imports DevExpress.Xpf.Grid
Imports System.Data.Objects
Imports Oracle.ManagedDataAccess.Client
Imports bdParlamento.ENUMERACIONES

Public Class ucPerceptores
    Implements IApLineas

    ''' <summary>
    ''' Entity context set only by ObtieneContexto and shared by the recipient query, the permission
    ''' lookup and the import action, which all work against this one connection.
    ''' </summary>
    Dim bd As bdParlamento.parlamentoEntities

    ' The grid is a resource of the XAML (x:Key="gc"), where x:Name makes no field.
    Private ReadOnly Property gc As tsGridControl
        Get
            Return CType(Resources("gc"), tsGridControl)
        End Get
    End Property


    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Perceptores"
        End Get
    End Property


    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext

        Try
            ' The query stays unexecuted here, and the grid enumerates it when bound, so a later
            ' call to this method builds a fresh query that picks up rows added since.
            Dim dc = From p In bd.PERCEPTORES
            ' DataContext is passed ByRef, so the caller receives the same query object that the
            ' grid is bound to.
            DataContext = dc
            gc.ItemsSource = dc
            ' The only action offered has id 1, which must match the Case 1 branch in
            ' ApLineas_EjecutarAccion or the import would never run.
            Dim la As New List(Of Accion)
            la.Add(New Accion With {.idAccion = 1, .Descripcion = "OBTIENE DEVENGOS SICALWIN"})
            ApLineas.ContenedorL.cbAcciones.ItemsSource = la
            ' Preselects the first and only action so the action box never starts empty.
            ApLineas.ContenedorL.beAcciones.EditValue = la.First.idAccion
        Catch ex As Exception
            ' Any failure, including bd still being Nothing, is shown and swallowed, and the grid
            ' keeps whatever source it had before.
            MsgBox(ex.Message)
            Exit Sub
        End Try

    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "PERCEPTORES"
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo
        Dim uc As New ucPerceptor
        Dim vt As dxwInicio = Window.GetWindow(Me)
        ' Passing Nothing as the record id opens the recipient editor for a new record;
        ' ApLineas_Enlazar makes the same call with an existing id.
        Comun.AbrirUcCL(uc, vt.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)

    End Sub


    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind, but no event reaches them until
    ''' EstableceApLin assigns this field.
    ''' </summary>
    Private WithEvents ApLineas As ApLineas



    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin

    End Sub

    Public Function ObtieneContexto(dcn As DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        ' bd is created only here, so this must run before EstableceDataContext, ObtienePermisos
        ' or any action.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.Normal, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.GESTIONECONOMICA", ApLineas.dsc.idUsuario)
    End Function

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    Private Sub ApLineas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles ApLineas.EjecutarAccion
        Select Case idAccion
            Case 1
                Try
                    ' Both counters start at zero, and the message shows whatever values the
                    ' import call leaves in them.
                    Dim contDevengo As Integer = 0, contPerceptor = 0
                    GestionDevengos.ImportaSicalwinPerceptores(bd, contPerceptor, contDevengo)
                    DXMessageBox.Show("Nº De perceptores incorporados: " & contPerceptor.ToString & " Nº de devengos incorporados: " & contDevengo.ToString)
                    ' Rebuilds the query so the grid shows the recipients added by the import.
                    EstableceDataContext(Nothing)
                Catch ex As Exception
                    MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error")
                End Try
        End Select
    End Sub
    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        ' Takes the first selected row and throws when none is selected.
        Dim idPerceptor As Integer = CInt(gc.SelectedItems(0).idPerceptor)
        Dim uc As New ucPerceptor
        Dim vt As dxwInicio = Window.GetWindow(Me)
        ' Opens the same editor as Nuevo, this time on the selected recipient's id.
        Comun.AbrirUcCL(uc, vt.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idPerceptor, True)

    End Sub

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        ' Upper-case key column of the PERCEPTORES table named by NombreTablaBase.
        Return "IDPERCEPTOR"
    End Function
End Class
