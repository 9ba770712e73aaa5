' Builds two SILTRA XML request files from the payroll rows ticked in gcNominas: a calculation
' request and a confirmation request. Both methods follow the same path. They check the selection,
' then load the payroll of the first selected row and the contribution account chosen in
' cbCuentaCotizacionPatronal. Next they suggest a file name from a prefix letter, the account's
' identification letter and today's date, and ask where to save. Finally they fill exactly one
' liquidation entry and serialize it. Any exception on the way is shown as a warning box instead
' of propagating.
Imports System.Windows

Partial Public Class ucGenerarFicheroSILTRA
    Inherits System.Windows.Controls.UserControl
    Implements zendaVex.IApLineas


    ''' <summary>
    ''' Produces a SolicitudCalculos holding a single liquidation entry, however many rows are
    ''' selected; only the first selected row supplies the payroll and the liquidation type.
    ''' </summary>
    Private Sub GenerarSolicitudDeCalculos()
        Try
            Dim primeraBase As bdParlamento.NOMINATRABAJADORCABECERA
            Dim listaBases As List(Of bdParlamento.NOMINATRABAJADORCABECERA) = gcNominas.ElementosSeleccionados.Cast(Of bdParlamento.NOMINATRABAJADORCABECERA).ToList
            ' An empty selection jumps to the catch block, which shows this text as the warning.
            If listaBases.Count = 0 Then Throw New Exception("Marque primero las personas de las que quiere generar el fichero de BORRADOR SILTRA")
            primeraBase = listaBases(0)

            ' First throws when no payroll matches, and that error also ends up in the warning
            ' box.
            Dim nomina As bdParlamento.NOMINAS = (From x As bdParlamento.NOMINAS In bd.NOMINAS Where x.IDNOMINAS = primeraBase.IDNOMINA).First
            Dim idCuenta As Integer = CInt(cbCuentaCotizacionPatronal.EditValue)
            Dim cuenta As bdParlamento.CUENTASCOTIZACIONPATRONAL = (From x In bd.CUENTASCOTIZACIONPATRONAL Where x.IDCUENTACOTIZACIONPATRONAL = idCuenta).First
            ' Only the first character of this identification letter is used. An empty value makes
            ' Substring(0, 1) throw, and the catch block reports it.
            Dim ReferenciaInterna = (From x In bd.CUENTASCOTIZACIONPATRONAL Where x.IDCUENTACOTIZACIONPATRONAL = idCuenta).First.LETRAIDENTIFICACIONFICHERO
            ' None of the date parts is padded except the month. For month 3 and day 5 the tail is
            ' "035", and a two-digit year below 10 contributes a single digit, so the reference
            ' length varies.
            Dim _fi As String = Now.Date.Year Mod 100 'Obtenemos el año a 2 digitos
            Dim _mi As String = Now.Date.Month.ToString.PadLeft(2, "0")
            Dim _di As String = Now.Date.Day.ToString()
            Dim referenciaEnVariable As String = _fi & _mi & _di

            Dim FileSave As New Microsoft.Win32.SaveFileDialog()
            ' ReferenciaExterna is rebuilt separately, so renaming the file in the dialog leaves
            ' the reference inside the XML unchanged.
            FileSave.FileName = "X" & ReferenciaInterna.Substring(0, 1) & referenciaEnVariable & ".xml"
            FileSave.Filter = "Archivo xml|*.xml"
            FileSave.DefaultExt = ".xml"
            ' ShowDialog returns a nullable Boolean, and a cancelled dialog skips the whole
            ' generation without writing anything.
            If FileSave.ShowDialog Then

                Dim idTipoLiquidacion As Integer
                Dim objS12 As New siltra.SolicitudCalculos
                objS12.Autorizado = cuenta.AUTORIZADO
                objS12.ReferenciaExterna = "X" & ReferenciaInterna.Substring(0, 1) & referenciaEnVariable
                ' ¿Cuántos trabajadores o solicitudes vamos a incluir?
                Dim trabajadores As New List(Of siltra.Liquidacion9)
                Dim Trabajador As siltra.Liquidacion9 = New siltra.Liquidacion9

                ' Número CCC (TGSS), con los campos inferiores corresponden a la cuenta de cotización patronal a la que se le van a pedir los datos del trabajador.
                Trabajador.Ccc = New siltra.CtaCot12
                ' CODIGO must have at least 11 characters. The first two are the province and the
                ' next nine are the number; a shorter code makes Substring throw.
                Trabajador.Ccc.Numero = cuenta.CODIGO.Substring(2, 9)
                Trabajador.Ccc.Provincia = cuenta.CODIGO.Substring(0, 2)
                Trabajador.Ccc.Regimen = cuenta.REGIMEN
                ' Periodo de cotización que se pide para el trabajador (hasta–desde).

                Dim periodoHasta As New siltra.Periodo10
                periodoHasta.Anho = nomina.AÑO.ToString
                periodoHasta.Mes = ObtieneMesSiltra8(nomina.MES)
                ' Desde and Hasta both get the payroll's year and month in separate objects, so
                ' the request covers exactly one month.
                Trabajador.PeriodoDesde = periodoHasta

                Dim periodoHasta2 As New siltra.Periodo10
                periodoHasta2.Anho = nomina.AÑO.ToString
                periodoHasta2.Mes = ObtieneMesSiltra8(nomina.MES)
                Trabajador.PeriodoHasta = periodoHasta2
                ' The type comes from the first PERIODOSSILTRA record of the first selected row,
                ' and First throws if that row has none. The enumeration's VALORALFABETICO1 then
                ' supplies the type code.
                idTipoLiquidacion = listaBases(0).PERIODOSSILTRA.First.IDTIPOLIQUIDACION
                Dim tipoLiquidacion As String = (From x As bdParlamento.ENUMERACIONES In bd.ENUMERACIONES Where x.IDENUMERACION = idTipoLiquidacion).First.VALORALFABETICO1
                Trabajador.Tipo = tipoLiquidacion

                trabajadores.Add(Trabajador)

                objS12.Liquidacion = trabajadores.ToArray
                ' Writes the request to the path chosen in the dialog, so it replaces any file
                ' already at that path only if the user confirmed it there.
                norbeno.Utilidades.Serializar(objS12, FileSave.FileName, False)
                DevExpress.Xpf.Core.DXMessageBox.Show("Se han generado  Solicitud Trabajadores Tramos " & FileSave.FileName, "Generación Solicitud de Trabajadores Tramos SILTRA")
            End If
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow for a SolicitudConfirmacion, but here the liquidation type comes from cbTipo
    ''' instead of the payroll data. It also adds an optional control date and liquidation number.
    ''' </summary>
    Private Sub GenerarSolicitudDeConfirmacion()
        Try
            Dim primeraBase As bdParlamento.NOMINATRABAJADORCABECERA
            Dim listaBases1 As List(Of bdParlamento.NOMINATRABAJADORCABECERA) = gcNominas.ElementosSeleccionados.Cast(Of bdParlamento.NOMINATRABAJADORCABECERA).ToList
            If listaBases1.Count = 0 Then Throw New Exception("Marque primero las personas de las que quiere generar el fichero de BORRADOR SILTRA")
            primeraBase = listaBases1(0)

            Dim nomina As bdParlamento.NOMINAS = (From x As bdParlamento.NOMINAS In bd.NOMINAS Where x.IDNOMINAS = primeraBase.IDNOMINA).First
            Dim idCuenta As Integer = CInt(cbCuentaCotizacionPatronal.EditValue)
            ' Read as an untyped value and compared late-bound at the assignment of
            ' NumeroLiquidacion below.
            Dim numeroLiquidacion = txtNumeroLiquidacion.EditValue
            Dim cuenta As bdParlamento.CUENTASCOTIZACIONPATRONAL = (From x In bd.CUENTASCOTIZACIONPATRONAL Where x.IDCUENTACOTIZACIONPATRONAL = idCuenta).First
            Dim ReferenciaInterna = (From x In bd.CUENTASCOTIZACIONPATRONAL Where x.IDCUENTACOTIZACIONPATRONAL = idCuenta).First.LETRAIDENTIFICACIONFICHERO
            Dim _fi As String = Now.Date.Year Mod 100 'Obtenemos el año a 2 digitos
            Dim _mi As String = Now.Date.Month.ToString.PadLeft(2, "0")
            Dim _di As String = Now.Date.Day.ToString()
            Dim referenciaEnVariable As String = _fi & _mi & _di

            Dim FileSave As New Microsoft.Win32.SaveFileDialog()
            ' Prefix "C" here against "X" for calculations keeps the two generated files from
            ' sharing a default name on the same day.
            FileSave.FileName = "C" & ReferenciaInterna.Substring(0, 1) & referenciaEnVariable & ".xml"
            FileSave.Filter = "Archivo xml|*.xml"
            FileSave.DefaultExt = ".xml"
            If FileSave.ShowDialog Then
                Dim idTipo As Integer
                Dim objS13 As New siltra.SolicitudConfirmacion
                objS13.Autorizado = cuenta.AUTORIZADO
                objS13.ReferenciaExterna = "C" & ReferenciaInterna.Substring(0, 1) & referenciaEnVariable
                ' ¿Cuántos trabajadores o solicitudes vamos a incluir?
                Dim trabajadores As New List(Of siltra.Liquidacion10)
                Dim Trabajador As siltra.Liquidacion10 = New siltra.Liquidacion10

                ' Número CCC (TGSS), con los campos inferiores corresponden a la cuenta de cotización patronal a la que se le van a pedir los datos del trabajador.
                Trabajador.Ccc = New siltra.CtaCot13
                Trabajador.Ccc.Numero = cuenta.CODIGO.Substring(2, 9)
                Trabajador.Ccc.Provincia = cuenta.CODIGO.Substring(0, 2)
                Trabajador.Ccc.Regimen = cuenta.REGIMEN
                ' Periodo de cotización que se pide para el trabajador (hasta–desde).

                Dim periodoHasta As New siltra.Periodo12
                periodoHasta.Anho = nomina.AÑO.ToString
                periodoHasta.Mes = ObtieneMesSiltra9(nomina.MES)
                Trabajador.PeriodoDesde = periodoHasta

                Dim periodoHasta2 As New siltra.Periodo12
                periodoHasta2.Anho = nomina.AÑO.ToString
                periodoHasta2.Mes = ObtieneMesSiltra9(nomina.MES)
                Trabajador.PeriodoHasta = periodoHasta2
                ' DirectCast needs EditValue to hold a boxed Integer. Nothing or another type
                ' raises an exception that surfaces as the warning.
                idTipo = DirectCast(cbTipo.EditValue, Integer)
                Dim tipoLiquidacion As String = (From x As bdParlamento.ENUMERACIONES In bd.ENUMERACIONES Where x.IDENUMERACION = idTipo).First.VALORALFABETICO1
                Trabajador.Tipo = tipoLiquidacion
                ' Only for type code "L03" is FechaControl filled, with the year and month taken
                ' from deFecha; other types leave it unset.
                If tipoLiquidacion = "L03" Then
                    Dim fecha = New siltra.Periodo12
                    fecha.Anho = deFecha.DateTime.Year
                    fecha.Mes = ObtieneMesSiltra(deFecha.DateTime.Month)
                    Trabajador.FechaControl = fecha
                End If
                ' An empty number leaves NumeroLiquidacion at its default, so only a typed value
                ' reaches the file.
                If numeroLiquidacion <> "" Then Trabajador.NumeroLiquidacion = numeroLiquidacion

                trabajadores.Add(Trabajador)


                objS13.Liquidacion = trabajadores.ToArray
                norbeno.Utilidades.Serializar(objS13, FileSave.FileName, False)
                ' Shown only after serialization returned, so it confirms the file was written.
                DevExpress.Xpf.Core.DXMessageBox.Show("Se han generado  Solicitud De Confirmacion de Bases" & FileSave.FileName, "Generación Solicitud de Trabajadores Tramos SILTRA")
            End If
        Catch ex As Exception
            ' The warning text is the exception message, so lookups, casts and substring errors
            ' above all show their own text here.
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub


End Class
