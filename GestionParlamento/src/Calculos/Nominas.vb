' Rebuilds the contribution periods and brackets (PERIODOSSILTRA, TRAMOSSILTRA) of one payroll
' header from the same person's header for that month and year whose payroll description contains
' "SEGURIDAD SOCIAL". Brackets with codes 497, 498 and 499 are copied aside, every existing period
' of the header is deleted, and new periods are cloned from the reference header. Each cloned
' bracket's base is the header's accrued amount prorated by the period's days. Codes 500, 551, 563
' and 571 get special amounts, and subtotal brackets 598, 698, 798 and 998 are appended. All
' changes are saved in one SaveChanges call at the end.
Imports zendaVex
Imports bdParlamento
Imports DevExpress.Xpf.Core
Imports DevExpress.Spreadsheet
Imports GestionParlamento.DirectoriosPost
Imports DevExpress.DataProcessing
Imports System.Xaml
Imports XamlWriter = System.Windows.Markup.XamlWriter

Namespace Calculos

Partial Public Class Nominas
    Implements IVentanaProgreso
    ''' <summary>
    ''' Works on nom in place through the context bd; both must belong to the same context, because
    ''' nom's collections are edited and deletions go through bd.
    ''' </summary>
    Private Shared Sub Generatramoscomple(ByVal bd As parlamentoEntities, ByVal nom As NOMINATRABAJADORCABECERA)
        Try
            ' First throws when no reference header matches; the exception lands in the empty
            ' Catch, so SaveChanges is never reached.
            Dim bnom = bd.NOMINATRABAJADORCABECERA.First(Function(x) x.IDPERSONA = nom.IDPERSONA And x.MESNOMINA = nom.MESNOMINA And x.AÑONOMINA = nom.AÑONOMINA And x.NOMINAS.DESCRIPCION.Contains("SEGURIDAD SOCIAL"))
            Dim nuevostram As New List(Of TRAMOSSILTRA)
            ' Running totals of the copied 49x brackets; they are added only to the 998 total of
            ' the first regenerated period.
            Dim tottrabajador = 0.0
            Dim totempresa = 0.0
            ' Only the 551 branch reads perso, using its contract's common-contingency
            ' percentages.
            Dim perso = bd.PERSONAS.First(Function(x) x.IDPERSONA = nom.IDPERSONA)
            ' Iterating a ToList snapshot lets each period be deleted inside the loop without
            ' changing the sequence being enumerated.
            For Each ff In nom.PERIODOSSILTRA.ToList.OrderBy(Function(x) x.FECHAINICIO)
                If ff.TRAMOSSILTRA.Any(Function(x) (x.TIPOSTRAMOS.CODIGO = "497" Or x.TIPOSTRAMOS.CODIGO = "498") Or x.TIPOSTRAMOS.CODIGO = "499") Then
                    For Each xx In ff.TRAMOSSILTRA.Where(Function(x) (x.TIPOSTRAMOS.CODIGO = "497" Or x.TIPOSTRAMOS.CODIGO = "498") Or x.TIPOSTRAMOS.CODIGO = "499")
                        ' The copy is a new entity, so it can be attached to a regenerated period
                        ' once its source period is deleted.
                        Dim nn As New TRAMOSSILTRA With {.IDTIPOTRAMO = xx.IDTIPOTRAMO, .IMPORTE = xx.IMPORTE, .CONTCOMUNPORCENTEMPR = xx.CONTCOMUNPORCENTEMPR, .CONTCOMUNPORCENTTRAB = xx.CONTCOMUNPORCENTTRAB, .CONTCOMUNIMPORTEEMPR = xx.CONTCOMUNIMPORTEEMPR, .CONTCOMUNIMPORTETRAB = xx.CONTCOMUNIMPORTETRAB, .FORMACIONPROFPORCENTEMPR = xx.FORMACIONPROFPORCENTEMPR, .FORMACIONPROFPORCENTTRAB = xx.FORMACIONPROFPORCENTTRAB, .FORMACIONPROFIMPORTEEMPR = xx.FORMACIONPROFIMPORTEEMPR, .FORMACIONPROFIMPORTETRAB = xx.FORMACIONPROFIMPORTETRAB, .ITEMPRESA = xx.ITEMPRESA, .IMSEMPRESA = xx.IMSEMPRESA, .ITIMPORTEEMPRESA = xx.ITIMPORTEEMPRESA, .IMSIMPORTEEMPRESA = xx.IMSIMPORTEEMPRESA, .DESEMPLEOPORCENTAJEEMPRESA = xx.DESEMPLEOPORCENTAJEEMPRESA, .DESEMPLEOPORCENTAJETRABAJADOR = xx.DESEMPLEOPORCENTAJETRABAJADOR, .DESEMPLEOIMPORTEEMPRESA = xx.DESEMPLEOIMPORTEEMPRESA, .DESEMPLEOIMPORTETRABAJADOR = xx.DESEMPLEOIMPORTETRABAJADOR, .FOGASAPORCENTAJEEMPRESA = xx.FOGASAPORCENTAJEEMPRESA, .FOGASAPORCENTAJETRABAJADOR = xx.FOGASAPORCENTAJETRABAJADOR, .FOGASAIMPORTEEMPRESA = xx.FOGASAIMPORTEEMPRESA, .FOGASAIMPORTETRABAJADOR = xx.FOGASAIMPORTETRABAJADOR, .PORCENTAJEEMPRESA = xx.PORCENTAJEEMPRESA, .IMPORTEEMPRESA = xx.IMPORTEEMPRESA, .PORCENTAJETRABAJADOR = xx.PORCENTAJETRABAJADOR, .IMPORTETRABAJADOR = xx.IMPORTETRABAJADOR, .IMPORTEGLOBAL = xx.IMPORTEGLOBAL}
                        nuevostram.Add(nn)
                        totempresa += nn.IMPORTEEMPRESA
                        tottrabajador += nn.IMPORTETRABAJADOR
                    Next
                End If
                bd.DeleteObject(ff)
            Next
            Dim dev = nom.TOTALDEVENGADO
            ' The accrued base is TOTALDEVENGADO unless a line's concept mentions "COTIZACION
            ' SEGURIDAD SOCIAL"; the first such line's amount is then used instead.
            If nom.NOMINATRABAJADORLINEA.Any(Function(x) x.DESCRIPCIONCONCEPTO.Contains("COTIZACION SEGURIDAD SOCIAL")) Then
                dev = nom.NOMINATRABAJADORLINEA.Where(Function(x) x.DESCRIPCIONCONCEPTO.Contains("COTIZACION SEGURIDAD SOCIAL")).First.IMPORTE
            End If
            ' Total days of the reference periods, used as the proration denominator.
            Dim difdias = bnom.PERIODOSSILTRA.Sum(Function(x) x.DIAS)
            Dim lisperiodos As New List(Of PERIODOSSILTRA)
            ' Periods are regenerated only if the header has an incidence whose concept mentions
            ' "COTIZACION" and whose trimmed name is not "CCAS"; otherwise lisperiodos stays
            ' empty.
            Dim existecon = nom.INCIDENCIAS.Any(Function(x) x.CONCEPTOSGENERALES.DESCRIPCION.Contains("COTIZACION") AndAlso x.CONCEPTOSGENERALES.NOMBRE.Trim <> "CCAS")
            If existecon Then
                lisperiodos = bnom.PERIODOSSILTRA.ToList
            End If
            ' In January, only periods of type "ACTIVO" (compared in upper case) or exactly
            ' "Reducción Jornada" are kept.
            If nom.MESNOMINA = 1 AndAlso existecon Then
                lisperiodos = lisperiodos.Where(Function(x) x.TIPOPERIODOSTRAMOS.DESCRIPCION.ToUpper = "ACTIVO" Or x.TIPOPERIODOSTRAMOS.DESCRIPCION = "Reducción Jornada").ToList
            End If
            Dim cont = 0
            For Each ff In lisperiodos
                cont += 1
                Dim peenc As New PERIODOSSILTRA
                nom.PERIODOSSILTRA.Add(peenc)
                peenc.FECHAINICIO = ff.FECHAINICIO
                peenc.FECHAFIN = ff.FECHAFIN
                peenc.DIAS = ff.DIAS
                peenc.CNAE = ff.CNAE
                peenc.IDCONTRATO = ff.IDCONTRATO
                peenc.IDTIPOLIQUIDACION = ff.IDTIPOLIQUIDACION
                peenc.NUMEROLIQUIDACION = ff.NUMEROLIQUIDACION
                peenc.GRUPOTARIFA = ff.GRUPOTARIFA
                peenc.OCUPACION = ff.OCUPACION
                peenc.REDUCCIONJORNADA = ff.REDUCCIONJORNADA
                peenc.IDCUENTACOTIZACIONPATRONAL = ff.IDCUENTACOTIZACIONPATRONAL
                peenc.IDTIPOPERIODOTRAMO = ff.IDTIPOPERIODOTRAMO
                ' The saved 497/498/499 copies go only on the first regenerated period (cont = 1).
                If nuevostram.Count > 0 AndAlso cont = 1 Then
                    For Each cc In nuevostram
                        peenc.TRAMOSSILTRA.Add(cc)
                    Next
                End If
                ' Despite the names, tottrab, tottrab_integra and tottrab_2 sum company amounts,
                ' and totempreo, totempre_integra and totempre_2 sum worker amounts.
                Dim tottrab = 0.0
                Dim totempreo = 0.0
                Dim tottrab_integra = 0.0
                Dim totempre_integra = 0.0
                Dim tottrab_2 = 0.0
                Dim totempre_2 = 0.0
                Dim master_importe = 0.0
                Dim master_devenga = 0.0
                Dim master_imp_empre = 0.0
                ' Skips earlier subtotals (codes containing "98") and 49x codes. Ordering by code
                ' string makes "500" come before "563" and "571", which read the master values it
                ' sets.
                For Each dd In ff.TRAMOSSILTRA.Where(Function(x) Not (x.TIPOSTRAMOS.CODIGO.Contains("98") OrElse x.TIPOSTRAMOS.CODIGO.Substring(0, 2) = "49")).OrderBy(Function(x) x.TIPOSTRAMOS.CODIGO).ToList
                    ' Base prorated by days: dev 1500, difdias 30 and 20 days give 1000.00.
                    Dim oisum As Double = Math.Round(CDbl(dev / difdias * peenc.DIAS), 2, MidpointRounding.AwayFromZero)
                    Dim ntramo As New TRAMOSSILTRA
                    peenc.TRAMOSSILTRA.Add(ntramo)
                    ntramo.IDTIPOTRAMO = dd.IDTIPOTRAMO
                    ntramo.PORCENTAJEEMPRESA = dd.PORCENTAJEEMPRESA
                    ntramo.PORCENTAJETRABAJADOR = dd.PORCENTAJETRABAJADOR
                    ntramo.IMPORTE = oisum
                    ' Code 01 keeps the source amount as its displayed base, but its contributions
                    ' below are still computed on oisum.
                    If dd.TIPOSTRAMOS.CODIGO = "01" Then
                        ntramo.IMPORTE = dd.IMPORTE
                    End If
                    ntramo.IMPORTEGLOBAL = Math.Round(CDbl(oisum * (dd.PORCENTAJETRABAJADOR + dd.PORCENTAJEEMPRESA) / 100), 2, MidpointRounding.AwayFromZero)
                    ntramo.IMPORTETRABAJADOR = Math.Round(CDbl(oisum * dd.PORCENTAJETRABAJADOR / 100), 2, MidpointRounding.AwayFromZero)
                    ' The company share is taken as a difference so worker plus company always
                    ' equals the rounded global: base 1000 at 4.7% and 23.6% gives a global of
                    ' 283.00, a worker share of 47.00 and a company share of 236.00.
                    ntramo.IMPORTEEMPRESA = ntramo.IMPORTEGLOBAL - ntramo.IMPORTETRABAJADOR

                    ' Code 500 keeps its source amount, prorated base and company amount for 563
                    ' and 571 later in the same period.
                    If dd.TIPOSTRAMOS.CODIGO = "500" Then
                        master_importe = dd.IMPORTE
                        master_devenga = oisum
                        master_imp_empre = ntramo.IMPORTEEMPRESA
                    End If

                    If dd.TIPOSTRAMOS.CODIGO = "551" Then
                        ' Example: base 1000, company 23.6%, worker 4.7%, contract factor 0.5
                        ' gives 118.00 + 23.50 = 141.50 global, split into 23.50 worker and 118.00
                        ' company. Base and percentages are then zeroed.
                        ntramo.IMPORTEGLOBAL = Math.Round(CDbl(ntramo.IMPORTE * Double.Parse(perso.CONTRATOS.CONTINGENCIASCOMUNESPORCENTAJEEMPRESA + perso.CONTRATOS.CONTINGENCIASCOMUNESPORCENTAJETRABAJADOR) / 100), 2, MidpointRounding.AwayFromZero)
                        Dim xtotcont = perso.CONTRATOS.CONTINGENCIASCOMUNESPORCENTAJETRABAJADOR + perso.CONTRATOS.CONTINGENCIASCOMUNESPORCENTAJEEMPRESA
                        Dim xtotcont1 As Double = (xtotcont) * (1 - perso.CONTRATOS.CONTIGENCIASCOMUNESIMPORTEEMPRESA)
                        Dim eeen1 As Double = Double.Parse(ntramo.IMPORTE) * (perso.CONTRATOS.CONTINGENCIASCOMUNESPORCENTAJEEMPRESA) / 100 * Double.Parse(perso.CONTRATOS.CONTIGENCIASCOMUNESIMPORTEEMPRESA)
                        Dim eeen2 As Double = Double.Parse(ntramo.IMPORTE) * (perso.CONTRATOS.CONTINGENCIASCOMUNESPORCENTAJETRABAJADOR) / 100 * Double.Parse(perso.CONTRATOS.CONTIGENCIASCOMUNESIMPORTEEMPRESA)
                        Dim oetot = Math.Round(eeen1, 2, MidpointRounding.AwayFromZero) + Math.Round(eeen2, 2, MidpointRounding.AwayFromZero)
                        ntramo.IMPORTE = 0
                        ntramo.IMPORTEGLOBAL = CDec(oetot)

                        ntramo.PORCENTAJETRABAJADOR = perso.CONTRATOS.CONTINGENCIASCOMUNESPORCENTAJETRABAJADOR
                        ntramo.PORCENTAJEEMPRESA = perso.CONTRATOS.CONTINGENCIASCOMUNESPORCENTAJEEMPRESA
                        ntramo.IMPORTETRABAJADOR = Math.Round(CDbl(oetot * ntramo.PORCENTAJETRABAJADOR / (ntramo.PORCENTAJEEMPRESA + ntramo.PORCENTAJETRABAJADOR)), 2, MidpointRounding.AwayFromZero)
                        ntramo.IMPORTEEMPRESA = oetot - ntramo.IMPORTETRABAJADOR
                        ntramo.IMPORTE = 0
                        ntramo.PORCENTAJEEMPRESA = 0
                        ntramo.PORCENTAJETRABAJADOR = 0
                    End If
                    ' Code 563 scales its source company amount by the master ratio: 50 × 1000 /
                    ' 2000 = 25.00.
                    If dd.TIPOSTRAMOS.CODIGO = "563" Then
                        If master_importe <> 0 Then
                            ntramo.IMPORTEEMPRESA = Math.Round(CDbl(dd.IMPORTEEMPRESA / master_importe * master_devenga), 2, MidpointRounding.AwayFromZero)
                        Else
                            ' Used when no 500 bracket preceded it in this period, or its amount
                            ' was zero.
                            ntramo.IMPORTEEMPRESA = Math.Round(CDbl(dd.IMPORTEEMPRESA * 0.004878049), 2, MidpointRounding.AwayFromZero)
                        End If
                        ntramo.IMPORTE = 0
                    End If

                    ' Code 571 is 75% of the 500 company amount: 236.00 gives 177.00.
                    If dd.TIPOSTRAMOS.CODIGO = "571" Then
                        ntramo.IMPORTEEMPRESA = Math.Round(Math.Round(master_imp_empre, 2, MidpointRounding.AwayFromZero) * 75 / 100, 2, MidpointRounding.AwayFromZero)
                        ntramo.IMPORTE = 0
                    End If
                    ' Brackets are grouped by the first digit of their code into the 5, 6 and 7
                    ' subtotals; codes starting with any other digit, such as 01, are not
                    ' totalled.
                    Select Case dd.TIPOSTRAMOS.CODIGO.Substring(0, 1)
                        Case "5"
                            ' These three codes reduce the 5 subtotal instead of adding to it.
                            If dd.TIPOSTRAMOS.CODIGO.Trim = "563" Or dd.TIPOSTRAMOS.CODIGO.Trim = "571" Or dd.TIPOSTRAMOS.CODIGO.Trim = "551" Then
                                tottrab -= ntramo.IMPORTEEMPRESA
                                totempreo -= ntramo.IMPORTETRABAJADOR
                            Else
                                tottrab += ntramo.IMPORTEEMPRESA
                                totempreo += ntramo.IMPORTETRABAJADOR
                            End If

                        Case "6"
                            tottrab_integra += ntramo.IMPORTEEMPRESA
                            totempre_integra += ntramo.IMPORTETRABAJADOR
                        Case "7"
                            tottrab_2 += ntramo.IMPORTEEMPRESA
                            totempre_2 += ntramo.IMPORTETRABAJADOR
                    End Select
                Next
                ' Appends subtotal brackets 598, 698 and 798; each lookup by code throws if that
                ' code is missing from TIPOSTRAMOS, which also ends the method without saving.
                Dim ntramob As New TRAMOSSILTRA
                peenc.TRAMOSSILTRA.Add(ntramob)
                Dim otip = bd.TIPOSTRAMOS.First(Function(x) x.CODIGO = "598").IDTIPOTRAMOS
                ntramob.IDTIPOTRAMO = otip
                ntramob.IMPORTEEMPRESA = tottrab
                ntramob.IMPORTETRABAJADOR = totempreo
                ntramob.IMPORTEGLOBAL = tottrab + totempreo
                ntramob = New TRAMOSSILTRA
                peenc.TRAMOSSILTRA.Add(ntramob)
                otip = bd.TIPOSTRAMOS.First(Function(x) x.CODIGO = "698").IDTIPOTRAMOS
                ntramob.IDTIPOTRAMO = otip
                ntramob.IMPORTEEMPRESA = tottrab_integra
                ntramob.IMPORTETRABAJADOR = totempre_integra
                ntramob.IMPORTEGLOBAL = tottrab_integra + totempre_integra
                ntramob = New TRAMOSSILTRA
                peenc.TRAMOSSILTRA.Add(ntramob)
                otip = bd.TIPOSTRAMOS.First(Function(x) x.CODIGO = "798").IDTIPOTRAMOS
                ntramob.IDTIPOTRAMO = otip
                ntramob.IMPORTEEMPRESA = tottrab_2
                ntramob.IMPORTETRABAJADOR = totempre_2
                ntramob.IMPORTEGLOBAL = tottrab_2 + totempre_2
                ntramob = New TRAMOSSILTRA
                peenc.TRAMOSSILTRA.Add(ntramob)
                ' 998 carries the grand total of the three groups for this period.
                otip = bd.TIPOSTRAMOS.First(Function(x) x.CODIGO = "998").IDTIPOTRAMOS
                ntramob.IDTIPOTRAMO = otip
                ntramob.IMPORTEEMPRESA = tottrab + tottrab_integra + tottrab_2
                ntramob.IMPORTETRABAJADOR = totempreo + totempre_integra + totempre_2
                ' Only the first period includes the copied 49x amounts, matching where those
                ' brackets were attached.
                If cont = 1 Then
                    ntramob.IMPORTEEMPRESA += totempresa
                    ntramob.IMPORTETRABAJADOR += tottrabajador
                End If
                ntramob.IMPORTEGLOBAL = ntramob.IMPORTEEMPRESA + ntramob.IMPORTETRABAJADOR
            Next
            ' With no regenerated periods, a header that has a line of concept type "CM" is itself
            ' deleted.
            If lisperiodos.Count = 0 AndAlso nom.NOMINATRABAJADORLINEA.Any(Function(x) x.CONCEPTOSGENERALES.TIPO = "CM") Then
                bd.NOMINATRABAJADORCABECERA.DeleteObject(nom)
            End If
            ' Deletions and new periods are all saved together here.
            bd.SaveChanges()
        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
