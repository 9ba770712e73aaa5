' Dialog for choosing deputies for a session. When it loads, it opens a connection to the first
' database in the connection data given to the constructor. It then fills the grid from
' GestionSesiones.ObtieneDiputados and preselects every row whose IDPERSONA is already in
' Asistentes. Accept replaces lp with the ticked rows and closes with DialogResult True, while
' cancel closes with False. Callers set FechaSesion and Asistentes before showing the dialog,
' since loading and the party column read them.
Imports bdParlamento
Imports System.Data.Objects
Imports System.Windows

Partial Public Class dxwAgregarDiputados
    Private _dcn As norbeno.Datos.DatosConexionCliente
    Private bd As parlamentoEntities
    Friend Asistentes As New List(Of ASISTENCIASSESIONES)
    Friend FechaSesion As DateTime
    Friend TipoSesion As Integer

    Friend lp As List(Of PERSONAS)


    Private Sub dxwAgregar_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            bd = Utilidades.NuevaConexion(_dcn.BasesDatos(0), NivelLogs.Normal, "", "")
            lp = GestionSesiones.ObtieneDiputados(bd, Asistentes)
            gc.ItemsSource = lp
            ' i tracks each person's position in lp so GetRowHandleByListIndex can map it to its
            ' grid row; it starts at 0.
            Dim i As Integer
            For Each persona In lp
                If Asistentes.Any(Function(x) x.IDPERSONA = persona.IDPERSONA) Then
                    Dim RowHandle As Integer = gc.GetRowHandleByListIndex(i)
                    gc.SelectItem(RowHandle)
                End If
                i = i + 1
            Next
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Any error from closing the splash screen is ignored so it cannot replace the load
            ' result.
            Try
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            Catch : End Try
        End Try
    End Sub
    Public Sub New(dcn As norbeno.Datos.DatosConexionCliente)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        _dcn = dcn

    End Sub
    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        ' After this, lp holds only the ticked rows, for the caller to read once DialogResult is
        ' True.
        Me.lp = gc.ElementosSeleccionados.Cast(Of PERSONAS).ToList
        Me.DialogResult = True
        Me.Close()
    End Sub


    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub


    Private Sub gc_CustomUnboundColumnData(sender As Object, e As DevExpress.Xpf.Grid.GridColumnDataEventArgs)
        Dim sc As DevExpress.Xpf.Grid.ColumnBase = e.Column
        Select Case sc.FieldName.ToLower
            Case "partidopolitico"
                Dim idPersona As Integer = CInt(e.GetListSourceFieldValue("IDPERSONA"))
                Try
                    ' Takes the first legislature record active on FechaSesion: it started on or
                    ' before that date, ends on or after it or has no end, and the person's
                    ' FECHABAJADIETAS is later or unset. With no match, First throws and the catch
                    ' shows the unknown label.
                    e.Value = bd.PERSONASLEGISLATURAS.First(Function(x) x.IDPERSONA = idPersona And x.FECHAINICIO <= FechaSesion And (x.FECHAFIN >= FechaSesion Or x.FECHAFIN = Nothing) And (x.PERSONAS.FECHABAJADIETAS > FechaSesion Or x.PERSONAS.FECHABAJADIETAS = Nothing)).PARTIDOSPOLITICOS.NOMBRE
                Catch
                    e.Value = " ** DESCONOCIDO EN ESA FECHA **"
                End Try
        End Select
    End Sub

    ' Total under the name column: how many deputies are ticked (gc_SeleccionCambiada refreshes it).
    Private Sub gc_CustomSummary(sender As Object, e As DevExpress.Xpf.Grid.CustomSummaryEventArgs)
        e.TotalValue = "Seleccionados: " & gc.ElementosSeleccionados.Count
    End Sub

    Private Sub gc_SeleccionCambiada(gc As zendaVex.tsGridControl, e As DevExpress.Xpf.Grid.GridSelectionChangedEventArgs) Handles gc.SeleccionCambiada
        ' Recomputing the totals calls gc_CustomSummary, so the count follows each selection
        ' change.
        Me.gc.UpdateTotalSummary()
    End Sub
End Class
