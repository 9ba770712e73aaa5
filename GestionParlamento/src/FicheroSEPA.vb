' Builds the bank payment output for a payroll run. GeneraXMLNominas fills the caller's Ordenante
' from ENUMERACIONES rows keyed by the chosen account. It then appends one Beneficiario per
' payslip to the caller's list and writes the SEPA 34.14 XML from both. CartaAlBanco produces the
' covering letter from the same Ordenante, reading only its IBAN. That IBAN must already be set,
' for example by calling GeneraXMLNominas first.
Imports System.Data
Imports System.Data.OleDb
Imports System.Windows.Controls
Imports zendaVex
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Grid
Imports System.IO
Imports System.Data.Objects
Imports norbeno.SEPA3414
Imports System.Windows.Forms
Imports bdParlamento
Imports norbeno
Imports System.Data.Objects.DataClasses
Imports DevExpress.XtraRichEdit
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Spreadsheet
Imports System.Net.Mail
Imports ListadosParlamento
Imports System.Drawing
Imports DevExpress.XtraPrinting.Native.LayoutAdjustment
Imports System.Drawing.Drawing2D
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI

''' <summary>
''' The logic of ucGenerarFicheroSEPA.GeneraFicherosBanco, moved here unchanged so that it runs without WPF:
''' the payer (Ordenante) from the ENUMERACIONES of the chosen account, one transfer per payslip with a
''' positive net amount, and the SEPA 34.14 XML file.
''' </summary>
Public Module FicheroSEPA

    Public Sub GeneraXMLNominas(bd As parlamentoEntities, ns As List(Of NOMINATRABAJADORCABECERA), EsLiquidacion As Boolean, idCuenta As Integer,
                                Ordenante As Ordenante, TransferenciasSEPA As List(Of Beneficiario), NombreFicheroXML As String,
                                FechaEmision As Date, FechaEjecucion As Date)
        ' The row for idCuenta gives a prefix; if its value is X, the lookups below read rows
        ' coded X.IBAN, X.BIC and so on. Each lookup uses First, so a missing row throws before
        ' any transfer is built.
        Dim Iban As String = bd.ENUMERACIONES.First(Function(x) x.IDENUMERACION = idCuenta).VALORALFABETICO1

        Ordenante.IBAN = (From enumeracion In bd.ENUMERACIONES
                          Where enumeracion.CODIGO = Iban & ".IBAN").First.VALORALFABETICO1

        Ordenante.BIC = (From enumeracion In bd.ENUMERACIONES
                         Where enumeracion.CODIGO = Iban & ".BIC").First.VALORALFABETICO1

        Ordenante.CIF = (From enumeracion In bd.ENUMERACIONES
                         Where enumeracion.CODIGO = Iban & ".CIF").First.VALORALFABETICO1

        Ordenante.DOMICILIO = (From enumeracion In bd.ENUMERACIONES
                               Where enumeracion.CODIGO = Iban & ".DOMICILIO").First.VALORALFABETICO1

        Ordenante.CPO = (From enumeracion In bd.ENUMERACIONES
                         Where enumeracion.CODIGO = Iban & ".CPO").First.VALORALFABETICO1

        Ordenante.NUMERO = (From enumeracion In bd.ENUMERACIONES
                            Where enumeracion.CODIGO = Iban & ".NUMDOMICILIO").First.VALORALFABETICO1

        Ordenante.CIUDAD = (From enumeracion In bd.ENUMERACIONES
                            Where enumeracion.CODIGO = Iban & ".CIUDAD").First.VALORALFABETICO1

        Ordenante.PAIS = "ES"

        Ordenante.NOMBRE = (From enumeracion In bd.ENUMERACIONES
                            Where enumeracion.CODIGO = Iban & ".RAZONSOCIAL").First.VALORALFABETICO1

        ' Only for this exact BIC is SUFIJO set; for any other BIC it keeps whatever value the
        ' caller gave.
        If Ordenante.BIC = "UCJAES2MXXX" Then
            Ordenante.SUFIJO = "000"
        End If


        ' Payslips with zero or negative net pay get no transfer, and transfers follow the order
        ' of APELLIDOSNOMBRE.
        For Each item In (From x In ns Where x.TOTALLIQUIDO > 0).OrderBy(Function(x) x.PERSONAS.APELLIDOSNOMBRE)
            Dim BeneficiarioSEPA As New Beneficiario
            BeneficiarioSEPA.BIC = ""
            BeneficiarioSEPA.CIF = item.PERSONAS.NIF
            BeneficiarioSEPA.NOMBRE = item.PERSONAS.NOMBRE & " " & item.PERSONAS.APELLIDOS
            BeneficiarioSEPA.IBAN = item.PERSONAS.CUENTABANCARIADIPUTADO
            BeneficiarioSEPA.ImporteTransferencia = item.TOTALLIQUIDO
            ' Parts are joined without padding, so month 5 and person 17 append 517 after the
            ' year's digits.
            BeneficiarioSEPA.IdentificacionPago = item.AÑONOMINA.ToString & item.MESNOMINA.ToString & item.PERSONAS.IDPERSONA.ToString
            If Not EsLiquidacion Then
                BeneficiarioSEPA.IBAN = item.PERSONAS.CUENTABANCARIA
                BeneficiarioSEPA.Proposito = "SALA"
            End If
            ' The list belongs to the caller and is not cleared here, so any entries already in it
            ' also go into the XML.
            TransferenciasSEPA.Add(BeneficiarioSEPA)
        Next

        norbeno.SEPA3414.Utilidades.GeneraXML(Ordenante, TransferenciasSEPA, NombreFicheroXML, FechaEmision, FechaEjecucion)
    End Sub

    ''' <summary>The letter to the bank (template CARBAN), moved here from ucGenerarFicheroSEPA: printed, or merged to PDF in FicheroCartaBanco.</summary>
    Public Sub CartaAlBanco(bd As parlamentoEntities, ns As List(Of NOMINATRABAJADORCABECERA), EsLiquidacion As Boolean, ImporteTotal As Double,
                            Ordenante As Ordenante, FechaEmision As Date, FechaEjecucion As Date, FicheroCartaBanco As String)
        ' Only the first payslip's payroll and staff type feed the letter, so ns must be
        ' non-empty.
        Dim lstNomina As New List(Of bdParlamento.NOMINAS)
        lstNomina.Add(ns(0).NOMINAS)
        Dim Plantilla As PLANTILLAS = bd.PLANTILLAS.Where(Function(x) x.CODIGO = "CARBAN").First
        ' An empty file name means the merged letter is printed; otherwise it is written as PDF to
        ' that path.
        If FicheroCartaBanco = "" Then
            CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada(bd, Plantilla.IDPLANTILLA, CombinacionCorrespondencia.Utilidades.ObtieneCCCartasBanco(lstNomina, bd, EsLiquidacion, ImporteTotal, ns(0).TIPOPERSONA.CODIGO, FechaEmision, FechaEjecucion, Ordenante.IBAN), False)
        Else
            CombinacionCorrespondencia.Utilidades.PlantillaFusionadaAPDF(bd, Plantilla.IDPLANTILLA, CombinacionCorrespondencia.Utilidades.ObtieneCCCartasBanco(lstNomina, bd, EsLiquidacion, ImporteTotal, ns(0).TIPOPERSONA.CODIGO, FechaEmision, FechaEjecucion, Ordenante.IBAN), FicheroCartaBanco)
        End If
    End Sub

End Module
