' Partial code-behind for a person form: the constructor decides which tabs appear for the kind of
' application, and the rest reacts to grid edits and to the apCL component changing state. When
' apCL shows a person, the person's type decides whether liquidation menu entries are added once
' to the liquidations grid, or the form turns read-only in economic management mode. In every mode
' the loaded dates and department are then kept in fields. Grid handlers fill derived values as
' the user edits: payroll month and year and concept amounts on liquidation incidents, and start
' date, balance, instalment and end date on loans. All lookups go through the shared context bd.
Imports bdParlamento
Imports zendaVex
Imports System.Media
Imports DevExpress.Xpf.Grid.Events
Imports DevExpress.Xpf.Core
Imports System.Data.Entity.Core.Objects
Imports System.Data.Objects.SqlClient
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Printing
Imports System.Windows.Threading
Imports MSNumeroLetra
Imports System.Data.Objects
Imports DevExpress.XtraReports
Imports DevExpress.XtraReports.UI
Imports System.Windows.Controls
Imports DevExpress.Utils
Imports DevExpress.Xpf.WindowsUI.Base

Partial Public Class ucPersona
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin

    ''' <summary>
    ''' Context-menu items live for the whole control; migd and midip get their headers and handlers
    ''' and join the liquidations grid menu the first time an alto cargo person is shown, and must
    ''' not be added again on later showings.
    ''' </summary>
    Dim mig As New System.Windows.Controls.MenuItem
    Dim mico As New System.Windows.Controls.MenuItem
    Dim mi As New System.Windows.Controls.MenuItem
    Dim miexp As New System.Windows.Controls.MenuItem
    Dim miacu As New System.Windows.Controls.MenuItem
    Dim miRPB As New System.Windows.Controls.MenuItem
    Dim miRPP As New System.Windows.Controls.MenuItem
    Dim miGeneraIncidencia As New System.Windows.Controls.MenuItem
    Dim migd As New System.Windows.Controls.MenuItem
    Dim midip As New System.Windows.Controls.MenuItem

    ''' <summary>
    ''' Runs while a liquidation incident cell is being edited, before the value is committed, and
    ''' writes derived fields straight onto the INCIDENCIAS row. The edited value is read as an
    ''' integer in every column: in the payroll column it is the payroll id, and in the concept
    ''' column the same number is used as a general concept id.
    ''' </summary>
    Private Sub tvIncidenciasLiquidaciones_CellValueChanging(sender As Object, e As DevExpress.Xpf.Grid.CellValueChangedEventArgs) Handles tvIncidenciasLiquidaciones.CellValueChanging
        Try
            If e.Value IsNot Nothing Then
                Dim lIdNomina As Integer = CInt(e.Value)
                Dim ic As INCIDENCIAS = CType(e.Row, INCIDENCIAS)
                ' Both lookups run for every edited column before the field is known, so a missing
                ' payroll or person aborts the handler for either column. The payroll is the edited
                ' value in the payroll column and the row's payroll in any other.
                Dim idNominaFila As Integer? = If(e.Column.FieldName.ToLower = "idnomina", lIdNomina, ic.IDNOMINA)
                Dim n As NOMINAS = (From x In bd.NOMINAS Where x.IDNOMINAS = idNominaFila).First
                Dim p As PERSONAS = (From x In bd.PERSONAS Where x.IDPERSONA = ic.IDPERSONA).First
                Select Case e.Column.FieldName.ToLower
                    Case "idnomina"
                        ic.MESNOMINA = n.MES
                        ic.AÑONOMINA = n.AÑO
                    Case "idconceptonomina"
                        ' The concept's NOMBRE picks how IMPORTE is set; a concept with any other
                        ' name leaves IMPORTE as it was.
                        Select Case (From x In bd.CONCEPTOSGENERALES Where x.IDCONCEPTOSGENERALES = lIdNomina).First.NOMBRE
                            Case "KILOMETROS"
                                ' The per-kilometre rate is keyed by the payroll's year, so a
                                ' payroll of year Y reads the enumeration coded LIQD.KMS_Y and
                                ' takes its VALORNUMERICO1.
                                Dim d As String = "LIQD.KMS_" & n.AÑO.ToString
                                ic.IMPORTE = (From x In bd.ENUMERACIONES Where x.CODIGO = d).First.VALORNUMERICO1
                            Case "ESTANCIA Y MANUTENCION"
                                Dim d As String = ""
                                ' Bands use the person's KILOMETROS with inclusive upper bounds:
                                ' 100 falls in EYM100, 150 and 200 in EYM200, 300 in EYM300 and
                                ' 301 in EYM+300, each followed by the payroll year.
                                If p.KILOMETROS <= 100 Then d = "LIQD.EYM100_" & n.AÑO.ToString
                                If p.KILOMETROS > 100 AndAlso p.KILOMETROS <= 200 Then d = "LIQD.EYM200_" & n.AÑO.ToString
                                If p.KILOMETROS > 200 AndAlso p.KILOMETROS <= 300 Then d = "LIQD.EYM300_" & n.AÑO.ToString
                                If p.KILOMETROS > 300 Then d = "LIQD.EYM+300_" & n.AÑO.ToString
                                ic.IMPORTE = (From x In bd.ENUMERACIONES Where x.CODIGO = d).First.VALORNUMERICO1
                            Case "PEAJE AUTOPISTA"
                                ' Tolls are copied from the person record, not looked up by year.
                                ic.IMPORTE = p.PEAJESAUTOPISTA
                        End Select
                End Select

            End If

        Catch ex As Exception
            ' Any failure, including First finding no matching payroll, person, concept or
            ' enumeration, is only written to debug output and swallowed, so the edit goes through
            ' with the derived fields left as they were.
            Debug.Write(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the detail view for the selected SILTRA period in the host window's document group,
    ''' passing on apCL's dcfg, dcn, dsc and OtrosParametros values and the period id.
    ''' </summary>
    Private Sub hlFechaInicio_Click(sender As Object, e As RoutedEventArgs)
        ' Reads the grid's current item, so a click with no current row fails with a null
        ' reference when p is used.
        Dim p As PERIODOSSILTRA = CType(gcPeriodosSiltra.CurrentItem, PERIODOSSILTRA)
        Dim act As New ucPeriodoSiltra(p.IDNOMINATRABAJADORCABECERA)

        ' The host window must be a dxwInicio; any other host makes DirectCast throw.
        Dim cx = DirectCast(Window.GetWindow(Me), dxwInicio)

        Comun.AbrirUcCL(act, cx.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, p.IDPERIODOSILTRA, True)

    End Sub

    ''' <summary>
    ''' Only the listed tabs have their Visibility set; tabs not named in a case, and every tab when
    ''' the type matches no case, keep the visibility given in the markup.
    ''' </summary>
    Public Sub New(TipoAplicacion As TipoAplicacionPersona, Pestaña As PestañaAAbrir)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        _TipoAplicacionPersona = TipoAplicacion
        ' The tab choice is only stored here; nothing in this constructor acts on it.
        _Pestaña = Pestaña

        Select Case _TipoAplicacionPersona
            Case TipoAplicacionPersona.SOLO_DATOS_PERSONAL
                tiNominas.Visibility = Windows.Visibility.Visible
                tiNominas.Visibility = Windows.Visibility.Visible
                tiIncidencias.Visibility = Windows.Visibility.Visible
                tiEnfermedades.Visibility = Windows.Visibility.Visible
                tiMaternidades.Visibility = Windows.Visibility.Visible
                tiDiferenciaPagoDelegado.Visibility = Windows.Visibility.Visible
                tiPermisosSinRetribucion.Visibility = Windows.Visibility.Visible
                tiHuelgas.Visibility = Windows.Visibility.Visible
                tiPuestosTrabajo.Visibility = Windows.Visibility.Visible
                tiOtrosDatos.Visibility = Windows.Visibility.Visible
                tiReduccionJornada.Visibility = Windows.Visibility.Visible
                tiTrabajadorseTiempoParcial.Visibility = Windows.Visibility.Visible
                tiSexeniosQuinquenios.Visibility = Windows.Visibility.Visible
                tiTrienios.Visibility = Windows.Visibility.Visible
                tiDiferenciaTrienios.Visibility = Windows.Visibility.Visible
                tiPrestamos.Visibility = Windows.Visibility.Visible
                tiRetencionesJudiciales.Visibility = Windows.Visibility.Visible
                tiProductividad.Visibility = Windows.Visibility.Visible
                tiHijos.Visibility = Windows.Visibility.Visible
                tiAscendientes.Visibility = Windows.Visibility.Visible
                tiOtrasRetribuciones.Visibility = Windows.Visibility.Visible
                tiIRPFDP.Visibility = Windows.Visibility.Visible
                tiIRPFHistorialRegularizaciones.Visibility = Windows.Visibility.Visible
                tiExpedientes.Visibility = Windows.Visibility.Visible
                tiPermisos.Visibility = Windows.Visibility.Visible
                tiIdioma.Visibility = Windows.Visibility.Visible
                tiHorasSindicales.Visibility = Windows.Visibility.Visible
            Case TipoAplicacionPersona.SOLO_DATOS_DIPUTADOS
                tiLiquidaciones.Visibility = Windows.Visibility.Visible
                tiAsistenciaSesiones.Visibility = Windows.Visibility.Visible
                tiAsignacionTemporalCobrada.Visibility = Windows.Visibility.Visible
                tiIncidenciasLiquidaciones.Visibility = Windows.Visibility.Visible
                tiAsistenciaSesiones.Visibility = Windows.Visibility.Visible
                tiIncidenciasLiquidaciones.Visibility = Windows.Visibility.Visible
                tiTiposSesionesPertenece.Visibility = Windows.Visibility.Visible
                tiLegislaturas.Visibility = Windows.Visibility.Visible
                tiOtrosDatosDiputados.Visibility = Windows.Visibility.Visible
                ' Deputy mode opens on the liquidations tab instead of the markup's default
                ' selection.
                DXTabPersonal.SelectedContainer = tiLiquidaciones

                tiPermisos.Visibility = Windows.Visibility.Collapsed
                tiIdioma.Visibility = Windows.Visibility.Collapsed
            ' Economic management shows the IRPF and language tabs and collapses the deputy tabs,
            ' permissions and union hours; apCL_EstadoCambiado also makes the record read-only in
            ' this mode.
            Case TipoAplicacionPersona.SOLO_DATOS_GESTIONECONOMICA
                tiIRPFDP.Visibility = Windows.Visibility.Visible
                tiIRPFHistorialRegularizaciones.Visibility = Windows.Visibility.Visible

                tiLiquidaciones.Visibility = Windows.Visibility.Collapsed
                tiAsistenciaSesiones.Visibility = Windows.Visibility.Collapsed
                tiIncidenciasLiquidaciones.Visibility = Windows.Visibility.Collapsed
                tiAsistenciaSesiones.Visibility = Windows.Visibility.Collapsed
                tiAsignacionTemporalCobrada.Visibility = Windows.Visibility.Collapsed
                tiIncidenciasLiquidaciones.Visibility = Windows.Visibility.Collapsed
                tiTiposSesionesPertenece.Visibility = Windows.Visibility.Collapsed
                tiLegislaturas.Visibility = Windows.Visibility.Collapsed
                tiPermisos.Visibility = Windows.Visibility.Collapsed
                tiIdioma.Visibility = Windows.Visibility.Visible
                tiHorasSindicales.Visibility = Windows.Visibility.Collapsed
        End Select
    End Sub

    ''' <summary>
    ''' Acts only on the Mostrando state; Nuevo and Editando are accepted with no action.
    ''' </summary>
    Private Sub apCL_EstadoCambiado(EstadoAnterior As zendaVex.EstadosCablin, EstadoNuevo As zendaVex.EstadosCablin) Handles apCL.EstadoCambiado
        Try
            Select Case EstadoNuevo
                Case EstadosCablin.Nuevo
                Case EstadosCablin.Mostrando
                    Dim per = DirectCast(apCL.DataContext, PERSONAS)
                    If _TipoAplicacionPersona <> TipoAplicacionPersona.SOLO_DATOS_GESTIONECONOMICA Then
                        ' First throws when no TIPPER.ALTOCARGO enumeration exists, and the Catch
                        ' below passes that on to the caller instead of skipping the menu setup.
                        Dim ltt = (From x In bd.ENUMERACIONES Where x.CODIGO = "TIPPER.ALTOCARGO").First.IDENUMERACION
                        If per.IDTIPO = ltt Then
                            'Botones de generacion de Liquidaciones del cargo
                            If MenuLiquidacionCargado = False And gcLiquidaciones.ContextMenu IsNot Nothing Then
                                Me.MenuLiquidacionCargado = True
                                migd.Header = "Generar Liquidación"
                                AddHandler migd.Click, AddressOf GenerarLiquidacion
                                gcLiquidaciones.ContextMenu.Items.Add(migd)
                                AddHandler gcLiquidaciones.ContextMenu.Opened, AddressOf menucontextualabiertodip

                                'Boton ver PDF Liquidacion individual
                                midip.Header = "Ver Pdf Liquidación"
                                AddHandler midip.Click, AddressOf ImprimirLiquidacion
                                gcLiquidaciones.ContextMenu.Items.Add(midip)

                            End If
                        End If
                    Else
                        ' Economic management skips the alto cargo lookup entirely and makes the
                        ' record read-only.
                        apCL.EstableceSoloLectura()
                    End If
                    ' Snapshots the alta and baja dates and the department as loaded, in every
                    ' mode; being value copies, they keep the loaded values after per is edited.
                    fechaaltaoriginal = per.FECHAALTA
                    fechabajaoriginal = per.FECHABAJA
                    iddepartamentoori = per.IDDEPARTAMENTO
                Case EstadosCablin.Editando
            End Select
        Catch ex As Exception
            ' Throw without an argument passes the original exception on with its stack trace.
            Throw
        End Try
    End Sub

    Private Sub cbTipoPersona_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles cbTipoPersona.EditValueChanged
        Try


        Catch ex As Exception

        End Try
    End Sub

    Private Sub tvPrestamos_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles tvPrestamos.InitNewRow
        Dim vPersona As PERSONAS = CType(Me.DataContext, PERSONAS)

        ' A new loan starts with both start and end set to the current date and time until a start
        ' payroll or MESES is chosen.
        gcPrestamos.SetCellValue(e.RowHandle, "FECHAINICIO", Now)
        gcPrestamos.SetCellValue(e.RowHandle, "FECHAFIN", Now)

    End Sub

    ''' <summary>
    ''' Runs after a loan cell is committed and fills dependent fields; there is no Try here, so a
    ''' failed lookup reaches the grid.
    ''' </summary>
    Private Sub tvPrestamos_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles tvPrestamos.CellValueChanged
        Select Case e.Column.FieldName.ToLower
            Case "idnominainicio"
                Dim ic As PRESTAMOS = CType(e.Row, PRESTAMOS)
                ' The start date comes from the chosen payroll's FECHAINICIO; First throws if the
                ' id matches no payroll and .Value throws if that payroll has no start date.
                ' FECHAFIN is not recomputed here, only when MESES changes.
                ic.FECHAINICIO = bd.NOMINAS.First(Function(x) x.IDNOMINAS = ic.IDNOMINAINICIO).FECHAINICIO.Value
            Case "importe"
                Dim p As PRESTAMOS = CType(e.Row, PRESTAMOS)
                ' Changing the amount resets the outstanding balance to the full amount,
                ' discarding any earlier SALDO.
                p.SALDO = p.IMPORTE
            Case "meses"
                Dim p As PRESTAMOS = CType(e.Row, PRESTAMOS)
                ' Rounds each instalment to cents, midpoint away from zero: an IMPORTE of 1000
                ' over 3 MESES gives 333.33 a month. The rounded total can differ from IMPORTE by
                ' a few cents. A MESES of zero leaves the loan as it was.
                If p.MESES = 0 Then Exit Select
                p.AMORTIZACION = Decimal.Round(p.IMPORTE / p.MESES, 2, MidpointRounding.AwayFromZero)
                ' The end date counts the starting month as the first instalment: MESES 3 from a
                ' start in month 1 ends in month 3 on the same day, and AddMonths moves a day the
                ' end month lacks to its last day, so a start on the 31st can end on the 30th or
                ' earlier.
                p.FECHAFIN = p.FECHAINICIO.AddMonths(p.MESES - 1)
        End Select
    End Sub

End Class
