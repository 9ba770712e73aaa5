' Part of a user control that exposes a fixed title and the payslip grid to the IApLineas host,
' then routes numbered toolbar actions to the SILTRA and CRA file-generation routines. Choosing a
' contribution account reloads the payslip headers. Selecting grid rows recomputes a net total,
' which then flows into the filter group's header text.
Imports System.Windows.Controls
Imports Oracle.ManagedDataAccess.Client
Imports zendaVex
Imports DevExpress.Xpf.Editors.Validation
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports System.Windows

Partial Public Class ucGenerarFicheroSILTRA
    Inherits System.Windows.Controls.UserControl
    Implements IApLineas


    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Generar Ficheros SILTRA"
        End Get
    End Property

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gcNominas
    End Function


    Private Sub apLineas_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles apLineas.EjecutarAccion

        ' Ids 7, 8 and 9 all call GenerarFicheroCRA and differ only in the code letter and Boolean
        ' passed. Ids outside 1–9 match no case and do nothing.
        Select Case idAccion
            Case 1
                GenerarFicheroDeBasesSILTRA()
            Case 2
                GenerarSolicitudDeBorrador()
            Case 3
                GenerarSolicitudTrabajadoresTramos()
            Case 4
                GenerarSolicitudDeCalculos()
            Case 5
                GenerarSolicitudDeConfirmacion()
            Case 6
            Case 7
                GenerarFicheroCRA(" ", False)
            Case 8
                GenerarFicheroCRA("M", False)
            Case 9
                GenerarFicheroCRA("M", True)

        End Select

    End Sub


    Private Sub cbCuentaCotizacionPatronal_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles cbCuentaCotizacionPatronal.EditValueChanged
        ' Clearing the combo does not reload, so the grid keeps the rows from the last chosen
        ' account.
        If cbCuentaCotizacionPatronal.EditValue IsNot Nothing Then
            ObtieneNominaTrabajadorCabecera()
        End If
    End Sub

    Private Sub gcNominas_SeleccionCambiada(gc As tsGridControl, e As DevExpress.Xpf.Grid.GridSelectionChangedEventArgs) Handles gcNominas.SeleccionCambiada
        ' Sums TOTALLIQUIDO over the selected rows, giving 0 for an empty selection. For example,
        ' rows of 1200.50 and 800 give 2000.50.
        tbTotal.EditValue = gcNominas.ElementosSeleccionados.Cast(Of bdParlamento.NOMINATRABAJADORCABECERA).ToList.Sum(Function(x) x.TOTALLIQUIDO)
    End Sub

    Private Sub ucGenerarFicheroSILTRA_DragEnter(sender As Object, e As System.Windows.DragEventArgs) Handles Me.DragEnter

    End Sub

    ' tbTotal (height 0) holds the selected payslips' net total: its text is shown in the group header.
    Private Sub tbTotal_DisplayTextChanged(sender As Object, e As EventArgs)
        Dim cabecera = CStr(lgFiltro.Header)
        ' CStr of a Nothing or non-string header can yield Nothing, and Contains would then fail.
        If cabecera Is Nothing Then cabecera = ""
        ' Removes any earlier total so updates replace it instead of stacking. For example,
        ' "Filtro - Total: 10" becomes "Filtro" before the new total is appended.
        If cabecera.Contains(" - Total: ") Then cabecera = cabecera.Substring(0, cabecera.IndexOf(" - Total: "))
        lgFiltro.Header = cabecera & " - Total: " & tbTotal.DisplayText
    End Sub

    Private Sub gcTmp_ContextMenuOpening(sender As Object, e As System.Windows.Controls.ContextMenuEventArgs)
    End Sub
End Class
