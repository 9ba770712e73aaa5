' Builds a SEPA 34.14 transfer file with a single payment to the armed forces social institute.
' The ordering party's IBAN, BIC, tax id, address and name come from ENUMERACIONES rows whose
' CODIGO is a prefix read from the idCuenta row plus a fixed suffix. The single payee comes from
' the first Firmadoc header, and both are passed to SEPA3414.Utilidades.GeneraXML, which writes
' sFicheroXML.
Imports System.Windows.Controls
Imports DevExpress.Xpf.Core
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraRichEdit.API.Native
Imports norbeno

Imports System.Data.Entity
''' <summary>Moved from class ucDocumentosFirmadoc (unchanged bodies) so that the Firmadoc pack runs without WPF.</summary>
Public Module FirmadocSepaIsfas


    Friend Sub GeneraSepaIsfas(bd As bdParlamento.parlamentoEntities, ns As List(Of bdParlamento.NOMINATRABAJADORCABECERA),
                                fds As List(Of CabeceraFirmadoc),
                                idCuenta As Integer,
                                FechaEmision As Date,
                                FechaEjecucion As Date,
                                sFicheroXML As String)

        ' The idCuenta row's VALORALFABETICO1 becomes the code prefix, so a prefix "X" leads to
        ' lookups of "X.IBAN", "X.BIC" and so on; First throws if that row or any suffixed row is
        ' missing.
        Dim sPais As String = bd.ENUMERACIONES.First(Function(x) x.IDENUMERACION = idCuenta).VALORALFABETICO1


        Dim lId As List(Of SEPA3414.Beneficiario) = New List(Of SEPA3414.Beneficiario)
        Dim Identificador As SEPA3414.Beneficiario
        Dim emisor As New SEPA3414.Ordenante
        With emisor
            .IBAN = bd.ENUMERACIONES.First(Function(X) X.CODIGO = sPais + ".IBAN").VALORALFABETICO1
            .BIC = bd.ENUMERACIONES.First(Function(X) X.CODIGO = sPais + ".BIC").VALORALFABETICO1
            .CIF = bd.ENUMERACIONES.First(Function(X) X.CODIGO = sPais + ".CIF").VALORALFABETICO1
            .DOMICILIO = bd.ENUMERACIONES.First(Function(X) X.CODIGO = sPais + ".DOMICILIO").VALORALFABETICO1
            .CPO = bd.ENUMERACIONES.First(Function(X) X.CODIGO = sPais + ".CPO").VALORALFABETICO1
            .NUMERO = bd.ENUMERACIONES.First(Function(X) X.CODIGO = sPais + ".NUMDOMICILIO").VALORALFABETICO1
            .CIUDAD = bd.ENUMERACIONES.First(Function(X) X.CODIGO = sPais + ".CIUDAD").VALORALFABETICO1
            .PAIS = "ES"
            .NOMBRE = bd.ENUMERACIONES.First(Function(X) X.CODIGO = sPais + ".RAZONSOCIAL").VALORALFABETICO1
            ' SUFIJO is assigned "000" only for this BIC and is left unassigned here for any
            ' other.
            If .BIC = "UCJAES2MXXX" Then .SUFIJO = "000"
        End With

        Identificador = New SEPA3414.Beneficiario
        With Identificador
            .BIC = ""
            .CIF = ""
            .NOMBRE = "INSTITUTO SOCIAL DE LAS FUERZAS ARMADAS"
            ' Only fds(0) is read, so fds must hold at least one element; ns is not used in this
            ' method.
            .IBAN = fds(0).CuentaDestinoIsfas
            .ImporteTransferencia = fds(0).TotalTransferenciaIsfas
            .IdentificacionPago = fds(0).Nomina.DESCRIPCION
        End With
        lId.Add(Identificador)
        SEPA3414.Utilidades.GeneraXML(emisor, lId, sFicheroXML, FechaEmision, FechaEjecucion)
        If sFicheroXML = "" Then
            Avisos.Muestra("Se han  generado " + lId.Count.ToString + " transferencias de nominas en el fichero: " + sFicheroXML, "Generación Fichero SEPA 34.14")
        End If
    End Sub



End Module
