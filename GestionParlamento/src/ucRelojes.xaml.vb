' Lists clock records in a grid and opens a ucReloj editor, either empty for a new clock or loaded
' with the selected row, under the IApLineas contract. ObtieneContexto must run before
' EstableceDataContext or ObtienePermisos, since only it creates the bd context they query. The
' ApLineas object given through EstableceApLin provides the configuration, connection and session
' values passed to every editor, and its Enlazar event triggers editing.
Imports zendaVex
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Core
Imports System.Data.Objects
Imports bdParlamento
Imports norbeno.Datos
Imports DevExpress.XtraReports.UI
Imports System.Windows
Imports System.Windows.Controls

Public Class ucRelojes
    Implements IApLineas

#Region "Declaraciones"
    ''' <summary>
    ''' Entity context created in ObtieneContexto and read by the clock query and the permission
    ''' lookup.
    ''' </summary>
    Dim bd As parlamentoEntities
#End Region

#Region "Implementacion IApLineas"

    ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Relojes"
        End Get
    End Property

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            ' Deferred query over every clock row; it runs only when the grid enumerates it, so
            ' errors raised then are outside this Try.
            Dim qry = From r In bd.RELOJES Select r
            DataContext = qry
            gc.ItemsSource = qry
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "RELOJES"
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo
        Dim c = New ucReloj
        Dim dxw As dxwInicio = Window.GetWindow(Me)
        ' Nothing as the key makes the editor start a new clock record.
        Comun.AbrirUcCL(c, dxw.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Private WithEvents ApLineas As ApLineas

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As DatosConexionCliente) As ObjectContext Implements IApLineas.ObtieneContexto

        ' Builds the context from the first database in the client connection data, logging errors
        ' only.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Errores, "", "")

        Return bd

    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        ' Clocks reuse the same permission key as the party list, AP.ADMINISTRATIVOS, for the
        ' current session user.
        Dim p As Permisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", ApLineas.dsc.idUsuario)
        Return p
    End Function

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar

        ' The id is read before the Try, so only failures in opening the editor reach the message
        ' box, and a selected row is required.
        Dim idR As Integer = gc.SelectedItems(0).idReloj

        Try
            Dim c = New ucReloj
            Dim dxw As dxwInicio = Window.GetWindow(Me)
            Comun.AbrirUcCL(c, dxw.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idR, True)

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        ' Key column name, corresponding to the idReloj value handed to the editor.
        Return "IDRELOJ"
    End Function

#End Region


End Class
