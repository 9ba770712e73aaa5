' Writes a SEPA 34.14 credit transfer XML file that pays a single total to the mutual fund for
' civil servants. The ordering party's bank and address data come from ENUMERACIONES rows, found
' through the account chosen by idCuenta. The beneficiary's account, amount and payment reference
' come from the first Firmadoc header. Both are then passed to
' norbeno.SEPA3414.Utilidades.GeneraXML, which writes sFicheroXML using the given issue and
' execution dates.
Imports Entity = System.Data.Entity
Imports System.Data.Objects
Imports norbeno.RutinasFechas
Imports zendaVex.RutinasWPF
Imports bd = bdParlamento.Utilidades
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.PdfViewer
Imports DevExpress.Docs
Imports DevExpress.Xpf.Docking
Imports bdReloj.Utilidades
Imports TSpdfUtils
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.XtraRichEdit.Commands
Imports DevExpress.Xpf.RichEdit
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpf.Printing
Imports DevExpress.XtraReports.UI
Imports System.Printing
Imports ListadosParlamento.ListadosPdfParlamento
Imports System.Data.Entity
Imports System.Windows.Markup
Imports DevExpress.Xpf.Spreadsheet
Imports DevExpress.Spreadsheet
Imports norbeno.SEPA3414
Imports Renci.SshNet

''' <summary>Moved from class ucDocumentosFirmadoc (unchanged bodies) so that the Firmadoc pack runs without WPF.</summary>
Public Module FirmadocSepaMuface
    ''' <summary>
    ''' fds must hold at least one header, and every enumeration code read below must exist;
    ''' otherwise First or the index throws before any file is written.
    ''' </summary>
    Friend Sub GeneraSepaMuface(ByVal bd As bdParlamento.parlamentoEntities, ns As List(Of bdParlamento.NOMINATRABAJADORCABECERA), fds As List(Of CabeceraFirmadoc), idCuenta As Integer, FechaEmision As DateTime, FechaEjecucion As DateTime, ByVal sFicheroXML As String)
        ' Crear instancia
        Dim Beneficiarios As New List(Of Beneficiario)
        Dim Beneficiario As Beneficiario
        Dim Ordenante As New Ordenante

        ' The enumeration chosen by idCuenta holds a code prefix, and each ordering-party field is
        ' read from the row whose CODIGO is that prefix plus a suffix, so with prefix "CTA1" the
        ' IBAN comes from "CTA1.IBAN".
        Dim CodigoCuenta As String = bd.ENUMERACIONES.First(Function(x) x.IDENUMERACION = idCuenta).VALORALFABETICO1
        Ordenante.IBAN = bd.ENUMERACIONES.First(Function(X) X.CODIGO = String.Concat(CodigoCuenta, ".IBAN")).VALORALFABETICO1
        Ordenante.BIC = bd.ENUMERACIONES.First(Function(X) X.CODIGO = String.Concat(CodigoCuenta, ".BIC")).VALORALFABETICO1
        Ordenante.CIF = bd.ENUMERACIONES.First(Function(X) X.CODIGO = String.Concat(CodigoCuenta, ".CIF")).VALORALFABETICO1
        Ordenante.DOMICILIO = bd.ENUMERACIONES.First(Function(X) X.CODIGO = String.Concat(CodigoCuenta, ".DOMICILIO")).VALORALFABETICO1
        Ordenante.CPO = bd.ENUMERACIONES.First(Function(X) X.CODIGO = String.Concat(CodigoCuenta, ".CPO")).VALORALFABETICO1
        ' NUMERO is read from the NUMDOMICILIO suffix, not a NUMERO suffix.
        Ordenante.NUMERO = bd.ENUMERACIONES.First(Function(X) X.CODIGO = String.Concat(CodigoCuenta, ".NUMDOMICILIO")).VALORALFABETICO1
        Ordenante.CIUDAD = bd.ENUMERACIONES.First(Function(X) X.CODIGO = String.Concat(CodigoCuenta, ".CIUDAD")).VALORALFABETICO1
        ' The country is fixed rather than read from configuration.
        Ordenante.PAIS = "ES"
        Ordenante.NOMBRE = bd.ENUMERACIONES.First(Function(X) X.CODIGO = String.Concat(CodigoCuenta, ".RAZONSOCIAL")).VALORALFABETICO1
        ' Only this exact BIC gets SUFIJO "000"; any other BIC keeps the Ordenante default.
        If Ordenante.BIC = "UCJAES2MXXX" Then Ordenante.SUFIJO = "000"

        ' Se supone que en las cabeceras solo hay un registro, ya que como Muface solo tiene un beneficiario por donde se hace el traspaso
        ' siempre debe haber un solo registro, para sacar todo el importe total por el que pasemos a la Mutualidad
        Beneficiario = New Beneficiario
        ' BIC and CIF are left empty, so only the IBAN identifies the beneficiary's account.
        Beneficiario.BIC = ""
        Beneficiario.CIF = ""
        Beneficiario.NOMBRE = "MUTUALIDAD GENERAL DE FUNCIONARIOS CIVILES DEL ESTADO"
        ' Only fds(0) is read, so any further headers and their amounts never reach the file.
        Beneficiario.IBAN = fds(0).CuentaDestinoMuface
        Beneficiario.ImporteTransferencia = fds(0).TotalTransferenciaMuface
        Beneficiario.IdentificacionPago = fds(0).Referencia
        Beneficiarios.Add(Beneficiario)

        ' Generar el fichero XML en SEPA 3414
        '==============================================
        norbeno.SEPA3414.Utilidades.GeneraXML(Ordenante, Beneficiarios, sFicheroXML, FechaEmision, FechaEjecucion)
        '==============================================
        If sFicheroXML = "" Then Avisos.Muestra(String.Concat("Se han  generado ", Beneficiarios.Count.ToString, " transferencias de nominas en el fichero: ", sFicheroXML), "Generación Fichero SEPA 34.14")
    End Sub
End Module
