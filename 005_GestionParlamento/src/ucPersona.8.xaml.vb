Imports bdParlamento
Imports DevExpress.Data.Filtering
Imports DevExpress.DataAccess.Native.Excel
Imports DevExpress.Data.ExpressionEditor
Imports DevExpress.DataAccess.ObjectBinding
Imports DevExpress.Xpo
Imports DevExpress.XtraReports.Design
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.Xpf.Printing
Imports tsLibrerias
Imports bdParlamento.Utilidades
Imports bdReloj
Imports AutoActualizador.Extensiones
Imports DevExpress.XtraRichEdit.Layout
Imports System.Data.Objects
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Windows.Ink
Imports System.Windows.Annotations
Imports System.ServiceModel.Syndication
Imports System.Web
Imports DevExpress.XtraPrinting.Native
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpo.DB
Imports DevExpress.XtraPrinting.NativeParameters
Imports System.Data.Linq.SqlClient
Imports System.Data.Objects.SqlClient
Imports System.Printing
Imports DevExpress.Pdf
Imports DevExpress.Utils.Drawing.Helpers
Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.Diagnostics.Eventing.Reader
Imports System.Activities.Expressions
Imports System.Activities.Statements
Imports DevExpress.Xpf.Spreadsheet.DocumentModel
Imports DevExpress.XtraSpreadsheet.Model
Imports AutoActualizador
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Windows.Xps.Packaging
Imports System.Runtime.InteropServices
Imports DevExpress.Xpo.Metadata.Helpers
Imports System.Web.UI
Imports System.Windows
Imports DevExpress.Xpf.Core
Imports zendaVex

Partial Public Class ucPersona
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin

#Region "PestañaNOMINAS"

