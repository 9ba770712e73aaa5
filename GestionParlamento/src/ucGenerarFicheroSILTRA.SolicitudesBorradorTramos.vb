' Exports the payroll headers selected in the grid as SILTRA request XML files, either a draft
' request or a workers-by-tramos request. Both methods follow the same path: read the grid
' selection, insist on at least one row, load the payroll of the first selected header and the
' contribution account chosen in the combo, build a file name from a prefix letter, the account's
' identification letter and a date stamp, ask where to save, then serialize. The draft request is
' built by SolicitudesSiltra.ConstruyeSolicitudBorrador; the tramos request is assembled inline.
' Any failure ends in a warning box instead of a file.
Imports DevExpress.Mvvm.Native
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports zendaVex

Partial Public Class ucGenerarFicheroSILTRA
    Inherits System.Windows.Controls.UserControl
    Implements IApLineas


    Private Sub GenerarSolicitudDeBorrador()
        Try
            Dim listaNominasaEnviar As List(Of bdParlamento.NOMINATRABAJADORCABECERA) = gcNominas.ElementosSeleccionados.Cast(Of bdParlamento.NOMINATRABAJADORCABECERA).ToList()

            If listaNominasaEnviar.Count = 0 Then
                Throw New Exception("Marque primero las personas de las que quiere generar el fichero de BORRADOR SILTRA")
            End If

            Dim nominaSeleccionada As bdParlamento.NOMINATRABAJADORCABECERA = listaNominasaEnviar(0)
            ' Only the first selected header decides the payroll, and First throws if no payroll
            ' matches, which the Catch reports.
            Dim nominaN = bd.NOMINAS.Where(Function(x) x.IDNOMINAS = nominaSeleccionada.IDNOMINA).First()


            ' A missing account or an unconvertible combo value makes the conversion or First
            ' throw, which lands in the Catch.
            Dim idCuentaCotizacion As Integer = CInt(cbCuentaCotizacionPatronal.EditValue)
            Dim emp = bd.CUENTASCOTIZACIONPATRONAL.Where(Function(x) x.IDCUENTACOTIZACIONPATRONAL = idCuentaCotizacion).First()

            Dim Letra = bd.CUENTASCOTIZACIONPATRONAL.Where(Function(x) x.IDCUENTACOTIZACIONPATRONAL = idCuentaCotizacion).First().LETRAIDENTIFICACIONFICHERO
            ' Month is padded to two digits but day is not, so month 3 and day 5 give a stamp
            ' ending in 035 while day 15 gives 0315.
            Dim diaActual = (Now.[Date].Year Mod 100).ToString() & Now.[Date].Month.ToString().PadLeft(2, "0"c) & Now.[Date].Day.ToString()


            Dim saveFileDialog As New Microsoft.Win32.SaveFileDialog
            ' Substring(0, 1) throws if the identification letter is empty, which stops the export
            ' before the dialog opens.
            saveFileDialog.FileName = "R" & Letra.Substring(0, 1) & diaActual & ".xml"
            saveFileDialog.Filter = "Archivo xml|*.xml"
            saveFileDialog.DefaultExt = ".xml"
            ' ShowDialog returns a nullable Boolean, so a cancelled dialog skips building and
            ' writing entirely.
            If saveFileDialog.ShowDialog() Then
                Dim esbf = SolicitudesSiltra.ConstruyeSolicitudBorrador(bd, listaNominasaEnviar, nominaN, emp, Letra, diaActual)

                norbeno.Utilidades.Serializar(esbf, saveFileDialog.FileName, False)

                'Alert Success
                DXMessageBox.Show("Se han generado  Solicitud de Borrador " & saveFileDialog.FileName, "Generación Solicitud de Borrador SILTRA")
            End If

        Catch ex As Exception
            ' The empty-selection message thrown above is shown here the same way as database or
            ' conversion errors.
            DXMessageBox.Show(ex.Message, "Atención", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Warning)
        End Try

    End Sub
    Private Sub GenerarSolicitudTrabajadoresTramos()
        Try
            Dim listaNominasaEnviar As List(Of bdParlamento.NOMINATRABAJADORCABECERA) = gcNominas.ElementosSeleccionados.Cast(Of bdParlamento.NOMINATRABAJADORCABECERA).ToList()

            If listaNominasaEnviar.Count = 0 Then
                Throw New Exception("Marque primero las personas de las que quiere generar el fichero de BORRADOR SILTRA")
            End If

            Dim nominaSeleccionada As bdParlamento.NOMINATRABAJADORCABECERA = listaNominasaEnviar(0)
            Dim nominaN = bd.NOMINAS.Where(Function(x) x.IDNOMINAS = nominaSeleccionada.IDNOMINA).First()


            Dim idCuentaCotizacion As Integer = CInt(cbCuentaCotizacionPatronal.EditValue)
            Dim emp = bd.CUENTASCOTIZACIONPATRONAL.Where(Function(x) x.IDCUENTACOTIZACIONPATRONAL = idCuentaCotizacion).First()

            Dim Letra = bd.CUENTASCOTIZACIONPATRONAL.Where(Function(x) x.IDCUENTACOTIZACIONPATRONAL = idCuentaCotizacion).First().LETRAIDENTIFICACIONFICHERO
            Dim diaActual = (Now.[Date].Year Mod 100).ToString() & Now.[Date].Month.ToString().PadLeft(2, "0"c) & Now.[Date].Day.ToString()


            Dim saveFileDialog As New Microsoft.Win32.SaveFileDialog
            saveFileDialog.FileName = "T" & Letra.Substring(0, 1) & diaActual & ".xml"
            saveFileDialog.Filter = "Archivo xml|*.xml"
            saveFileDialog.DefaultExt = ".xml"
            If saveFileDialog.ShowDialog() Then
                Dim esbf As New GestionParlamento.siltra.SolicitudTrabajadoresTramos
                esbf.Autorizado = emp.AUTORIZADO
                ' The external reference is the suggested file name without its extension.
                esbf.ReferenciaExterna = "T" & Letra.Substring(0, 1) & diaActual

                Dim liqBuil = New List(Of siltra.Liquidacion11)


                Dim newLiq As New siltra.Liquidacion11

                newLiq.Ccc = New siltra.CtaCot14
                ' CODIGO must hold at least eleven characters: for 28123456789 the province is 28
                ' and the number 123456789.
                newLiq.Ccc.Numero = emp.CODIGO.Substring(2, 9)
                newLiq.Ccc.Provincia = emp.CODIGO.Substring(0, 2)
                newLiq.Ccc.Regimen = emp.REGIMEN


                Dim fechDesde = New siltra.Periodo13
                fechDesde.Anho = nominaN.AÑO.ToString
                fechDesde.Mes = ObtieneMesSiltra10(nominaN.MES)
                newLiq.PeriodoDesde = fechDesde


                ' PeriodoHasta repeats PeriodoDesde, so the request covers the single month of the
                ' payroll.
                Dim fechHasta = New siltra.Periodo13
                fechHasta.Anho = nominaN.AÑO.ToString
                fechHasta.Mes = ObtieneMesSiltra10(nominaN.MES)


                newLiq.PeriodoHasta = fechHasta

                ' The liquidation type comes from the first SILTRA period of the first selected
                ' header; an empty period list or an unset type throws.
                Dim idTipoLiquidacion As Integer = listaNominasaEnviar(0).PERIODOSSILTRA.First.IDTIPOLIQUIDACION.Value
                ' The enumeration row's alphabetic value is the code written into the request.
                Dim ValorenNomina = bd.ENUMERACIONES.Where(Function(x) x.IDENUMERACION = idTipoLiquidacion).First().VALORALFABETICO1

                newLiq.Tipo = ValorenNomina

                liqBuil.Add(newLiq)


                ' The request always carries exactly one liquidation.
                esbf.Liquidacion = liqBuil.ToArray

                norbeno.Utilidades.Serializar(esbf, saveFileDialog.FileName, False)

                'Alert Success
                DXMessageBox.Show("Se han generado  Solicitud Trabajadores Tramos " & saveFileDialog.FileName, "Generación Solicitud de Trabajadores Tramos SILTRA")
            End If

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Atención", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Warning)
        End Try

    End Sub
End Class
