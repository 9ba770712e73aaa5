' Builds a SEPA credit transfer initiation document from one payer and a list of beneficiaries,
' then hands it with the target path to serializar. Every IBAN length is checked before anything
' is built. The group header gets a count and control sum over the positive amounts, and the payer
' data fills a single payment instruction. That instruction then gets one transaction per
' beneficiary with a positive amount. Any failure is rethrown wrapped in a new exception.
Imports System.Xml.Serialization
Imports norbeno.SEPA_3414
Imports norbeno.Extensiones.StringExtensions

Public Class Utilidades


    ''' <param name="FechaEjecucion"> La fecha en que se desean realizar las transferencias </param>
    Public Shared Sub GeneraXML(ByVal Ordenante As Ordenante, ByVal ListaBeneficiarios As List(Of Beneficiario), ByVal FicheroXML As String, ByVal FechaEnvio As Date, ByVal FechaEjecucion As Date)
        Try

            ' Every beneficiary is checked, including those with zero amounts that the loop later
            ' skips; an IBAN of 22 or 25 characters is reported, and only exactly 24 passes.
            Dim Errores = (From x In ListaBeneficiarios Where x.IBAN.ToString.Length <> 24).ToList

            Dim Mensaje As String = ""

            ' The message gains one line per bad beneficiary, so all wrong IBANs are reported
            ' together rather than only the first.
            If Errores.Count > 0 Then
                For Each b In Errores
                    Mensaje &= "El beneficiacio " & b.NOMBRE & " Pago: " & b.IdentificacionPago & " tiene un IBAN Incorrecto." & vbNewLine
                Next
            End If

            If Mensaje <> "" Then
                ' Throwing here stops the method before any document is built, so serializar is
                ' never reached.
                Throw New Exception(Mensaje)
            End If

            Dim XML As New Document
            XML.CstmrCdtTrfInitn = New CustomerCreditTransferInitiationV03
            XML.CstmrCdtTrfInitn.GrpHdr = New GroupHeader32
            XML.CstmrCdtTrfInitn.GrpHdr.MsgId = Now.ToString()
            ' The literal T between date and time comes from the quoted-free format string; only
            ' the send date is used, not the current time.
            XML.CstmrCdtTrfInitn.GrpHdr.CreDtTm = FechaEnvio.ToString("yyyy-MM-ddTHH:mm:ss")
            ' This uses the same positive-amount filter as the loop below, so the count matches
            ' the transactions actually emitted; amounts 10.5, 0 and 4.25 give "2".
            XML.CstmrCdtTrfInitn.GrpHdr.NbOfTxs = (From X As Beneficiario In ListaBeneficiarios Where X.ImporteTransferencia > 0).Count.ToString()

            ' For the same example the sum is 14.75; F2 fixes two decimals and the Replace turns a
            ' comma decimal separator such as "14,75" into "14.75", whatever the current culture.
            XML.CstmrCdtTrfInitn.GrpHdr.CtrlSum = (From X As Beneficiario In ListaBeneficiarios Where X.ImporteTransferencia > 0).Sum(Function(x) x.ImporteTransferencia).ToString("F2").Replace(",", ".")
            XML.CstmrCdtTrfInitn.GrpHdr.CtrlSumSpecified = True

            XML.CstmrCdtTrfInitn.GrpHdr.InitgPty = New PartyIdentification32
            XML.CstmrCdtTrfInitn.GrpHdr.InitgPty.Nm = Ordenante.Nombre
            XML.CstmrCdtTrfInitn.GrpHdr.InitgPty.PstlAdr = New PostalAddress6
            XML.CstmrCdtTrfInitn.GrpHdr.InitgPty.PstlAdr.StrtNm = Ordenante.Domicilio
            XML.CstmrCdtTrfInitn.GrpHdr.InitgPty.PstlAdr.BldgNb = Ordenante.Numero
            XML.CstmrCdtTrfInitn.GrpHdr.InitgPty.PstlAdr.PstCd = Ordenante.Cpo
            XML.CstmrCdtTrfInitn.GrpHdr.InitgPty.PstlAdr.TwnNm = Ordenante.Ciudad
            XML.CstmrCdtTrfInitn.GrpHdr.InitgPty.PstlAdr.Ctry = Ordenante.Pais

            Dim infoPagos = New List(Of PaymentInstructionInformation3)
            Dim infoPago = New PaymentInstructionInformation3
            ' The instruction id is the CIF alone, while the debtor identification below appends
            ' SUFIJO to it.
            infoPago.PmtInfId = Ordenante.CIF
            infoPago.PmtMtd = PaymentMethod3Code.TRF

            infoPago.ReqdExctnDt = FechaEjecucion
            infoPago.BtchBookg = False

            '   Datos del ordenante
            infoPago.Dbtr = New PartyIdentification32

            infoPago.Dbtr.Id = New Party6Choice()
            ' The debtor is identified as an organisation through a single "other" entry holding
            ' CIF followed by SUFIJO.
            Dim otros = New GenericOrganisationIdentification1() {New GenericOrganisationIdentification1() With {.Id = Ordenante.CIF & Ordenante.SUFIJO}}
            Dim otradescripcion = New OrganisationIdentification4() With {.Othr = otros}
            infoPago.Dbtr.Id.Item = (otradescripcion)


            infoPago.Dbtr.Nm = Ordenante.Nombre

            infoPago.Dbtr.PstlAdr = New PostalAddress6
            infoPago.Dbtr.PstlAdr.StrtNm = Ordenante.Domicilio
            infoPago.Dbtr.PstlAdr.BldgNb = Ordenante.Numero
            infoPago.Dbtr.PstlAdr.PstCd = Ordenante.Cpo
            infoPago.Dbtr.PstlAdr.TwnNm = Ordenante.Ciudad
            infoPago.Dbtr.PstlAdr.Ctry = Ordenante.Pais


            infoPago.DbtrAcct = New CashAccount16
            infoPago.DbtrAcct.Id = New AccountIdentification4Choice With {.Item = Ordenante.IBAN}


            infoPago.DbtrAgt = New BranchAndFinancialInstitutionIdentification4
            infoPago.DbtrAgt.FinInstnId = New FinancialInstitutionIdentification7


            ' Only the debtor agent gets a BIC; the creditor agent further down is left with an
            ' empty institution identification.
            infoPago.DbtrAgt.FinInstnId.Bic = Ordenante.BIC

            '   Datos de los beneficiarios
            Dim infoTransferencia As CreditTransferTransactionInformation10

            '   Datos del Beneficiario
            Dim Transferencias = New List(Of CreditTransferTransactionInformation10)

            For Each B As Beneficiario In ListaBeneficiarios

                If B.ImporteTransferencia > 0 Then

                    infoTransferencia = New CreditTransferTransactionInformation10
                    infoTransferencia.PmtId = New PaymentIdentification1
                    ' Padding to 35 before Substring keeps short ids from throwing: a 10-character
                    ' id becomes 35 with 25 trailing spaces, and a 40-character id is cut to its
                    ' first 35. EndToEndId repeats the same value.
                    infoTransferencia.PmtId.InstrId = B.IdentificacionPago.Trim.PadRight(35, " "c).Substring(0, 35)
                    infoTransferencia.PmtId.EndToEndId = B.IdentificacionPago.Trim.PadRight(35, " "c).Substring(0, 35)

                    ' Remittance text is added only when the file identification is non-empty,
                    ' otherwise RmtInf stays unset.
                    If B.IdentificacionPagoFichero <> "" Then
                        infoTransferencia.RmtInf = New RemittanceInformation5
                        infoTransferencia.RmtInf.Ustrd = {B.IdentificacionPagoFichero}
                    End If

                    ' The same-day codes are set for every beneficiary, with or without Proposito.
                    If Ordenante.EnElMismoDia Then
                        infoTransferencia.PmtTpInf = New PaymentTypeInformation19
                        infoTransferencia.PmtTpInf.SvcLvl = New ServiceLevel8Choice With {.Item = "SEPA"} 'Siempre está a SEPA
                        infoTransferencia.PmtTpInf.LclInstrm = New LocalInstrument2Choice With {.Item = "SDCL"} ' Si seleccionan enmimsimo dia será este valor
                    End If

                    If B.Proposito <> "" Then
                        ' The payment type block is created only if the same-day step did not
                        ' already create it, so a purpose code is combined with SEPA and SDCL
                        ' rather than replacing them.
                        If infoTransferencia.PmtTpInf Is Nothing Then infoTransferencia.PmtTpInf = New PaymentTypeInformation19

                        infoTransferencia.PmtTpInf.CtgyPurp = New CategoryPurpose1Choice
                        infoTransferencia.PmtTpInf.CtgyPurp.Item = B.Proposito

                    End If

                    ' An amount of 1234.5 becomes "1234.50", with a point as separator.
                    Dim Importe As String = B.ImporteTransferencia.ToString("F2").Replace(",", ".")

                    infoTransferencia.Amt = New AmountType3Choice

                    infoTransferencia.Amt.Item = New ActiveOrHistoricCurrencyAndAmount With {.Ccy = "EUR", .Value = Importe}


                    ' Comisiones a Cargo del Ordenante.
                    infoTransferencia.ChrgBr = ChargeBearerType1Code.DEBT


                    '   Datos Entidad Financiera
                    infoTransferencia.CdtrAgt = New BranchAndFinancialInstitutionIdentification4
                    infoTransferencia.CdtrAgt.FinInstnId = New FinancialInstitutionIdentification7


                    '   Datos del Beneficiario

                    infoTransferencia.Cdtr = New PartyIdentification32
                    infoTransferencia.Cdtr.Nm = B.NOMBRE.ConvierteAAlfanumerico("ÁÉÍÓÚáéíóúÑñÜü", "AEIOUaeiouNnUu", "ABCDEFGHIJKLMNÑOPQRSTUVWXYZabcdefghijklmnñopqrstuvwxyz0123456789,.")

                    infoTransferencia.CdtrAcct = New CashAccount16

                    infoTransferencia.CdtrAcct.Id = New AccountIdentification4Choice With {.Item = B.IBAN}


                    Transferencias.Add(infoTransferencia)

                End If

            Next

            ' If no amount is positive this array is empty and the header count is "0".
            infoPago.CdtTrfTxInf = Transferencias.ToArray

            infoPagos.Add(infoPago)

            ' The document always carries exactly one payment instruction holding all
            ' transactions.
            XML.CstmrCdtTrfInitn.PmtInf = infoPagos.ToArray

            norbeno.Utilidades.serializar(XML, FicheroXML)
        Catch ex As Exception

            ' The original exception is kept as the inner exception, and its message is reused,
            ' including the IBAN validation message.
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

End Class
