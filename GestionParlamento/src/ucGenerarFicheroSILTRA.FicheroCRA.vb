' Produces a CRA file for the payroll rows selected in the grid and then lists their CRA brackets
' in a report. The first selected row supplies the payroll and the period for the whole batch. The
' chosen contribution account supplies the file-name prefix. FicheroCRA.EscribeFicheroCRA writes
' the file and fills RES, which the report then reads. Any failure along the way ends in a warning
' box.
Imports GestionParlamento.Calculos
Imports System.Data.Objects
Imports System.Text
Imports System.IO
Imports DevExpress.XtraReports.UI
Imports bdParlamento

Partial Public Class ucGenerarFicheroSILTRA
    Inherits System.Windows.Controls.UserControl

    Private Sub GenerarFicheroCRA(Modi As String, Antiguo As Boolean)
        Try
            Dim lis As List(Of NOMINATRABAJADORCABECERA) = gcNominas.ElementosSeleccionados.Cast(Of NOMINATRABAJADORCABECERA).ToList
            If lis.Count = 0 Then Throw New Exception("Marque primero las personas de las que quiere generar el fichero de BASES SILTRA")
            ' Only the first selected row fixes the payroll, year and month, so selected rows from
            ' other periods are still written under this one.
            Dim imk As NOMINATRABAJADORCABECERA = lis(0)
            Dim n As bdParlamento.NOMINAS = bd.NOMINAS.First(Function(x) x.IDNOMINAS = imk.IDNOMINA)
            Dim iml As Integer = cbCuentaCotizacionPatronal.EditValue
            ' First throws when no account matches the combo value, and the Catch turns that into
            ' a warning.
            Dim cc As CUENTASCOTIZACIONPATRONAL = bd.CUENTASCOTIZACIONPATRONAL.First(Function(x) x.IDCUENTACOTIZACIONPATRONAL = iml)
            Dim CodigoEmpresa As String = bd.CUENTASCOTIZACIONPATRONAL.First(Function(x) x.IDCUENTACOTIZACIONPATRONAL = iml).LETRAIDENTIFICACIONFICHERO

            Dim fecha As String = ((Now.Date.Year Mod 100).ToString & Now.Date.Month.ToString.PadLeft(2, "0") & Now.Date.Day.ToString)

            Dim nomina As String = imk.AÑONOMINA.ToString & imk.MESNOMINA.ToString.PadLeft(2, "0")

            'Generamos los Cra de todos los elementos seleccionados
            Dim mSaveDialog As New Microsoft.Win32.SaveFileDialog
            ' For year 2024, month 3 and letter X, nomina is "202403", so the name becomes
            ' "X240301.CRA".
            mSaveDialog.FileName = CodigoEmpresa & nomina.Substring(2, 4) & "01" & ".CRA"
            mSaveDialog.Filter = "Archivo CRA|*.CRA"
            mSaveDialog.DefaultExt = ".CRA"
            Dim RES As New List(Of NominaPersonaTramosCra)

            ' ShowDialog returns a nullable Boolean, and a cancel or Nothing skips writing.
            If mSaveDialog.ShowDialog() Then
                FicheroCRA.EscribeFicheroCRA(bd, lis, imk, cc, CodigoEmpresa, nomina, Modi, Antiguo, mSaveDialog.FileName, RES)
                DevExpress.Xpf.Core.DXMessageBox.Show("Se han generado " & lis.Count.ToString & " Bases SILTRA " & mSaveDialog.FileName, "Generación Fichero Bases SILTRA")
            End If
            ' This runs even when the dialog was cancelled, and RES is then still empty.
            Informes.ListadotramosCRA(RES, n, bd, apLineas.GrupoDocumentos, zendaVex.Comun.dm.DockController)
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try
    End Sub
End Class
