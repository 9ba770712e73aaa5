' Shows monthly hours records in a grid and plugs into a generic lines host (ApLineas) through
' IApLineas. The host must call EstableceApLin and ObtieneContexto before EstableceDataContext,
' Nuevo and ObtienePermisos, because those read the ApLineas and bd fields. Editing a row from its
' name cell and creating a record both open ucHoraMensual through Comun.AbrirUcCL, using the
' parent window's grupodoc. The connection is closed when the control unloads.
Imports System.Windows
Imports bdParlamento
Imports DevExpress.Xpf.Grid
Imports norbeno.Datos
Imports zendaVex

Public Class ucHorasMensuales
    Implements IApLineas

    Private bd As parlamentoEntities
    Private WithEvents ApLineas As ApLineas
    Private datacontextestablecido As Boolean

    Private Sub ApLineas_Cargado() Handles ApLineas.Cargado
        ApLineas.ContenedorL.btNuevo.IsVisible = False
    End Sub

    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        Select Case Celda.Column.FieldName.ToLower
            Case "nombremesaño"
                ' Only the "nombremesaño" column, matched in lowercase, opens an editor, which
                ' receives the row's IDHORAMES so that it loads that existing record.
                Dim id As Integer = CType(Celda.RowData.Row, HORASMES).IDHORAMES
                Comun.AbrirUcCL(New ucHoraMensual, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing,
                                    ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros,
                                    id, True)
                Exit Select
        End Select
    End Sub

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            datacontextestablecido = True
            ' The same query is given to the caller through the ByRef DataContext and bound to the
            ' grid. Any exception, such as bd not being set yet, is swallowed, so the grid keeps
            ' its previous source.
            Dim result = From hm In bd.HORASMES
            DataContext = result
            gcHorasMes.ItemsSource = result
        Catch ex As Exception

        End Try
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "HORASMES"
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo
        ' The current row's IDPERSONA is passed to the new record. With no current row, ?. yields
        ' Nothing, and the record index is Nothing.
        Comun.AbrirUcCL(New ucHoraMensual With {.IDPERSONA = CType(gcHorasMes.CurrentItem, HORASMES)?.IDPERSONA}, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing,
                                    ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros,
                        Nothing, True)
    End Sub

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gcHorasMes
    End Function

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(ByVal dcn As DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        ' The context uses the first entry of dcn.BasesDatos and is kept in bd for the query and
        ' the permission check.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Errores, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", ApLineas.dsc.idUsuario)
    End Function

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDHORAMES"
    End Function

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Horas Mensuales"
        End Get
    End Property

    Private Sub uc_Unloaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Unloaded
        Try
            ' Any error while closing, such as bd never having been set, is ignored.
            bd.Connection.Close()
        Catch ex As Exception

        End Try
    End Sub
End Class
