' Lists overtime records in a DevExpress grid, filtered by a date range and a department, for a
' host list framework that drives it through IApLineas. The host hands over its ApLineas through
' EstableceApLin and gets the database context from ObtieneContexto, which sets bd. bd must be set
' before EstableceDataContext or ObtienePermisos runs. EstableceDataContext fills in the filters,
' raises the ready flag and does the first load. After that, any change to either date or the
' department reloads the grid. Opening a row or creating a record hands a new ucHoraExtra editor
' to AbrirUcCL, along with the host window's document group.
Imports bdParlamento
Imports System.Data.Objects
Imports norbeno
Imports zendaVex
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls
Imports System.Collections.Generic
Imports System.ComponentModel

Imports DevExpress.XtraPrinting

Imports TSpdfUtils
Imports GestionParlamento.Comun

Imports DevExpress.Data
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid

Public Class ucHorasExtras
    Implements zendaVex.IApLineas
    Dim bd As parlamentoEntities

    Private WithEvents ApLineas As zendaVex.ApLineas

    ''' <summary>
    ''' Set only at the end of filter setup in EstableceDataContext; while it is False,
    ''' ObtieneHorasExtras returns an empty list instead of querying.
    ''' </summary>
    Private datacontextestablecido As Boolean
    Private TotalAgrupado As TimeSpan

    Public ReadOnly Property Titulo As String Implements zendaVex.IApLineas.Titulo
        Get
            Return "Horas Extras"
        End Get
    End Property

    Private Sub ApLineas_Cargado() Handles ApLineas.Cargado

    End Sub

    ''' <summary>
    ''' Only a cell of the IDHORASEXTRA column opens an editor; the field name is lowercased first,
    ''' so its casing does not matter, and other columns do nothing.
    ''' </summary>
    Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        Select Case Celda.Column.FieldName.ToLower
            Case "idhorasextra"
                Dim HEX As bdParlamento.HORASEXTRAS
                HEX = Celda.RowData.Row

                Dim uc As ucHoraExtra
                uc = New ucHoraExtra
                Dim dxwi As dxwInicio
                dxwi = Window.GetWindow(Me)
                Const NUMERO_BD As Integer = 0


                ' Same call as in Nuevo except for the row's IDHORASEXTRA in place of Nothing, so
                ' the editor opens this existing record.
                AbrirUcCL(uc, dxwi.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, NUMERO_BD, ApLineas.dsc, ApLineas.OtrosParametros, HEX.IDHORASEXTRA, True)


        End Select
    End Sub



    ''' <summary>
    ''' DataContext is ByRef, so the caller's variable receives the same list object that becomes
    ''' the grid's ItemsSource.
    ''' </summary>
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements zendaVex.IApLineas.EstableceDataContext
        Dim FechaInicial As Date = Date.Now
        Dim FechaFinal As Date = Date.Now


        ' Default range is the whole current day, for example from 00:00:00 to 23:59:59 on today's
        ' date.
        FechaInicial = New Date(FechaInicial.Year, FechaInicial.Month, FechaInicial.Day, 0, 0, 0)

        FechaFinal = New Date(FechaFinal.Year, FechaFinal.Month, FechaFinal.Day, 23, 59, 59)

        ' Setting these editors fires their EditValueChanged handlers, but each one only gets an
        ' empty list because the flag is still False.
        teFechaInicial.EditValue = FechaInicial
        teFechaFinal.EditValue = FechaFinal

        cbDepartamento.ItemsSource = Utilidades.ObtieneDepartamentos(bd, True)
        cbDepartamento.EditValue = 0

        ' Raised only after both dates and the department hold values, so the first real query
        ' uses the complete filter set.
        datacontextestablecido = True


        Dim l As List(Of bdParlamento.HORASEXTRAS)
        l = ObtieneHorasExtras()
        DataContext = l
        gcHorasExtras.ItemsSource = l

    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "HORASEXTRAS"
        End Get
    End Property

    Public Sub Nuevo() Implements zendaVex.IApLineas.Nuevo
        Dim uc As ucHoraExtra
        uc = New ucHoraExtra
        Dim dxwi As dxwInicio
        dxwi = Window.GetWindow(Me)
        Const NUMERO_BD As Integer = 0

        AbrirUcCL(uc, dxwi.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, NUMERO_BD, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)

    End Sub

    Public Function ObtieneRejilla() As zendaVex.tsGridControl Implements zendaVex.IApLineas.ObtieneRejilla
        Return gcHorasExtras
    End Function

    Public Sub EstableceApLin(ApLin As zendaVex.ApLineas) Implements zendaVex.IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As Datos.DatosConexionCliente) As ObjectContext Implements IApLineas.ObtieneContexto
        ' Builds a new context each time from the first entry of dcn.BasesDatos; every other
        ' member of the control reads the data through bd.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Ninguno, "", "")
        Return bd

    End Function
    Public Function ObtienePermisos() As zendaVex.Permisos Implements zendaVex.IApLineas.ObtienePermisos
        Dim permisosFUSD As zendaVex.Permisos
        permisosFUSD = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", ApLineas.dsc.idUsuario)
        ' Whatever the user's AP.ADMINISTRATIVOS rights grant, deleting overtime records is always
        ' switched off here.
        permisosFUSD.Eliminar = False

        Return permisosFUSD
    End Function
    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDHORASEXTRA"
    End Function

    Private Sub uc_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        Try
            ' Any error while closing is swallowed, including the one raised when bd was never
            ' set.
            bd.Connection.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Function ObtieneHorasExtras() As List(Of bdParlamento.HORASEXTRAS)
        Dim l As New List(Of bdParlamento.HORASEXTRAS)
        If datacontextestablecido Then
            Dim IDDEPARTAMENTO As Integer
            IDDEPARTAMENTO = cbDepartamento.EditValue
            l = RegistrosControlHorario.ObtieneHorasExtras(bd, teFechaInicial.EditValue, teFechaFinal.EditValue, IDDEPARTAMENTO)
        End If
        Return l
    End Function

    Private Sub teFechaInicial_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles teFechaInicial.EditValueChanged
        gcHorasExtras.ItemsSource = ObtieneHorasExtras()
        ' DataContext is pointed at the new list so bindings on the control follow the grid's
        ' filtered data.
        Me.DataContext = gcHorasExtras.ItemsSource
    End Sub

    Private Sub teFechaFinal_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles teFechaFinal.EditValueChanged
        gcHorasExtras.ItemsSource = ObtieneHorasExtras()
        Me.DataContext = gcHorasExtras.ItemsSource
    End Sub

    Private Sub cbDepartamento_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles cbDepartamento.EditValueChanged
        gcHorasExtras.ItemsSource = ObtieneHorasExtras()
        Me.DataContext = gcHorasExtras.ItemsSource
    End Sub


    Private Sub gcHorasExtras_CustomSummaryExists(sender As Object, e As CustomSummaryExistEventArgs) Handles gcHorasExtras.CustomSummaryExists
        ' Paired with the footer rule below: a custom summary exists only at group levels above 0,
        ' the same levels where group footers are shown.
        e.Exists = e.GroupLevel > 0
    End Sub

    Private Sub tvHorasExtras_ShowingGroupFooter(sender As Object, e As ShowingGroupFooterEventArgs) Handles tvHorasExtras.ShowingGroupFooter
        e.Allow = e.Level > 0
    End Sub

    ''' <summary>Custom summary of the overtime hours (Rejillas.SumaHoras).</summary>
    Private Sub gcHorasExtras_CustomSummary(sender As Object, e As DevExpress.Xpf.Grid.CustomSummaryEventArgs)
        Rejillas.SumaHoras(e)
    End Sub

End Class
