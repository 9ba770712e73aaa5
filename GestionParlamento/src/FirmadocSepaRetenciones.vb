' Builds a SEPA 34.14 transfer file for retention payments. Ordering-account details are read from
' ENUMERACIONES rows keyed by a prefix tied to the chosen account. Each retention concept of the
' first Firmadoc header becomes one beneficiary. SEPA3414.Utilidades then writes the XML.
Imports norbeno
Imports DevExpress.Docs.Model.Digests
Imports DevExpress.XtraReports.UI
Imports TSpdfUtils
Imports Renci
Imports DevExpress.Pdf
Imports DevExpress.Internal
Imports zendaVex.ControlesSSL
Imports bdParlamento
Imports zendaVex
Imports System.Data.Objects.SqlClient
Imports System.Windows.Markup
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

''' <summary>Moved from class ucDocumentosFirmadoc (unchanged bodies) so that the Firmadoc pack runs without WPF.</summary>
Public Module FirmadocSepaRetenciones


    ''' <summary>
    ''' Only fds(0) is read, so fds must hold at least one header. Each First call throws if no row
    ''' matches, so every prefixed code must exist.
    ''' </summary>
    Friend Sub GeneraSepaRetenciones(bd As parlamentoEntities, ns As List(Of NOMINATRABAJADORCABECERA), fds As List(Of CabeceraFirmadoc), idCuenta As Integer, FechaEmision As Date, FechaEjecucion As Date, sFicheroXML As String)
        Dim beneficiarios As New List(Of SEPA3414.Beneficiario)

        Dim Cabecera As New SEPA3414.Ordenante
        Dim beneficiario As SEPA3414.Beneficiario
        Dim hmf = idCuenta
        Dim hmg As String
        ' The row for idCuenta yields a prefix. For a prefix P, the following lookups read the
        ' rows coded P.IBAN, P.BIC, P.CIF and so on.
        hmg = bd.ENUMERACIONES.First(Function(x) x.IDENUMERACION = hmf).VALORALFABETICO1
        Cabecera.IBAN = bd.ENUMERACIONES.First(Function(X) X.CODIGO = hmg & ".IBAN").VALORALFABETICO1

        Cabecera.BIC = bd.ENUMERACIONES.First(Function(X) X.CODIGO = hmg & ".BIC").VALORALFABETICO1
        Cabecera.CIF = bd.ENUMERACIONES.First(Function(X) X.CODIGO = hmg & ".CIF").VALORALFABETICO1
        Cabecera.DOMICILIO = bd.ENUMERACIONES.First(Function(X) X.CODIGO = hmg & ".DOMICILIO").VALORALFABETICO1
        Cabecera.CPO = bd.ENUMERACIONES.First(Function(X) X.CODIGO = hmg & ".CPO").VALORALFABETICO1
        Cabecera.NUMERO = bd.ENUMERACIONES.First(Function(X) X.CODIGO = hmg & ".NUMDOMICILIO").VALORALFABETICO1
        Cabecera.CIUDAD = bd.ENUMERACIONES.First(Function(X) X.CODIGO = hmg & ".CIUDAD").VALORALFABETICO1
        Cabecera.PAIS = "ES"
        Cabecera.NOMBRE = bd.ENUMERACIONES.First(Function(X) X.CODIGO = hmg & ".RAZONSOCIAL").VALORALFABETICO1
        ' SUFIJO is set to "000" only for this BIC. Other accounts keep whatever default Ordenante
        ' has.
        If Cabecera.BIC = "UCJAES2MXXX" Then
            Cabecera.SUFIJO = "000"
        End If
        ' Each concept yields one transfer. Its Clave is used as the IBAN, while BIC and CIF are
        ' left empty.
        For Each cpt As ConceptoRetencion In fds(0).ConceptosRetenciones.ToList

            beneficiario = New SEPA3414.Beneficiario
            beneficiario.BIC = ""
            beneficiario.CIF = ""
            beneficiario.NOMBRE = cpt.DatosBeneficiario
            beneficiario.IBAN = cpt.Clave
            beneficiario.ImporteTransferencia = cpt.Cantidad
            beneficiario.IdentificacionPago = cpt.Concepto
            beneficiario.IdentificacionPagoFichero = cpt.ConceptoFichero
            beneficiarios.Add(beneficiario)
        Next

        ' The issue and execution dates pass straight through to the generated XML.
        SEPA3414.Utilidades.GeneraXML(Cabecera, beneficiarios, sFicheroXML, FechaEmision, FechaEjecucion)


        If sFicheroXML = "" Then

            ' The reported count equals the number of concepts turned into transfers.
            Avisos.Muestra("Se han  generado " & beneficiarios.Count.ToString & " transferencias de nominas en el fichero: " & sFicheroXML, "Generación Fichero SEPA 34.14")

        End If
    End Sub
End Module
