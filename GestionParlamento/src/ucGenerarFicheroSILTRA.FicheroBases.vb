' Builds an XML bases file for the payroll rows ticked in the grid, then opens a summary report
' for those same rows. The first row's payroll, the chosen employer contribution account and the
' form fields go to FicheroBasesSiltra.ConstruyeBases, and its result is serialised to the path
' picked in a save dialog. Named totals and settlement figures are then gathered into a Hashtable
' and passed with the rows to Informes.ListadoBasesSiltra. Any exception ends in a warning box
' instead of propagating.
Imports System.Windows
Imports DevExpress.Data
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Core
Imports zendaVex
Imports zendaVex.Comun
Imports bdParlamento
Imports System.Data.Objects
Imports Microsoft.Win32

Partial Public Class ucGenerarFicheroSILTRA
    Inherits System.Windows.Controls.UserControl
    Implements IApLineas

    Private Sub GenerarFicheroDeBasesSILTRA()
        Try
            ' The cast throws InvalidCastException if a selected element is not a
            ' NOMINATRABAJADORCABECERA, and the Catch below shows that message.
            Dim tempPersonas = (From x In gcNominas.ElementosSeleccionados).Cast(Of NOMINATRABAJADORCABECERA).ToList
            If tempPersonas.Count = 0 Then
                Throw New Exception("Marque primero las personas de las que quiere generar el fichero de BASES SILTRA")
            End If
            ' Only the first selected row's payroll id is used, so every selected row is treated
            ' as belonging to that payroll.
            Dim idNomina = tempPersonas(0).IDNOMINA

            Dim nominas = (From x In bd.NOMINAS Where x.IDNOMINAS = idNomina).First
            ' If no account is chosen, the conversion gives 0, and the First query below then
            ' throws because no row matches.
            Dim idCuentaPatronal As Integer = cbCuentaCotizacionPatronal.EditValue
            Dim cuentaPatronal = (From x In bd.CUENTASCOTIZACIONPATRONAL Where x.IDCUENTACOTIZACIONPATRONAL = idCuentaPatronal).First
            Dim NumeroLiquidacion = txtNumeroLiquidacion.EditValue
            Dim NumeroLiquidacionOriginal = (From x In bd.CUENTASCOTIZACIONPATRONAL Where x.IDCUENTACOTIZACIONPATRONAL = idCuentaPatronal).First.LETRAIDENTIFICACIONFICHERO
            ' Day, minute and second are each padded to two digits, so day 5, minute 7, second 9
            ' gives "050709".
            Dim sLetraIdFichero = Now.Day.ToString.PadLeft(2, "0") & Now.Minute.ToString.PadLeft(2, "0") & Now.Second.ToString.PadLeft(2, "0")
            Dim saveDlg As New Microsoft.Win32.SaveFileDialog
            ' Gives names like "B" + first letter + "050709.xml". An empty identification letter
            ' makes Substring throw.
            saveDlg.FileName = "B" & NumeroLiquidacionOriginal.Substring(0, 1) & sLetraIdFichero & ".xml"
            saveDlg.Filter = "Archivo xml|*.xml"
            saveDlg.DefaultExt = ".xml"
            'Sumatorio de Conceptos e Imports
            Dim Tbconcom As Double = 0
            Dim Concom As Double = 0
            Dim Tbconcome As Double = 0
            Dim Dedconexc As Double = 0
            Dim Concome As Double = 0
            Dim Comitec As Double = 0
            Dim Liqconcom As Double = 0
            Dim Tbitat As Double = 0
            Dim Itat As Double = 0
            Dim Tbimsat As Double = 0
            Dim Imsat As Double = 0
            Dim Comitat As Double = 0
            Dim Liqacctra As Double = 0
            Dim Tbotcot As Double = 0
            Dim Otcot As Double = 0
            Dim Cotempoc As Double = 0
            Dim Ocotcuoempr As Double = 0
            Dim Liqotcot As Double = 0
            Dim Liqtotal As Double = 0


            Dim htDatosPersonas = New Hashtable

            If saveDlg.ShowDialog Then
                ' The document title is the chosen file name up to its first dot.
                Dim tituloDocumento = saveDlg.SafeFileName.Split(".")(0)
                Dim fBases = FicheroBasesSiltra.ConstruyeBases(bd, tempPersonas, nominas, cuentaPatronal, tituloDocumento, cbEsrectificacion.IsChecked, cbTipo.EditValue, deFecha.DateTime, NumeroLiquidacion)

                norbeno.Utilidades.Serializar(fBases, saveDlg.FileName, False)
                DXMessageBox.Show("Se han generado " & tempPersonas.Count.ToString & " Bases SILTRA " & saveDlg.FileName, "Generación Fichero Bases SILTRA")
            End If

            ' Hashtable.Add throws on a repeated key, so each key is added only once.
            htDatosPersonas.Add("CuentaNombre", cuentaPatronal.IDCUENTACOTIZACIONPATRONAL)

            htDatosPersonas.Add("Tbconcom", Tbconcom)
            htDatosPersonas.Add("Concom", Concom)

            htDatosPersonas.Add("Tbconcome", Tbconcome)
            Dedconexc = 0
            htDatosPersonas.Add("Dedconexc", Dedconexc)
            htDatosPersonas.Add("Concome", Concome)

            htDatosPersonas.Add("Comitec", Comitec)
            ' With Concom 100, Concome 20, Comitec 5 and Dedconexc 0, Liqconcom is 115.
            Liqconcom = Concom + Concome - Comitec - Dedconexc
            htDatosPersonas.Add("Liqconcom", Liqconcom)


            htDatosPersonas.Add("Tbitat", Tbitat)
            htDatosPersonas.Add("Itat", Itat)
            htDatosPersonas.Add("Tbimsat", Tbimsat)
            htDatosPersonas.Add("Imsat", Imsat)
            htDatosPersonas.Add("Comitat", Comitat)
            ' With Itat 30, Imsat 10 and Comitat 4, Liqacctra is 36.
            Liqacctra = Itat + Imsat - Comitat
            htDatosPersonas.Add("Liqacctra", Liqacctra)

            htDatosPersonas.Add("Tbotcot", Tbotcot)
            htDatosPersonas.Add("Otcot", Otcot)
            htDatosPersonas.Add("Cotempoc", Cotempoc)
            Ocotcuoempr = Tbitat - Tbotcot
            htDatosPersonas.Add("Ocotcuoempr", Ocotcuoempr)
            Liqotcot = Otcot - Cotempoc
            htDatosPersonas.Add("Liqotcot", Liqotcot)

            ' The total settlement is the sum of the three partial settlements computed above.
            Liqtotal = Liqconcom + Liqacctra + Liqotcot
            htDatosPersonas.Add("Liqtotal", Liqtotal)

            ' The report receives the same selected rows and payroll used for the file, together
            ' with the Hashtable of figures.
            Informes.ListadoBasesSiltra(tempPersonas, nominas, bd, apLineas.GrupoDocumentos, dm.DockController, htDatosPersonas)
        Catch ex As Exception
            ' The exception is not rethrown, so the caller never sees a failure.
            DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Sub

End Class
