' Event handlers for a person user control: one resets the presence filter and refreshes the
' selection, two others create or delete the amortization rows of the selected loan through the vj
' context and report the outcome with tsw.General.Aviso, and a separate class groups fields for
' two entries side by side.
Imports System.ComponentModel.DataAnnotations
Imports bd = bdParlamento
Imports tsw = zendaVex
Imports dev = DevExpress.Xpf.Grid
Imports System.Data.Entity.Core.Objects
Imports DevExpress.XtraPrinting.Native.ExportOptionsPropertiesNames
Imports bdParlamento

Partial Public Class ucPersona
    Inherits System.Windows.Controls.UserControl
    Implements tsw.IApCabLin


#Region "Interface"


    Private Sub btRotar_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

    End Sub


    Private Sub hlFechaInicio_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' The filter is widened before the refresh so that the reloaded selection is not limited
        ' by presence.
        ad.FILTROPERSONA.PRESENCIA = bd.PersonasPresencia.Todos
        dtspPersonas_OnActualizarSeleccionado(Nothing)
    End Sub


#Region "Amortizaciones"
    Private Sub btGenerarAmortizacion_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Nothing happens without any message when no loan is selected, its granted amount is
            ' zero, or the preferences item is active in the nav bar.
            If Not PrestamoSeleccionado Is Nothing AndAlso PrestamoSeleccionado.IMPORTECONCEDIDO <> 0 AndAlso ClientenavBar.SelectedItemName <> tpPreferencias.Name Then

                ' Existing rows for the loan block generation, so amortizations are never
                ' duplicated.
                If vj.AmortizacionesPrestamos.Any(Function(x) x.IDPRESTAMOS = PrestamoSeleccionado.IDPRESTAMOS) Then
                    tsw.General.Aviso("El préstamo ya tiene amortizaciones.")
                Else
                    GenerarAmortizacion()
                End If

            End If

        Catch ex As Exception
            tsw.General.Aviso(ex.Message)
        Finally
        End Try
    End Sub

    Private Sub btEliminaAmortizacion_Click(sender As Object, e As RoutedEventArgs)
        Try
            If Not PrestamoSeleccionado Is Nothing Then
                If vj.AmortizacionesPrestamos.Any(Function(x) x.IDPRESTAMOS = PrestamoSeleccionado.IDPRESTAMOS) Then
                    vj.AmortizacionesPrestamos.RemoveRange(vj.AmortizacionesPrestamos.Where(Function(x) x.IDPRESTAMOS = PrestamoSeleccionado.IDPRESTAMOS))
                    ' Saving only when the context reports changes avoids a needless round trip.
                    If vj.HasChanges Then vj.SaveChanges()
                    tsw.General.Aviso("Se han eliminado las amortizaciones del préstamo.")
                Else
                    tsw.General.Aviso("El préstamo no tiene amortizaciones.")
                End If

            End If
        Catch exx As OptimisticConcurrencyException
            ' On a concurrency conflict, ClientWins keeps the local removals and the save is tried
            ' once more; a second failure is not caught by this handler.
            vj.Refresh(RefreshMode.ClientWins, vj.AmortizacionesPrestamos)
            If vj.HasChanges Then vj.SaveChanges()
        Catch ex As Exception
            tsw.General.Aviso(ex.Message)
        End Try

    End Sub

#End Region


#End Region

End Class

''' <summary>
''' Each property set is suffixed 1 or 2, one for each of the two entries.
''' </summary>
Public Class TarjetaVerticalDiputado
    Public Property PuestoEnTarjeta1 As String
    Public Property Tratamiento1 As String
    Public Property Nombre1 As String
    Public Property Dni1 As String
    Public Property Foto1 As Byte()
    Public Property Foto1Ori As Byte()
    Public Property PuestoEnTarjeta2 As String
    Public Property Tratamiento2 As String
    Public Property Nombre2 As String
    Public Property Dni2 As String
    Public Property Foto2 As Byte()
    Public Property Foto2Ori As Byte()
End Class
