' Handles the print and export actions of the line toolbar by building a spreadsheet of RC data
' for one year and month range and saving it as an .xls file the user picks. The handler reads the
' year, month range, selected personnel types and payroll type from the control's editors. It
' checks that payroll records cover the whole range, passes everything to ResumenRC.GeneraRC and
' writes the returned workbook to disk. A splash screen shows progress and is closed on every exit
' path.
Imports DevExpress.Printing
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports GestionParlamento.apLineas
Imports System.IO
Imports System.Data.Objects.SqlClient.SqlFunctions
Imports bdParlamento
Imports zendaVex

Partial Public Class ucResumenNominaAnual
    Inherits System.Windows.Controls.UserControl

    Private Sub apLineas_EjecutarAccion(ByVal sender As Object, ByVal e As ItemClickEventArgs, ByVal idAccion As Integer) Handles apLineas.EjecutarAccion
        Try

            Select Case idAccion
                ' Both actions lead to the same file export, and any other action id does nothing.
                Case accionBase.Imprimir, accionBase.Exportar
                    Dim Año As Integer = teAño.EditValue
                    Dim MesIni As Integer = teMesIni.EditValue
                    Dim MesFin As Integer = teMesFin.EditValue
                    Dim sfd As New Microsoft.Win32.SaveFileDialog
                    sfd.FileName = "RC_PERSONAL_" & Año.ToString & "del mes_" & MesIni.ToString & "_al mes_" & MesFin.ToString & ".xls"
                    sfd.Filter = "Archivo xls|*.xls"
                    sfd.DefaultExt = ".xls"
                    Dim nomPersTra As New List(Of GestionParlamento.Calculos.NominaPersonaTramosCra)
                    ' Nothing is generated if the user cancels the dialog.
                    If sfd.ShowDialog Then
                        If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)()
                        DXSplashScreen.SetState("Generando RC ...")

                        Dim idTipoPersonal = (From x As TipoPersonal In gcTipo.ElementosSeleccionados).Select(Function(x) x.id).ToArray
                        ' First throws when no enumeration matches, and the Catch block below then
                        ' reports that error.
                        Dim RegimenLaboral = bd.ENUMERACIONES.Where(Function(x) x.GRUPOSENUMERACIONES.GRUPO = "TIPPER" And x.DESCRIPCION = "DIPUTADOS").First.IDENUMERACION
                        Dim lsPersonas = bd.PERSONAS.Where(Function(x) idTipoPersonal.Contains(x.IDTIPO)).ToList
                        Dim lsidPersonas As New List(Of Integer)
                        For Each nd As PERSONAS In lsPersonas
                            lsidPersonas.Add(nd.IDPERSONA)
                        Next
                        Dim idTipoNomina As Integer = cbTipoNomina.EditValue

                        Dim FinMes = New Date(Año, MesFin, 1).AddMonths(1).AddDays(-1)
                        ' Fecha is day 1 of the start month, so MesIni 3 gives the first day of
                        ' month 3 of Año.
                        Dim Fecha = New Date(Año, MesIni, 1)
                        ' Stops when the range has no payroll rows, or fewer rows than months; for
                        ' example, months 3 to 5 need at least 3 rows of this payroll type.
                        If Not bd.NOMINAS.Any(Function(x) x.AÑO = Año And x.IDTIPO = idTipoNomina And x.MES >= MesIni And x.MES <= MesFin) OrElse
                      bd.NOMINAS.Any(Function(x) x.AÑO = Año And x.IDTIPO = idTipoNomina And x.MES >= MesIni And x.MES <= MesFin) AndAlso
                      bd.NOMINAS.Count(Function(x) x.AÑO = Año And x.IDTIPO = idTipoNomina And x.MES >= MesIni And x.MES <= MesFin) < (MesFin - MesIni) + 1 Then
                            If DXSplashScreen.IsActive Then
                                DXSplashScreen.Close()
                            End If
                            DXMessageBox.Show("No existen algunas de las nominas de las que se quieren los RC", "Atencion")
                        Else
                            ' Only the first configured database connection is passed to the
                            ' generator.
                            Dim wb = ResumenRC.GeneraRC(bd, apLineas.dcn.BasesDatos(0), Año, MesIni, MesFin, idTipoNomina, idTipoPersonal, RegimenLaboral, Fecha)
                            ' The Xls format matches the file extension, and WriteAllBytes
                            ' replaces any existing file with that name.
                            File.WriteAllBytes(sfd.FileName, wb.SaveDocument(DevExpress.Spreadsheet.DocumentFormat.Xls))
                            If DXSplashScreen.IsActive Then
                                DXSplashScreen.Close()
                            End If
                            ' Opens the saved file in the application associated with .xls.
                            Process.Start(sfd.FileName)
                        End If
                    End If

            End Select

        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "Error")
            ' The error is shown to the user and then rethrown wrapped, so the caller still sees
            ' the failure; Finally closes the splash screen again in either case.
            Throw New Exception(ex.Message & vbNewLine & ex.StackTrace, ex)
        Finally
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub

End Class
