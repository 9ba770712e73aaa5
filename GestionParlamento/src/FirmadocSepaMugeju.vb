' Builds a SEPA 34.14 transfer file that holds one transfer, paying a header's Mugeju total into
' its Mugeju account. The payer is filled from ENUMERACIONES records. The account id picks a
' record whose text value is a prefix, and each payer field is then read from the record coded
' with that prefix plus a suffix. The beneficiary comes from the first CabeceraFirmadoc.
' SEPA3414.Utilidades.GeneraXML then writes payer and beneficiary to the given path along with the
' issue and execution dates.
Imports System.Data.Objects
Imports DevExpress.Xpf.Core
Imports zendaVex
Imports System.Windows.Media.Animation
Imports System.Data.Objects.SqlClient.SqlFunctions
Imports DevExpress.Xpf.Printing
Imports DevExpress.XtraPrinting
Imports Renci.SshNet
Imports DevExpress.Pdf
Imports System.Windows.Documents
Imports System.Windows.Ink
Imports DevExpress.XtraRichEdit
Imports System.Net.Mail
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.Xpf.Grid
Imports norbeno
Imports System.Data.Common
Imports GestionParlamento.Variables
Imports Microsoft.SqlServer.Server
Imports System.Data.Entity
Imports System.Runtime.CompilerServices

''' <summary>Moved from class ucDocumentosFirmadoc (unchanged bodies) so that the Firmadoc pack runs without WPF.</summary>
Public Module FirmadocSepaMugeju


    ''' <summary>
    ''' Only fds(0) is read, so an empty fds list throws on indexing. Its transfer total and
    ''' destination account become the sole beneficiary.
    ''' </summary>
    Friend Sub GeneraSepaMugeju(bd As bdParlamento.parlamentoEntities, ns As List(Of bdParlamento.NOMINATRABAJADORCABECERA), fds As List(Of CabeceraFirmadoc), idCuenta As Integer, FechaEmision As Date, FechaEjecucion As Date, sFicheroXML As String)

        Dim ListaBeneficiarios As New List(Of SEPA3414.Beneficiario)
        Dim Beneficiario As SEPA3414.Beneficiario
        Dim Ordenante As New SEPA3414.Ordenante

        Dim sPrefijo As String = bd.ENUMERACIONES.First(Function(x) x.IDENUMERACION = idCuenta).VALORALFABETICO1

        With Ordenante
            ' The account record is looked up by its id and gives the prefix code; the payer fields
            ' use codes built from that prefix, e.g. "<prefix>.BIC". First throws if any of these records
            ' is missing.
            .IBAN = bd.ENUMERACIONES.First(Function(X) X.CODIGO = sPrefijo & ".IBAN").VALORALFABETICO1
            .BIC = bd.ENUMERACIONES.First(Function(X) X.CODIGO = sPrefijo & ".BIC").VALORALFABETICO1
            .CIF = bd.ENUMERACIONES.First(Function(X) X.CODIGO = sPrefijo & ".CIF").VALORALFABETICO1
            .DOMICILIO = bd.ENUMERACIONES.First(Function(X) X.CODIGO = sPrefijo & ".DOMICILIO").VALORALFABETICO1
            .CPO = bd.ENUMERACIONES.First(Function(X) X.CODIGO = sPrefijo & ".CPO").VALORALFABETICO1
            .NUMERO = bd.ENUMERACIONES.First(Function(X) X.CODIGO = sPrefijo & ".NUMDOMICILIO").VALORALFABETICO1
            .CIUDAD = bd.ENUMERACIONES.First(Function(X) X.CODIGO = sPrefijo & ".CIUDAD").VALORALFABETICO1
            ' The country code is fixed here rather than read from a prefixed record like the
            ' other payer fields.
            .PAIS = "ES"
            .NOMBRE = bd.ENUMERACIONES.First(Function(X) X.CODIGO = sPrefijo & ".RAZONSOCIAL").VALORALFABETICO1
            ' SUFIJO is set only when the BIC equals this exact value. For any other BIC it keeps
            ' whatever the Ordenante class starts with.
            If .BIC = "UCJAES2MXXX" Then .SUFIJO = "000"
        End With

        Beneficiario = New SEPA3414.Beneficiario

        With Beneficiario
            .BIC = ""
            .CIF = ""
            .NOMBRE = "MUTUALIDAD GENERAL JUDICIAL"
            ' The IBAN, the amount and the payment reference all come from the same first header.
            ' The reference is its payroll's DESCRIPCION.
            .IBAN = fds(0).CuentaDestinoMugeju
            .ImporteTransferencia = fds(0).TotalTransferenciaMugeju
            .IdentificacionPago = fds(0).Nomina.DESCRIPCION
        End With
        ' The list holds exactly one beneficiary, so the count shown in the notice below is always
        ' 1.
        ListaBeneficiarios.Add(Beneficiario)

        SEPA3414.Utilidades.GeneraXML(Ordenante, ListaBeneficiarios, sFicheroXML, FechaEmision, FechaEjecucion)
        If sFicheroXML = "" Then
            Avisos.Muestra("Se han  generado " & ListaBeneficiarios.Count.ToString & " transferencias de nominas en el fichero: " & sFicheroXML, "Generación Fichero SEPA 34.14")
        End If
    End Sub


End Module
