Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Xml.Linq
Imports norbeno.SEPA3414
Imports Xunit

''' <summary>
''' The tests read the written file back with LINQ to XML and compare element values, so they check
''' the serialized output rather than the objects GeneraXML builds.
''' </summary>
Public Class GeneraXMLTests

    ''' <summary>
    ''' Each Element lookup below joins this namespace to the local name; a bare name would find
    ''' nothing and the chained Element calls would fail on Nothing.
    ''' </summary>
    Private Shared ReadOnly ns As XNamespace = "urn:iso:std:iso:20022:tech:xsd:pain.001.001.03"

    Private Shared Function Pagador() As Ordenante
        ' The CIF and SUFIJO are joined with no separator, so the debtor identifier is expected to
        ' be "S2600001A000".
        Return New Ordenante With {.NOMBRE = "PARLAMENTO", .DOMICILIO = "CALLE MAYOR", .NUMERO = "1", .CPO = "26001",
            .CIUDAD = "LOGROÑO", .PAIS = "ES", .CIF = "S2600001A", .SUFIJO = "000", .IBAN = "ES9121000418450200051332", .BIC = "CAIXESBBXXX"}
    End Function

    Private Shared Function Beneficiario(Nombre As String, Iban As String, Importe As Decimal, Id As String) As Beneficiario
        ' Every beneficiary built here gets the purpose "SALA", so a test that needs one without a
        ' purpose must clear it afterwards.
        Return New Beneficiario With {.NOMBRE = Nombre, .IBAN = Iban, .ImporteTransferencia = Importe, .IdentificacionPago = Id, .Proposito = "SALA"}
    End Function

    <Fact>
    Public Sub FicheroConCabeceraYTransferenciasCuadradas()
        Dim Cultura = Thread.CurrentThread.CurrentCulture
        ' Under es-ES, F2 writes a decimal comma, so the dotted amounts asserted below show that
        ' GeneraXML replaces it.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("es-ES")
        Try
            Dim Fichero = Path.GetTempFileName()
            ' The zero-amount entry is left out of the transfers, so only two are written and the
            ' control sum is 1234.50 + 100.25 = 1334.75.
            Dim Lista As New List(Of Beneficiario) From {
                Beneficiario("JOSÉ MUÑOZ PÉREZ", "ES7921000813610123456789", 1234.5D, "2026121"),
                Beneficiario("SIN IMPORTE", "ES6000491500051234567892", 0D, "2026122"),
                Beneficiario("ANA LOPEZ", "ES1720852066623456789011", 100.25D, "2026123")}

            Utilidades.GeneraXML(Pagador(), Lista, Fichero, New Date(2026, 12, 15, 9, 30, 0), New Date(2026, 12, 20))

            Dim Doc = XDocument.Load(Fichero)
            Dim Cabecera = Doc.Root.Element(ns + "CstmrCdtTrfInitn").Element(ns + "GrpHdr")
            Assert.Equal("2", Cabecera.Element(ns + "NbOfTxs").Value)
            Assert.Equal("1334.75", Cabecera.Element(ns + "CtrlSum").Value)
            Assert.Equal("2026-12-15T09:30:00", Cabecera.Element(ns + "CreDtTm").Value)

            Dim Pago = Doc.Root.Element(ns + "CstmrCdtTrfInitn").Element(ns + "PmtInf")
            Assert.Equal("2026-12-20", Pago.Element(ns + "ReqdExctnDt").Value)
            Assert.Equal("S2600001A000", Pago.Element(ns + "Dbtr").Element(ns + "Id").Element(ns + "OrgId").Element(ns + "Othr").Element(ns + "Id").Value)
            Assert.Equal("ES9121000418450200051332", Pago.Element(ns + "DbtrAcct").Element(ns + "Id").Element(ns + "IBAN").Value)

            Dim Transferencias = Pago.Elements(ns + "CdtTrfTxInf").ToList
            Assert.Equal(2, Transferencias.Count)
            ' The accents and the Ñ in the name are mapped to plain letters before the name is
            ' written.
            Assert.Equal("JOSE MUNOZ PEREZ", Transferencias(0).Element(ns + "Cdtr").Element(ns + "Nm").Value)
            Assert.Equal("1234.50", Transferencias(0).Element(ns + "Amt").Element(ns + "InstdAmt").Value)
            Assert.Equal("EUR", Transferencias(0).Element(ns + "Amt").Element(ns + "InstdAmt").Attribute("Ccy").Value)
            ' The payment id is padded with spaces to 35 characters.
            Assert.Equal("2026121".PadRight(35), Transferencias(0).Element(ns + "PmtId").Element(ns + "EndToEndId").Value)
            ' Index 1 is ANA LOPEZ because the skipped zero-amount entry leaves no gap in the
            ' output.
            Assert.Equal("ES1720852066623456789011", Transferencias(1).Element(ns + "CdtrAcct").Element(ns + "Id").Element(ns + "IBAN").Value)
            Assert.Equal("SALA", Transferencias(1).Element(ns + "PmtTpInf").Element(ns + "CtgyPurp").Element(ns + "Cd").Value)
            File.Delete(Fichero)
        Finally
            ' The thread's culture is restored even when an assertion throws, so later tests run
            ' under their own culture.
            Thread.CurrentThread.CurrentCulture = Cultura
        End Try
    End Sub

    <Fact>
    Public Sub IbanDeLongitudErroneaNombraAlBeneficiarioYNoEscribeFichero()
        ' GetTempFileName would create the file, so a fresh name is built here; that way
        ' File.Exists can show nothing was written.
        Dim Fichero = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".xml")
        Dim Lista As New List(Of Beneficiario) From {
            Beneficiario("ANA LOPEZ", "ES1720852066623456789011", 10D, "1"),
            Beneficiario("LUIS GIL", "ES17208520666", 0D, "2")}

        Dim ex = Assert.Throws(Of Exception)(Sub() Utilidades.GeneraXML(Pagador(), Lista, Fichero, Now, Today))

        Assert.Contains("LUIS GIL", ex.Message)
        Assert.DoesNotContain("ANA LOPEZ", ex.Message)
        Assert.False(File.Exists(Fichero))
    End Sub

    ' A same-day file gives every transfer the SEPA service level and the SDCL instrument, also one with no purpose.
    <Fact>
    Public Sub EnElMismoDiaMarcaTambienLaTransferenciaSinProposito()
        Dim Fichero = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".xml")
        Dim Ordenante = Pagador()
        Ordenante.EnElMismoDia = True
        Dim Sin = Beneficiario("ANA LOPEZ", "ES1720852066623456789011", 10D, "1")
        ' In VB, Nothing compares equal to "", so no purpose block is added; PmtTpInf exists only
        ' because EnElMismoDia is set.
        Sin.Proposito = Nothing

        Utilidades.GeneraXML(Ordenante, New List(Of Beneficiario) From {Sin}, Fichero, Now, Today)

        ' Single throws unless exactly one transfer was written.
        Dim Tipo = XDocument.Load(Fichero).Descendants(ns + "CdtTrfTxInf").Single().Element(ns + "PmtTpInf")
        Assert.NotNull(Tipo)
        Assert.Equal("SEPA", Tipo.Element(ns + "SvcLvl").Element(ns + "Cd").Value)
        Assert.Equal("SDCL", Tipo.Element(ns + "LclInstrm").Element(ns + "Cd").Value)
        File.Delete(Fichero)
    End Sub

End Class