#Region "Campos"

    Private Sub GenerarPerCom(sender As Object, e As RoutedEventArgs)
        If apCL.Guardar() = True Then Exit Sub
        Dim per = DirectCast(apCL.DataContext, PERSONAS)
        Dim dcn = NuevaConexion(apCL.dcn.BasesDatos(0))
        Dim perCom = (From p In dcn.PERSONAS Where p.IDPERSONA = per.IDPERSONA Select per.IDPERSONA).ToList
        Dim nom = DirectCast(gcNominas.CurrentItem, NOMINATRABAJADORCABECERA)
        If nom.NOMINAS.DESCRIPCION.Contains("COMPLEMENTARIA") = False Then DXMessageBox.Show("SOLO SE PERMITE EN NOMINAS COMPLEMENTARIAS", "Error") : Exit Sub
        ' Pairs this payslip with the social security payslip of the same person, month and year.
        ' First throws if there is none.
        Dim nomFS As NOMINATRABAJADORCABECERA = (From x In bd.NOMINATRABAJADORCABECERA Where (x.IDPERSONA = nom.IDPERSONA And x.MESNOMINA = nom.MESNOMINA And x.AÑONOMINA = nom.AÑONOMINA) And x.NOMINAS.DESCRIPCION.Contains("SEGURIDAD SOCIAL")).First
        ' Existing periods are removed first so that running this again does not duplicate them.
        ' ToList avoids changing the collection while it is enumerated.
        For Each i In nom.PERIODOSSILTRA.ToList
            bd.DeleteObject(i)
        Next
        ' The base is the amount of concept 1070 when the payslip has one, using the first such
        ' line. Otherwise it is TOTALDEVENGADO.
        Dim tot As Decimal = nom.TOTALDEVENGADO
        If nom.NOMINATRABAJADORLINEA.Any(Function(x) x.IDENUMERACIONCONCEPTONOMINA = 1070) Then
            tot = nom.NOMINATRABAJADORLINEA.Where(Function(x) x.IDENUMERACIONCONCEPTONOMINA = 1070).First.IMPORTE
        End If
        ' Days are summed over all source periods, including ones skipped below, so the copied
        ' periods share the base in proportion to the whole month.
        Dim dTotPer = nomFS.PERIODOSSILTRA.Sum(Function(x) x.DIAS)
        Dim idContratACT = (From x In bd.ENUMERACIONES Where x.CODIGO = "TIPPERTRAM.ACTI").First.IDENUMERACION
        Dim idContratBAJ = (From x In bd.ENUMERACIONES Where x.CODIGO = "TIPPERTRAM.RJOR").First.IDENUMERACION
        Dim totSegSoc As Double = 0
        Dim hayBaja As Boolean = False
        If nom.PERSONAS.ENFERMEDADES.Any(Function(x) x.MOTIVOEXCLUSION = True) = True Then hayBaja = True
        For Each iP In nomFS.PERIODOSSILTRA.ToList
            ' Every source period is copied, except in January or when an illness has
            ' MOTIVOEXCLUSION set. In those cases only ACTI and RJOR period types are copied.
            If (nom.MESNOMINA <> 1 AndAlso hayBaja = False) OrElse
                    (hayBaja = True AndAlso (iP.IDTIPOPERIODOTRAMO = idContratACT OrElse iP.IDTIPOPERIODOTRAMO = idContratBAJ)) OrElse
                    nom.MESNOMINA = 1 AndAlso (iP.IDTIPOPERIODOTRAMO = idContratACT OrElse iP.IDTIPOPERIODOTRAMO = idContratBAJ) Then
                Dim p As New PERIODOSSILTRA
                nom.PERIODOSSILTRA.Add(p)
                p.FECHAINICIO = iP.FECHAINICIO
                p.FECHAFIN = iP.FECHAFIN
                p.DIAS = iP.DIAS
                p.CNAE = iP.CNAE
                p.IDCONTRATO = iP.IDCONTRATO
                p.IDTIPOLIQUIDACION = iP.IDTIPOLIQUIDACION
                p.NUMEROLIQUIDACION = iP.NUMEROLIQUIDACION
                p.GRUPOTARIFA = iP.GRUPOTARIFA
                p.OCUPACION = iP.OCUPACION
                p.REDUCCIONJORNADA = iP.REDUCCIONJORNADA
                p.IDCUENTACOTIZACIONPATRONAL = iP.IDCUENTACOTIZACIONPATRONAL
                p.IDTIPOPERIODOTRAMO = iP.IDTIPOPERIODOTRAMO
                Dim gTrabEmpRG As Double = 0
                Dim gTrabTraRG As Double = 0
                Dim gTrabEmpH As Double = 0
                Dim gTrabTraH As Double = 0
                Dim gTrabEmpAT As Double = 0
                Dim gTrabTraAT As Double = 0
                Dim impTra500 As Double = 0
                Dim impTot As Double = 0
                Dim imp563 As Double = 0
                ' Bands whose amount and both percentages are zero are not copied.
                For Each i In iP.TRAMOSSILTRA.Where(Function(x) x.IMPORTE <> 0 OrElse x.PORCENTAJEEMPRESA <> 0 OrElse x.PORCENTAJETRABAJADOR <> 0).ToList
                    ' Each band's base is the payslip base prorated by this period's share of the
                    ' source days, rounded to cents: 1000 × 15 / 30 = 500.00.
                    Dim impReal As Double = Math.Round(Convert.ToDouble((tot / dTotPer) * p.DIAS), 2, MidpointRounding.AwayFromZero)
                    Dim tP As New TRAMOSSILTRA
                    p.TRAMOSSILTRA.Add(tP)
                    tP.IDTIPOTRAMO = i.IDTIPOTRAMO
                    tP.PORCENTAJEEMPRESA = i.PORCENTAJEEMPRESA
                    tP.PORCENTAJETRABAJADOR = i.PORCENTAJETRABAJADOR
                    tP.IMPORTE = impReal
                    ' Band 01 keeps the source amount instead of the prorated one.
                    If i.TIPOSTRAMOS.CODIGO = "01" Then tP.IMPORTE = i.IMPORTE
                    tP.IMPORTEEMPRESA = Math.Round(impReal * Convert.ToDouble(i.PORCENTAJEEMPRESA) / 100, 2, MidpointRounding.AwayFromZero)
                    ' Band 500 stores its source amount, its prorated base and its company amount
                    ' so that later 563 and 571 rows can use them.
                    If i.TIPOSTRAMOS.CODIGO = "500" Then impTra500 = Convert.ToDouble(i.IMPORTE) : impTot = impReal : imp563 = Convert.ToDouble(tP.IMPORTEEMPRESA)
                    If i.TIPOSTRAMOS.CODIGO = "563" Then
                        If impTra500 <> 0 Then
                            ' The source 563 company amount is rescaled by how the base changed.
                            ' With 12.00 on a source 500 base of 2000 and a new base of 500, this
                            ' gives 3.00. It relies on band 500 coming before 563 in the loop.
                            tP.IMPORTEEMPRESA = Math.Round(Convert.ToDouble(i.IMPORTEEMPRESA) / impTra500 * impTot, 2, MidpointRounding.AwayFromZero)
                        Else
                            ' Used when no band 500 with a nonzero amount came before this row.
                            tP.IMPORTEEMPRESA = Math.Round(Convert.ToDouble(i.IMPORTEEMPRESA) * 0.004878049, 2, MidpointRounding.AwayFromZero)
                        End If
                        tP.IMPORTE = 0
                    End If
                    If i.TIPOSTRAMOS.CODIGO = "571" Then
                        ' 571 takes 75% of the company amount saved from band 500. For example,
                        ' 40.00 gives 30.00.
                        tP.IMPORTEEMPRESA = Math.Round(imp563 * 0.75, 2, MidpointRounding.AwayFromZero)
                        tP.IMPORTE = 0
                    End If
                    tP.IMPORTETRABAJADOR = Math.Round(impReal * Convert.ToDouble(i.PORCENTAJETRABAJADOR) / 100, 2, MidpointRounding.AwayFromZero)
                    tP.IMPORTEGLOBAL = tP.IMPORTEEMPRESA + tP.IMPORTETRABAJADOR
                    ' Bands are grouped by the first digit of their code. 563 and 571 subtract
                    ' from the first group rather than add to it.
                    Select Case i.TIPOSTRAMOS.CODIGO.Substring(0, 1)
                        Case "5"
                            If i.TIPOSTRAMOS.CODIGO.Trim = "563" Or i.TIPOSTRAMOS.CODIGO.Trim = "571" Then
                                gTrabEmpRG = gTrabEmpRG - Convert.ToDouble(tP.IMPORTEEMPRESA)
                                gTrabTraRG = gTrabTraRG - Convert.ToDouble(tP.IMPORTETRABAJADOR)
                            Else
                                gTrabEmpRG = gTrabEmpRG + Convert.ToDouble(tP.IMPORTEEMPRESA)
                                gTrabTraRG = gTrabTraRG + Convert.ToDouble(tP.IMPORTETRABAJADOR)
                            End If
                        Case "6"
                            gTrabEmpH = gTrabEmpH + Convert.ToDouble(tP.IMPORTEEMPRESA)
                            gTrabTraH = gTrabTraH + Convert.ToDouble(tP.IMPORTETRABAJADOR)
                        Case "7"
                            gTrabEmpAT = gTrabEmpAT + Convert.ToDouble(tP.IMPORTEEMPRESA)
                            gTrabTraAT = gTrabTraAT + Convert.ToDouble(tP.IMPORTETRABAJADOR)
                    End Select
                Next
                'Aqui vamos a rellenar los finales
                Dim tPa As New TRAMOSSILTRA
                p.TRAMOSSILTRA.Add(tPa)
                Dim idRT As Integer
                'CONTINGENCIAS COMUNES
                idRT = (From x In bd.TIPOSTRAMOS Where x.CODIGO = "598").First.IDTIPOTRAMOS
                tPa.IDTIPOTRAMO = idRT
                tPa.IMPORTEEMPRESA = gTrabEmpRG
                tPa.IMPORTETRABAJADOR = gTrabTraRG
                tPa.IMPORTEGLOBAL = gTrabEmpRG + gTrabTraRG
                tPa = New TRAMOSSILTRA
                p.TRAMOSSILTRA.Add(tPa)
                'CONTINGENCIAS PROFESIONALES
                idRT = (From x In bd.TIPOSTRAMOS Where x.CODIGO = "698").First.IDTIPOTRAMOS
                tPa.IDTIPOTRAMO = idRT
                tPa.IMPORTEEMPRESA = gTrabEmpH
                tPa.IMPORTETRABAJADOR = gTrabTraH
                tPa.IMPORTEGLOBAL = gTrabEmpH + gTrabTraH
                tPa = New TRAMOSSILTRA
                p.TRAMOSSILTRA.Add(tPa)
                'DESEMPLEO
                idRT = (From x In bd.TIPOSTRAMOS Where x.CODIGO = "798").First.IDTIPOTRAMOS
                tPa.IDTIPOTRAMO = idRT
                tPa.IMPORTEEMPRESA = gTrabEmpAT
                tPa.IMPORTETRABAJADOR = gTrabTraAT
                tPa.IMPORTEGLOBAL = gTrabEmpAT + gTrabTraAT
                tPa = New TRAMOSSILTRA
                p.TRAMOSSILTRA.Add(tPa)
                'TOTAL
                idRT = (From x In bd.TIPOSTRAMOS Where x.CODIGO = "998").First.IDTIPOTRAMOS
                tPa.IDTIPOTRAMO = idRT
                tPa.IMPORTEEMPRESA = gTrabEmpRG + gTrabEmpH + gTrabEmpAT
                tPa.IMPORTETRABAJADOR = gTrabTraRG + gTrabTraH + gTrabTraAT
                ' The grand total is the sum of the three group rows.
                tPa.IMPORTEGLOBAL = tPa.IMPORTEEMPRESA + tPa.IMPORTETRABAJADOR
            End If
        Next
        ' Deduction lines are only recalculated when the number of copied periods differs from the
        ' source.
        If nom.PERIODOSSILTRA.Count <> nomFS.PERIODOSSILTRA.Count Then
            Dim perCon = "parate"
            Dim tDeden As Double = 0
            For Each i In nom.NOMINATRABAJADORLINEA.Where(Function(x) x.PERCEPCIONDEDUCCION = perCon).ToList
                i.IMPORTE = totSegSoc
                ' The line total is the amount times the quantity, rounded to cents. These totals
                ' are summed into TOTALSEGURIDADSOCIAL.
                i.TOTALDEDUCCIONES = Math.Round(CDec(i.IMPORTE * i.CANTIDAD), 2, MidpointRounding.AwayFromZero)
                tDeden = tDeden + i.TOTALDEDUCCIONES
            Next
            nom.TOTALSEGURIDADSOCIAL = tDeden
        End If
        ' Deletions, new periods and bands, and deduction changes are all saved in one call.
        bd.SaveChanges()
        apCL.Refrescar = True
        apCL.RefrescaUC()
    End Sub

#End Region

#End Region

End Class
