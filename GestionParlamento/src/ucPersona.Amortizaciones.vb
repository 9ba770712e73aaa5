' Handlers for the person control: recalculating a loan's amortization schedule when a repayment
' amount is edited, deleting amortization rows, turning a payroll line into an incidence for a
' later payroll, picking or clearing the main and notification postal codes, and flagging
' extra-pay settlement when a job post's end date changes. All handlers work on the shared bd
' context, and several use the person bound to apCL.DataContext. Changes are written to the
' database only in GeneraIncidencia, which first calls apCL.Guardar and stops if it returns True.
#Region "Imports"

Imports System.Net.Mail
Imports bdParlamento
Imports DevExpress.Xpo
Imports DevExpress.XtraReports.UI
Imports DevExpress.Pdf.Native.BouncyCastle.Crypto.Tls
Imports DevExpress.Data.Filtering
Imports DevExpress.Utils.MVVM.Services
Imports DevExpress.XtraEditors
Imports DevExpress.CodeParser
Imports DevExpress.Mvvm.Native
Imports GestionParlamento.dxwFirmas
Imports System.Data.SqlClient
Imports System.Windows
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Grid
Imports DevExpress.Spreadsheet
Imports DevExpress.Pdf.Native
Imports DevExpress.Xml
Imports System.Linq.Expressions

#End Region

Partial Public Class ucPersona
    Inherits System.Windows.Controls.UserControl
    Implements zendaVex.IApCabLin

    ''' <summary>
    ''' Only edits to CANTIDADAMORTIZADA are acted on. For a row not yet amortized, the old amount
    ''' is added back to the remaining balance and the new one is subtracted, floored at 0. Example:
    ''' balance 1000, old 100, new 150 gives 950. Interest in kind uses the balance before this
    ''' payment: at rate 3 it is (950+150)*3/100/12 = 2.75, rounded to 2 decimals away from zero.
    ''' </summary>
    Private Sub tvAmortizaciones_CellValueChanged(sender As Object, e As DevExpress.Xpf.Grid.CellValueChangedEventArgs) Handles tvAmortizaciones.CellValueChanged

        Dim r As AMORTIZACIONESPRESTAMOS = e.Row
        Dim columnName As String = e.Column.FieldName.ToLower()

        Try
            Select Case columnName
                Case "cantidadamortizada"
                    If Not r.AMORTIZADO Then
                        Dim oldv As Object = e.OldValue

                        r.SALDORESTANTE = Math.Max(0, r.SALDORESTANTE + oldv - r.CANTIDADAMORTIZADA)
                        ' If no NOM.PIBE row exists, First throws and the catch below ends the
                        ' recalculation and shows the error to the user.
                        r.INTERESBANCOESPAÑA = (From x In bd.ENUMERACIONES Where x.CODIGO = "NOM.PIBE").First().VALORNUMERICO1

                        r.IMPORTEPAGOESPECIE = Math.Round(Decimal.Parse(((r.SALDORESTANTE + r.CANTIDADAMORTIZADA) * r.INTERESBANCOESPAÑA / 100) / 12), 2, MidpointRounding.AwayFromZero)

                        ' Running balance carried forward into each later installment of the same
                        ' loan.
                        Dim saldoactual As Decimal? = r.SALDORESTANTE

                        'arreglado 04/04/2023 - Si el saldoactual es menor de cero deja de recalcular
                        Dim lst As List(Of AMORTIZACIONESPRESTAMOS) = (From x In bd.AMORTIZACIONESPRESTAMOS Where x.IDPRESTAMO = r.IDPRESTAMO And x.IDAMORTIZACIONESPRESTAMOS > r.IDAMORTIZACIONESPRESTAMOS).ToList
                        ' Later rows are ordered by id, so id order is taken as the schedule
                        ' order.
                        For Each a As AMORTIZACIONESPRESTAMOS In lst.OrderBy(Function(x) x.IDAMORTIZACIONESPRESTAMOS)
                            If saldoactual > 0 Then
                                ' Installments still at 0 get the even share IMPORTE/MESES, e.g.
                                ' 1200 over 12 gives 100; non-zero amounts are kept.
                                If a.CANTIDADAMORTIZADA = 0 Then
                                    a.CANTIDADAMORTIZADA = Math.Round(CDec(r.PRESTAMOS.IMPORTE / r.PRESTAMOS.MESES), 2, MidpointRounding.AwayFromZero)
                                End If
                                ' Interest is charged on the balance before this installment is
                                ' deducted.
                                a.IMPORTEPAGOESPECIE = (saldoactual * r.INTERESBANCOESPAÑA / 100) / 12
                                a.IMPORTEPAGOESPECIE = Math.Round(Decimal.Parse(a.IMPORTEPAGOESPECIE), 2, MidpointRounding.AwayFromZero)
                                a.SALDORESTANTE = Math.Max(0, Decimal.Parse(saldoactual - a.CANTIDADAMORTIZADA))
                                ' saldoactual is not floored and may go negative. Example: from
                                ' 150 with installments of 100, the second row stores 0 and leaves
                                ' -50, so every later row falls into the branch below and is
                                ' zeroed.
                                saldoactual = saldoactual - a.CANTIDADAMORTIZADA
                            Else
                                a.IMPORTEPAGOESPECIE = 0
                                a.SALDORESTANTE = 0
                                a.CANTIDADAMORTIZADA = 0
                            End If
                        Next
                    Else
                        ' Already amortized rows keep their previous amount.
                        r.CANTIDADAMORTIZADA = e.OldValue
                        DevExpress.Xpf.Core.DXMessageBox.Show("MES YA AMORTIZADO NO ES POSIBLE RECALCULO")
                    End If
            End Select
        Catch ex As Exception
            ' Any failure, such as a missing NOM.PIBE row, stops the recalculation part way and is
            ' shown to the user.
            System.Diagnostics.Debug.Write(ex.Message)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
        End Try

    End Sub

