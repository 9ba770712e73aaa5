' Handlers on the person editor's grids for generating, printing and opening payroll settlements,
' recalculating loan repayments, and filling worked-in values when a job-position type or a
' payroll is picked. Generation first goes through apCL.Guardar and ends by refreshing through
' apCL. Printing downloads the stored PDF over SFTP and opens it locally. The cell-change handlers
' copy data from the chosen catalog row into the edited row, and the binding handler opens a
' detail view keyed by the selected row's ID.
Imports System.IO
Imports System.Windows
Imports System.Data.Objects
Imports bdParlamento.Utilidades
Imports BRIBEFEN.UTILIDADES
Imports bdParlamento
Imports DevExpress.XtraRichEdit.Commands
Imports BRIBEFEN
Imports zendaVex
Imports System.Data.SqlClient
Imports DevExpress.Utils
Imports System.Data.Entity
Imports bdReloj.Utilidades
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.XtraReports.UI
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Grid
Imports GestionParlamento.Calculos

Partial Public Class ucPersona
    Inherits System.Windows.Controls.UserControl

    Private Sub GenerarLiquidacion(sender As Object, e As Windows.RoutedEventArgs)
        ' A True result from Guardar ends generation, so nothing is calculated in that case.
        If apCL.Guardar(Nothing, Nothing, False, False) = True Then Exit Sub
        Dim ObjetoPersona = CType(apCL.DataContext, PERSONAS)
        Dim bdX = bdParlamento.Utilidades.NuevaConexion(apCL.dcn.BasesDatos(0), bdParlamento.NivelLogs.Desactivado, "", "")
        ' The query yields the person's ID once per matching row in the new context, so the list
        ' is empty when the person is not found there.
        Dim x As List(Of Integer) = (From p In bdX.PERSONAS Where p.IDPERSONA = ObjetoPersona.IDPERSONA Select ObjetoPersona.IDPERSONA).ToList
        Dim nx = CType(gcLiquidaciones.CurrentItem, NOMINATRABAJADORCABECERA)
        ' The settlement is built for the payroll of the focused row in gcLiquidaciones and for
        ' just this one person.
        Dim liq As New Calculos.liquidaciones(nx.IDNOMINA.Value, x, apCL.dcn.BasesDatos(0), True)
        liq.Iniciar()
        ' The flag is set before RefrescaUC so that the refresh reloads the control and shows the
        ' new settlement.
        apCL.Refrescar = True
        apCL.RefrescaUC(False, False)

    End Sub

    Private Sub ImprimirLiquidacion(sender As Object, e As Windows.RoutedEventArgs)
        Dim p = CType(gcLiquidaciones.CurrentItem, NOMINATRABAJADORCABECERA)
        Dim ficheroTemporal As String = norbeno.Utilidades.ObtieneFicheroAleatorio("pdf")
        Dim cFTP = bdParlamento.Utilidades.ConectaServidorSftp(bd)
        cFTP.Connect()
        ' The remote path is built as folder, year, zero-padded month, then year, month, dash and
        ' person ID. For month 7 and person 45 of an ordinary payroll this gives
        ' nominas/ordinarias/<year>/07/<year>07-45.pdf.
        Dim carpetaOrigen As String = "nominas/ordinarias/"
        If p.ESLIQUIDACIONDIPUTADO = True Then
            carpetaOrigen = "nominas/dietas/"
        End If
        carpetaOrigen = carpetaOrigen + p.AÑONOMINA.ToString + "/"
        carpetaOrigen = carpetaOrigen + p.MESNOMINA.ToString.PadLeft(2, "0"c) + "/"
        carpetaOrigen = carpetaOrigen + p.AÑONOMINA.ToString + p.MESNOMINA.ToString.PadLeft(2, "0"c) + "-" + p.IDPERSONA.ToString + ".pdf"
        ' Each branch disconnects on its own, and the download branch does it in Finally, so the
        ' connection is closed even if the download throws.
        If cFTP.Exists(carpetaOrigen) = True Then
            Dim vRuta As String = norbeno.Utilidades.ObtieneFicheroAleatorio("pdf")
            Dim vTemp As New FileStream(vRuta, FileMode.Create)
            Try
                cFTP.DownloadFile(carpetaOrigen, vTemp, Nothing)
            Finally
                cFTP.Disconnect()
                vTemp.Close()
            End Try
            ' The downloaded file is opened with the program the system associates with PDF files.
            Process.Start(vRuta)
        Else
            cFTP.Disconnect()
            DXMessageBox.Show("LIQUIDACIÓN  NO EXISTENTE, GENÉRELA")
        End If

    End Sub

    Private Sub btGenerarAmortizacion_Click(sender As Object, e As Windows.RoutedEventArgs)
        ' Any exception, including a missing NOM.PIBE value or starting payroll, ends the
        ' recalculation and shows the error to the user.
        Try
            If DXMessageBox.Show("¿Está seguro de querer eliminar las amortizaciones existentes y recalcularlas de nuevo?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                Dim PR As PRESTAMOS
                ' When the focused handle equals this fixed value, the row is read before the edit
                ' is committed. Otherwise the edit is committed first and the focused row is read
                ' afterwards.
                If gcPrestamos.View.FocusedRowHandle = -2147483647 Then
                    PR = gcPrestamos.GetRow(gcPrestamos.View.FocusedRowHandle)
                    gcPrestamos.View.CommitEditing(True, False)
                Else
                    gcPrestamos.View.CommitEditing(True, False)
                    PR = gcPrestamos.GetFocusedRow()
                End If
                ' This runs only after the user confirms the prompt, which warns that existing
                ' repayments are deleted and rebuilt.
                AccionesPersonas.GeneraAmortizaciones(bd, PR)
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub


    Private Sub tvPuestosTrabajos_CellValueChanging(sender As Object, e As CellValueChangedEventArgs) Handles tvPuestosTrabajos.CellValueChanging
        ' Only the job-position type column is handled. A change to any other column leaves the
        ' row as it is.
        Dim nombreColumna = CType(CType(e, CellValueChangedEventArgs).Column, ColumnBase).FieldName.ToLower
        Select Case nombreColumna
            Case "idtipopuestotrabajo"
                If CType(e, CellValueChangedEventArgs).Value IsNot Nothing Then
                    Dim IDTIPO As Integer = CType(CType(e, CellValueChangedEventArgs).Value, Integer)
                    Dim PT As PUESTOSTRABAJO = CType(CType(e, RowEventArgs).Row, PUESTOSTRABAJO)
                    ' First throws if no type matches the ID. No handler catches that here, so the
                    ' edit's event fails.
                    Dim TP As TIPOSPUESTOSTRABAJO = (From x In bd.TIPOSPUESTOSTRABAJO Where x.IDTIPOPUESTO = IDTIPO).First
                    PT.IDGRUPOFUNCIONARIO = TP.IDGRUPOFUNCIONARIO
                    PT.NIVEL = TP.NIVEL
                    PT.EPIGRAFE = TP.EPIGRAFE
                    PT.GRUPOTARIFA = TP.GRUPOTARIFA
                    PT.IDTIPO = TP.IDTIPOPERSONA
                    ' Existing concepts are removed before the type's template concepts are copied
                    ' in. Switching the type therefore replaces the concepts instead of adding to
                    ' them.
                    PT.CONCEPTOSPUESTOSDETRABAJO.Clear()

                    Dim CTP = (From x In bd.CONCEPTOSTIPOSPUESTOSTRABAJO Where x.IDTIPOPUESTOSTRABAJO = IDTIPO).ToList
                    For Each c In CTP
                        ' Each concept is a new object with its fields copied from the template,
                        ' so later edits to the position do not change the template rows.
                        Dim CPT As New CONCEPTOSPUESTOSDETRABAJO With {.NOMBRE = c.NOMBRE, .DESCRIPCION = c.DESCRIPCION, .IMPORTE = c.IMPORTE, .CONCEPTOAPLICACIONPRESUPUESTARIA = c.CONCEPTOAPLICACIONPRESUPUESTARIA, .APLICACIONPRESUPUESTARIA = c.APLICACIONPRESUPUESTARIA, .RETRIBUCIONES = c.RETRIBUCIONES, .DEDUCCIONES = c.DEDUCCIONES, .COTIZASEGURIDADSOCIAL = c.COTIZASEGURIDADSOCIAL, .COTIZAIRPF = c.COTIZAIRPF, .EXTRA = c.EXTRA, .IDCONCEPTOGENERAL = c.IDCONCEPTOGENERAL}
                        PT.CONCEPTOSPUESTOSDETRABAJO.Add(CPT)
                    Next
                End If
        End Select
    End Sub

    Private Sub tvIncidencias_CellValueChanging(sender As Object, e As CellValueChangedEventArgs) Handles tvIncidencias.CellValueChanging
        Try
            ' A cleared value changes nothing, so the incidence keeps its previous month and
            ' dates.
            If CType(e, CellValueChangedEventArgs).Value Is Nothing Then Exit Sub
            Dim nombreColumna = CType(CType(e, CellValueChangedEventArgs).Column, ColumnBase).FieldName.ToLower
            Select Case nombreColumna
                Case "idnomina"
                    Dim IDNOMINA As Integer = CType(CType(e, CellValueChangedEventArgs).Value, Integer)
                    Dim INCID As INCIDENCIAS = CType(CType(e, RowEventArgs).Row, INCIDENCIAS)
                    ' If no payroll matches, First throws before any field is set. The incidence
                    ' stays as it was and the error only goes to the debug output.
                    Dim NOM As bdParlamento.NOMINAS = (From x In bd.NOMINAS Where x.IDNOMINAS = IDNOMINA).First
                    INCID.MESNOMINA = NOM.MES
                    INCID.AÑONOMINA = NOM.AÑO
                    ' The payroll's dates, by which the engine takes the incidence
                    INCID.FECHAINICIO = NOM.FECHAINICIO
                    INCID.FECHAFIN = NOM.FECHAFIN
            End Select
        Catch ex As Exception
            Debug.Write(ex.Message)
        End Try
    End Sub
    Private Sub apCL_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
        Try
            Dim nombreColumna = CType(Celda, GridColumnData).Column.FieldName.ToLower
            Select Case nombreColumna
                Case "nominas.descripcion"
                    Dim IDNOMINATRABAJADOR As Integer
                    ' The same field is used by two grids. The column caption decides whether the
                    ' ID is read from the selected row of gcLiquidaciones or of gcNominas.
                    If CType(Celda, GridColumnData).Column.ActualColumnChooserHeaderCaption <> "Liquidación" Then
                        ' Only the first selected item is used. With no selection the access
                        ' throws, and the Catch below swallows the error.
                        IDNOMINATRABAJADOR = CType(gcNominas.SelectedItems.Item(0), NOMINATRABAJADORCABECERA).IDNOMINATRABAJADOR
                    Else
                        IDNOMINATRABAJADOR = CType(gcLiquidaciones.SelectedItems.Item(0), NOMINATRABAJADORCABECERA).IDNOMINATRABAJADOR
                    End If
                    Dim NP As New ucNominaPersona
                    ' The detail view opens in the document group of the hosting window, which is
                    ' assumed to be a dxwInicio. Any other host makes the cast throw.
                    Dim ventana = CType(Window.GetWindow(Me), dxwInicio)
                    Comun.AbrirUcCL(NP, ventana.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, IDNOMINATRABAJADOR, True)
                Case "fechacalculo"
                    ' The IRPF history view is opened for the first selected row of
                    ' gcHistoricoRegul, passing the same apCL settings used for the payroll view.
                    Dim IDHISTORICOIRPF As Integer = gcHistoricoRegul.SelectedItems.Item(0).idHistoricoIRPF
                    Dim NP As New ucHistoricoIRPF
                    Dim ventana = CType(Window.GetWindow(Me), dxwInicio)
                    Comun.AbrirUcCL(NP, ventana.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, IDHISTORICOIRPF, True)

            End Select
        Catch ex As Exception
            Debug.Write(ex.Message)
        End Try
    End Sub

End Class
