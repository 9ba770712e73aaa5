' Event handlers for the person editor that print documents, derive grid values, enable
' context-menu items and run follow-up actions after saving. Most act on the PERSONAS object held
' as the DataContext of apCL or of the control, and write changes through grid cells or entity
' properties. Print requests, new legislature rows and saves all work on that current person, so
' it must be set before they run. The context-menu handlers only toggle IsEnabled, based on
' whether a grid has a current item or a focused group row.
Imports System.Data.Entity
Imports System.Data.Objects.DataClasses
Imports System.Data.Objects
Imports System.Windows
Imports ZENDAVEX
Imports bdParlamento
Imports norbeno
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Printing
Imports ListadosParlamento
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Bars
Imports DevExpress.Docs

Partial Public Class ucPersona
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin

    Private Sub apCL_ImprimirPlantilla(sender As Object, e As ItemClickEventArgs, idPlantilla As Integer) Handles apCL.ImprimirPlantilla
        ' Negative template ids select built-in actions rather than a stored template; only -1 is
        ' handled, and any other negative id does nothing.
        If idPlantilla < 0 Then
            Select Case idPlantilla
                Case -1
                    Dim p As PERSONAS = apCL.DataContext
                    ' The dialog is opened for the current person's IDPERSONA, and merging happens
                    ' only when ShowDialog returns True.
                    Dim df As New dxwImpresionVariasNominas(bd, p.IDPERSONA)
                    If df.ShowDialog Then
                        Dim s As String = norbeno.Utilidades.ObtieneFicheroAleatorio("pdf")

                        ' Each selected item in df.ln contributes its FICHEROS.FICHERO file, in
                        ' list order, to one PDF written to s.
                        TSpdfUtils.pdf.UnePdfs(df.ln.Select(Function(x) x.FICHEROS.FICHERO).ToArray, s, True, True, Nothing, True)

                        ' Opens the merged PDF with the shell's default handler for that file
                        ' type.
                        System.Diagnostics.Process.Start(s)
                    End If

            End Select
        Else
            ' MuestraImpresos takes a list, so the single current person is wrapped in one.
            Dim l As New List(Of PERSONAS)
            l.Add(apCL.DataContext)
            Comun.MuestraImpresos(bd, idPlantilla, l, apCL.GrupoDocumentos, ZENDAVEX.Comun.dm.DockController, "", Nothing, False)
        End If


    End Sub
    Private Sub tvproductividad_CellValueChanged(sender As Object, e As DevExpress.Xpf.Grid.CellValueChangedEventArgs) Handles tvproductividad.CellValueChanged
        Try
            If Not e.Value Is Nothing Then
                Select Case CType(e.Column, ColumnBase).FieldName.ToLower
                    Case "importetotal"
                        ' Typing an annual total derives the monthly amount: for example, 1200
                        ' gives IMPORTEMES 100.
                        Dim importeTotal As Double = e.Value
                        Dim p As PRODUCTIVIDAD = e.Row
                        p.IMPORTEMES = importeTotal / 12
                End Select
            End If
        Catch ex As Exception
            ' Any conversion or cast failure is only written to debug output, leaving IMPORTEMES
            ' unchanged.
            Debug.Write(ex.Message)
        End Try
    End Sub

    Private Sub menucontextualabierto(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' mi and mig stay disabled while no payroll row is current.
        If gcNominas.CurrentItem Is Nothing Then
            mi.IsEnabled = False
            mig.IsEnabled = False
        Else
            mi.IsEnabled = True
            mig.IsEnabled = True
        End If

        ' miexp and miacu are enabled only when the focused row is a group row.
        If gcNominas.IsGroupRowHandle(gcNominas.View.FocusedRowHandle) Then
            miexp.IsEnabled = True
            miacu.IsEnabled = True
        Else
            miexp.IsEnabled = False
            miacu.IsEnabled = False
        End If

        If gcNominaTrabajadorLineas.CurrentItem Is Nothing Then
            miGeneraIncidencia.IsEnabled = False
        Else
            miGeneraIncidencia.IsEnabled = True
        End If
    End Sub
    Private Sub menucontextualabiertopuestostrabajo(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If gcPuestosTrabajo.CurrentItem Is Nothing Then
            miRPB.IsEnabled = False
            miRPP.IsEnabled = False
        Else
            miRPB.IsEnabled = True
            miRPP.IsEnabled = True
        End If

    End Sub
    ''' <summary>
    ''' Toggles the same mi and mig items as menucontextualabierto, but from the settlements grid,
    ''' so the menu opened last decides their state.
    ''' </summary>
    Private Sub menucontextualabiertodip(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If gcLiquidaciones.CurrentItem Is Nothing Then
            mi.IsEnabled = False
            mig.IsEnabled = False
        Else
            mi.IsEnabled = True
            mig.IsEnabled = True
        End If
    End Sub

    Private Sub tvIncidenciasLiquidaciones_InitNewRow(ByVal sender As Object, ByVal e As DevExpress.Xpf.Grid.InitNewRowEventArgs) Handles tvIncidenciasLiquidaciones.InitNewRow
        ' Rows added in this view are always marked as settlement incidents.
        gcIncidenciasLiquidaciones.SetCellValue(e.RowHandle, "ESDELIQUIDACION", True)
    End Sub

    Private Sub tvLegislaturas_InitNewRow(ByVal sender As Object, ByVal e As DevExpress.Xpf.Grid.InitNewRowEventArgs) Handles tvLegislaturas.InitNewRow
        Dim pfi As PERSONAS = Me.DataContext

        ' Sorted by legislature NUMERO, so Last is the highest number: with 9, 10 and 11, the
        ' values of 11 are copied.
        Dim orderListqle = From x In pfi.PERSONASLEGISLATURAS.OrderBy(Function(x) x.LEGISLATURAS.NUMERO)

        ' With no existing legislatures the new row gets no defaults.
        If orderListqle.Count > 0 Then
            Dim y As PERSONASLEGISLATURAS = orderListqle.Last

            gcLegislaturas.SetCellValue(e.RowHandle, "IDPARTIDOPOLITICO", y.IDPARTIDOPOLITICO)
            gcLegislaturas.SetCellValue(e.RowHandle, "PORCENTAJEAPARTIDO", y.PORCENTAJEAPARTIDO)
            gcLegislaturas.SetCellValue(e.RowHandle, "PORCENTAJEAPERSONA", y.PORCENTAJEAPERSONA)
            gcLegislaturas.SetCellValue(e.RowHandle, "CANTIDADAPERSONA", y.CANTIDADAPERSONA)
            gcLegislaturas.SetCellValue(e.RowHandle, "CANTIDADAPARTIDO", y.CANTIDADAPARTIDO)
            gcLegislaturas.SetCellValue(e.RowHandle, "CUENTABANCARIA", y.CUENTABANCARIA)
        End If
    End Sub

    Private Sub tvLegislaturas_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles tvLegislaturas.CellValueChanged
        Dim pfi As PERSONASLEGISLATURAS = e.Row

        Select Case CType(e.Column, ColumnBase).FieldName.ToLower
            Case "idlegislatura"
                Dim lg As LEGISLATURAS = (From x In bd.LEGISLATURAS Where x.IDLEGISLATURA = pfi.IDLEGISLATURA).First
                ' Only dates still empty are filled from the chosen legislature, so dates already
                ' entered are kept.
                If Not pfi.FECHAFIN.HasValue Then
                    pfi.FECHAFIN = lg.FECHAFIN
                End If
                If Not pfi.FECHAINICIO.HasValue Then
                    pfi.FECHAINICIO = lg.FECHAINICIO
                End If
        End Select



    End Sub

    Private Sub apCL_DespuesGuardar(sender As Object, e As ItemClickEventArgs, Cancelar As Boolean) Handles apCL.DespuesGuardar
        Dim per As PERSONAS = apCL.DataContext
        ' The callback asks the user with a Yes/No box and returns True only for Yes.
        AccionesPersonas.EliminaNominasPosterioresBaja(bd, per, Function(Mensaje) DXMessageBox.Show(Mensaje, "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes)
    End Sub

    Private Sub cbNominaOrigenDeDatos_LostFocus(sender As Object, e As RoutedEventArgs) Handles cbNominaOrigenDeDatos.LostFocus
        Try
            ' Aligns the application combo with the data source combo's DataContext; any exception
            ' is ignored.
            cbNominaAplicacion.DataContext = cbNominaOrigenDeDatos.DataContext
        Catch ex As Exception

        End Try

    End Sub

End Class