#Region "GRID NOMINAS RECALCULO"

    Private Sub gcNominas_AntesEliminar(gc As zendaVex.tsGridControl, ByRef Cancelar As Boolean) Handles gcNominas.AntesEliminar
        Dim n As NOMINATRABAJADORCABECERA = gcNominas.CurrentItem
    End Sub

#End Region

    Private Sub GeneraIncidencia(sender As Object, e As RoutedEventArgs)

        If apCL.Guardar(Nothing, Nothing, False, False) Then
            Exit Sub
        End If

        Dim p As PERSONAS = apCL.DataContext
        Dim n As NOMINATRABAJADORLINEA = gcNominaTrabajadorLineas.CurrentItem
        ' Payrolls are compared as year*100+month, so only those strictly after the selected
        ' line's payroll are offered; month 12 of year 5 gives 512, which is below 601.
        Dim nominas As List(Of NOMINAS) = (From x In bd.NOMINAS Where x.AÑO * 100 + x.MES > n.NOMINATRABAJADORCABECERA.NOMINAS.AÑO * 100 + n.NOMINATRABAJADORCABECERA.NOMINAS.MES).ToList
        Dim w As New dxwSeleccionNomina(bd, nominas)
        If w.ShowDialog Then

            Dim ninc As New INCIDENCIAS
            ninc.IDCONCEPTOSGENERALES = n.IDCONCEPTOGENERAL
            ninc.IDNOMINA = w.Nomina.IDNOMINAS
            ninc.CANTIDAD = 1
            ' The whole line total goes into IMPORTE with CANTIDAD fixed at 1, e.g. 25 × 4 is
            ' stored as 1 × 100.
            ninc.IMPORTE = n.IMPORTE * n.CANTIDAD
            ninc.NOMINANORMAL = True
            ninc.NOMINASEGURIDADSOCIAL = True
            ninc.IRPFFICHA = True
            ninc.AÑONOMINA = w.Nomina.AÑO
            ninc.MESNOMINA = w.Nomina.MES
            ninc.FECHAINICIO = w.Nomina.FECHAINICIO
            ninc.FECHAFIN = w.Nomina.FECHAFIN
            p.INCIDENCIAS.Add(ninc)

            ' The new incidence is saved at once, outside the control's own save flow.
            bd.SaveChanges()
        End If

    End Sub

    Private Sub btEliminaAmortizacion_Click(sender As Object, e As RoutedEventArgs)

        Dim o As AMORTIZACIONESPRESTAMOS

        ' Pending cell edits are committed first, so the row passed on reflects what the user
        ' typed.
        gcAmortizacionesPrestamos.View.CommitEditing(True, False)

        o = gcAmortizacionesPrestamos.CurrentItem

        ' The grid row is removed only when EliminaAmortizacion returns True; otherwise the row
        ' stays and the user is told it is already amortized.
        If Not AccionesPersonas.EliminaAmortizacion(bd, o) Then
            DevExpress.Xpf.Core.DXMessageBox.Show("No se puede eliminar una amortización ya amortizada", "Atención")
        Else
            tvAmortizaciones.DeleteRow(tvAmortizaciones.FocusedRowHandle)
        End If

    End Sub

    Private Sub BtCancelarCodigoPostal_Click(sender As Object, e As RoutedEventArgs)
        Dim o As PERSONAS = apCL.DataContext
        ' Clearing the code is followed by the refresh so that the population and province shown
        ' stay consistent with it.
        o.CODIGOPOSTAL = ""
        o.ActualizaPoblacionProvincia()
    End Sub

    Private Sub BeCodigoPostal_DefaultButtonClick(sender As Object, e As RoutedEventArgs)
        Dim o As PERSONAS = apCL.DataContext
        Dim w As New dxwMunicipios(bd, "")
        ' Nothing changes if the municipality dialog is cancelled.
        If w.ShowDialog Then
            o.CODIGOMUNICIPIO = w.CodigoMunicipio
            o.CODIGOPOSTAL = w.CodigoPostal
            o.ActualizaPoblacionProvincia()
        End If
    End Sub

    Private Sub BtCancelarCodigoPostalNotificaciones_Click(sender As Object, e As RoutedEventArgs)
        Dim o As PERSONAS = apCL.DataContext
        o.CODIGOPOSTALNOTIFICACIONES = ""
        o.ActualizaPoblacionProvinciaNotificaciones()
    End Sub

    Private Sub BeCodigoPostalNotificaciones_DefaultButtonClick(sender As Object, e As RoutedEventArgs)
        Dim o As PERSONAS = apCL.DataContext
        Dim w As New dxwMunicipios(bd, "")
        If w.ShowDialog Then
            ' Same flow as the main address, but it fills the notification fields.
            o.CODIGOMUNICIPIONOTIFICACION = w.CodigoMunicipio
            o.CODIGOPOSTALNOTIFICACIONES = w.CodigoPostal
            o.ActualizaPoblacionProvinciaNotificaciones()
        End If
    End Sub

    Private Sub tvPuestosTrabajos_CellValueChanged(sender As Object, e As DevExpress.Xpf.Grid.CellValueChangedEventArgs) Handles tvPuestosTrabajos.CellValueChanged

        Dim columnName As String = e.Column.FieldName.ToLower()
        Select Case columnName
            Case "fechafin"
                ' Answering No leaves LIQUIDAPAGA unchanged rather than setting it to False.
                If DevExpress.Xpf.Core.DXMessageBox.Show("¿La finalización de este puesto Liquida Paga Extra?", "Atencion", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    Dim p As PUESTOSTRABAJO = e.Row
                    p.LIQUIDAPAGA = True
                End If
        End Select

    End Sub

End Class
