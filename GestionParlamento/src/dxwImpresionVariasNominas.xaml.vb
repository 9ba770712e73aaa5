' A multi-select dialog for a person's payroll records, which it loads through
' AccionesPersonas.NominasConPdf. Accept copies every selected grid row into ln and closes with
' DialogResult True, but only if something is selected. Cancel closes with False, and the caller
' reads ln after ShowDialog returns True.
Imports DevExpress.Xpf.Grid
Imports System.Windows

Public Class dxwImpresionVariasNominas
    'Poner mas arriba porque asignamos aqui las variables locales
    Inherits DevExpress.Xpf.Core.DXWindow
    Dim _bd As bdParlamento.parlamentoEntities
    Dim _IDPERSONA As Integer
    ''' <summary>
    ''' Set only by Accept. It stays Nothing when the dialog is cancelled.
    ''' </summary>
    Friend ln As List(Of bdParlamento.NOMINATRABAJADORCABECERA)

    Public Sub New(bd As bdParlamento.parlamentoEntities, ByVal IDPERSONA As Integer)

        ' Llamada necesaria para inicializar el diseñador.
        InitializeComponent()
        _bd = bd
        _IDPERSONA = IDPERSONA
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        gcNominas.ItemsSource = AccionesPersonas.NominasConPdf(_bd, _IDPERSONA)
    End Sub
    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        ln = gcNominas.ElementosSeleccionados.Cast(Of bdParlamento.NOMINATRABAJADORCABECERA).ToList
        ' With an empty selection the message is shown and the window stays open for another try.
        If ln Is Nothing OrElse ln.Count = 0 Then
            DevExpress.Xpf.Core.DXMessageBox.Show("Seleccione primero las nóminas a imprimir")
        Else
            Me.DialogResult = True
            Me.Close()
        End If
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Recomputes the grid's total summary on each selection change, so the totals track the rows
    ''' currently selected.
    ''' </summary>
    Private Sub gcNominas_SeleccionCambiada(gc As zendaVex.tsGridControl, e As GridSelectionChangedEventArgs) Handles gcNominas.SeleccionCambiada
        gcNominas.UpdateTotalSummary()
    End Sub
End Class
