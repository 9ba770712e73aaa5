' Payroll calculation helpers for the Nominas partial class, covering strike deductions and the
' building of payroll lines. HuelgaMes walks a person's strikes assigned to the payroll being
' processed, clips each one to the payroll period and the grouped-post dates, and prices the days
' from a monthly base. It returns them as a PeriodosHuelgas list and also records SILTRA tramos
' for strikes whose data originate in that same payroll. AñadeLineaNominaTrabajadorNew creates a
' worker line on a NOMINATRABAJADORCABECERA header and folds its amounts into the header's IRPF,
' social security and other-deduction totals, while AñadeLineaNominaTrabajadordesglose copies a
' line as a breakdown entry under a grouping line and AñadeNominaTrabajadorPagoEspecie records
' payments in kind. Every method rethrows any exception as a new Exception with the same message
' and the original as inner exception.
Imports bdParlamento
Imports GestionParlamento.ClasesAuxiliaresInformes
Imports TSpdfUtils
Imports norbeno.Extensiones.DateTimeExtensions
Imports System.Data.Entity
Imports Renci.SshNet
Imports DevExpress.XtraRichEdit
Imports ListadosParlamento
Imports zendaVex

Namespace Calculos
Partial Public Class Nominas
    Implements zendaVex.IVentanaProgreso


    ''' <summary>
    ''' Only strikes whose IDNOMINAAPLICACION is this payroll are processed, and only if the person
    ''' has a remuneration modality overlapping the strike dates. Strikes are handled in start-date
    ''' order, which matters because ImporteSM carries over from one iteration to the next.
    ''' </summary>
    Public Shared Function HuelgaMes(ByVal bd As parlamentoEntities, ByVal per As PERSONAS, ByVal nomina As bdParlamento.NOMINAS, ByVal basemes As Double, ByVal FechaInicioPuestoAgrupado As Date?, ByVal FechaFinPuestoAgrupado As Date?, ByVal nc As NOMINATRABAJADORCABECERA, ByVal Tmiss As Double, ByVal Tmxss As Double, ByVal GrupoTarifa As String)
        Try

            Dim DiasHuelga As Integer = 0
            Dim idůltNominaPaga As Integer = 0
            Dim ImporteSM As Double = 0
            Dim ImporteHS As Double = 0

            ' ImporteSM is declared outside the loop, so once set to basemes it keeps that value
            ' for later strikes.
            Dim huelgasigual As Boolean = False


            Dim ListaHuelgas As New PeriodosHuelgas
            For Each HuelgaActual As bdParlamento.HUELGAS In (From x As bdParlamento.HUELGAS In per.HUELGAS Where x.IDNOMINAAPLICACION = nomina.IDNOMINAS _
                                                 And x.PERSONAS.PERSONAS_IDMODALIDADRETRIBUTIVA.Any(Function(y) y.FECHAALTA <= x.FECHAFIN And y.FECHABAJA >= x.FECHAINICIO) _
                                                 Order By x.FECHAINICIO)


                Dim FechaIniHuelga As Nullable(Of Date)
                Dim FechaFinHuelga As Nullable(Of Date) = HuelgaActual.FECHAFIN

                idůltNominaPaga = HuelgaActual.IDNOMINAAPLICACION

                ' The strike may take its data from another payroll (IDNOMINAORIGENDATOS); First
                ' throws if that payroll does not exist, and the Catch then wraps the error.
                Dim nominaDescontar As bdParlamento.NOMINAS = (From x As bdParlamento.NOMINAS In bd.NOMINAS
                                                Where x.IDNOMINAS = HuelgaActual.IDNOMINAORIGENDATOS
                                                 Select x).First


                Dim ncNominaDescontar As NOMINATRABAJADORCABECERA = Nothing

                Dim dias As Integer = nominaDescontar.FECHAFIN.Value.Subtract(nominaDescontar.FECHAINICIO.Value).TotalDays + 1
                ' For an earlier payroll, the person's header for it is needed to read that
                ' month's social security base; First throws if the person has no header there.
                If nomina.IDNOMINAS <> nominaDescontar.IDNOMINAS Then
                    ncNominaDescontar = per.NOMINATRABAJADORCABECERA.Where(Function(x) x.IDNOMINAS = nominaDescontar.IDNOMINAS).First

                End If
                ' An open-ended strike runs to the end of the origin payroll.
                If Not HuelgaActual.FECHAFIN.HasValue Then
                    FechaFinHuelga = nominaDescontar.FECHAFIN
                End If


                ' The start date is narrowed through Maximo to the grouped-post start, the origin
                ' payroll start and the strike start.
                FechaIniHuelga = Maximo(FechaInicioPuestoAgrupado, Maximo(nominaDescontar.FECHAINICIO, HuelgaActual.FECHAINICIO))

                ' When the origin payroll is another one, the grouped-post start of the current
                ' payroll is not applied to the start date.
                If nomina.IDNOMINAS <> nominaDescontar.IDNOMINAS Then
                    FechaIniHuelga = Maximo(nominaDescontar.FECHAINICIO, HuelgaActual.FECHAINICIO)
                End If


                FechaFinHuelga = Minimo(FechaFinPuestoAgrupado, Minimo(nominaDescontar.FECHAFIN, FechaFinHuelga))

                ' Days are inclusive of both ends and floored at zero when the clipped period is
                ' empty, e.g. 3rd to 5th gives 3 days.
                DiasHuelga = Math.Max(0, FechaFinHuelga.Value.Subtract(FechaIniHuelga.Value).TotalDays + 1)


                ' VB And binds tighter than Or, so this reads: (same payroll, or same month and
                ' year with NOMINASEGURIDADSOCIAL set) and ImporteSM still zero. The current
                ' month's base is therefore taken only by the first qualifying strike.
                If ((nomina.IDNOMINAS = nominaDescontar.IDNOMINAS) Or ((nominaDescontar.MES = nomina.MES) And (nominaDescontar.AÑO = nomina.AÑO)) And HuelgaActual.NOMINASEGURIDADSOCIAL) And ImporteSM = 0 Then
                    ImporteSM = basemes
                End If


                ' In the other case the base is the origin payroll header's
                ' TOTALSEGURIDADSOCIALCONCEPTO, which replaces any value left by an earlier
                ' strike.
                If (nomina.IDNOMINAS <> nominaDescontar.IDNOMINAS) And Not ((nominaDescontar.MES = nomina.MES) And (nominaDescontar.AÑO = nomina.AÑO) And HuelgaActual.NOMINASEGURIDADSOCIAL) Then
                    ImporteSM = Convert.ToDouble(ncNominaDescontar.TOTALSEGURIDADSOCIALCONCEPTO)
                End If

                ' The amount uses a 30-day month, e.g. a base of 1500 and 3 strike days gives
                ' 1500/30*3 = 150.00.
                ImporteHS = Math.Round(ImporteSM / 30 * DiasHuelga, 2, MidpointRounding.AwayFromZero)


                ' A period ending on day 31 charges one day less, so 29th to 31st (3 days) with a
                ' base of 1500 gives 100.00 instead of 150.00.
                If FechaFinHuelga.Value.Day = 31 Then
                    ImporteHS = Math.Round(ImporteSM / 30 * (DiasHuelga - 1), 2, MidpointRounding.AwayFromZero)
                End If

                If HuelgaActual.HORAS > 0 Then
                    Dim importe As Double
                    Dim importe2 As Double

                    importe = Math.Round(ImporteSM / 30 * DiasHuelga, 2, MidpointRounding.AwayFromZero)

                End If


                ListaHuelgas.Huelgas.Add(New Huelga(HuelgaActual.IDHUELGA, DiasHuelga, HuelgaActual.HORAS, ImporteHS, HuelgaActual.IDNOMINAAPLICACION, nominaDescontar.IDNOMINAS, DiasHuelga, FechaIniHuelga, FechaFinHuelga, HuelgaActual.OBSERVACIONES)) 'dejamos agrupado en el ultimo idsegsocial que es el de la nomina a procesar

                ' SILTRA tramos are added only when the strike's data come from the payroll being
                ' processed.
                If (HuelgaActual.IDNOMINAAPLICACION = HuelgaActual.IDNOMINAORIGENDATOS) Then


                    If HuelgaActual.HORAS > 0 Then


                        'LINEA PROPORCIONAL CORRESPONDIENTE POR DIA de seguridad social de la huelga
                        Dim PorRedJorGrupo As Decimal = HuelgaActual.HORAS / 7
                        Dim porcaux As Double = Math.Round(Double.Parse(PorRedJorGrupo) * 100, 2, MidpointRounding.AwayFromZero)

                        Dim importesegsocial As Double = Math.Round(ImporteHS * porcaux / 100, 2, MidpointRounding.AwayFromZero)
                        Dim importepagaextra As Double = ImporteHS - importesegsocial

                        AñadePeriodoTramoSiltra(per, FechaIniHuelga, FechaFinHuelga, DiasHuelga, "HHUE", importesegsocial, importepagaextra, porcaux, nomina.FECHAINICIO, nomina.FECHAFIN, nc, Tmiss, Tmxss, 0, 0, bd, nomina, GrupoTarifa)
                    Else
                        ' Full-day strikes send the whole amount as a "DHUE" tramo with no
                        ' percentage.
                        AñadePeriodoTramoSiltra(per, FechaIniHuelga, FechaFinHuelga, DiasHuelga, "DHUE", ImporteHS, 0, 0, nomina.FECHAINICIO, nomina.FECHAFIN, nc, Tmiss, Tmxss, 0, 0, bd, nomina, GrupoTarifa)
                    End If
                End If


            Next

            Return ListaHuelgas

        Catch ex As Exception
            Throw New Exception(ex.Message, ex)

        End Try
    End Function


    ''' <summary>
    ''' Builds one line, attaches it to the header and returns it, so callers can still adjust it or
    ''' break it down afterwards.
    ''' </summary>
    Public Shared Function AñadeLineaNominaTrabajadorNew(ByVal nc As NOMINATRABAJADORCABECERA, ByVal per As PERSONAS, ByVal Descripcion As String, ByVal Aplicacion As String, ByVal Cantidad As Double, ByVal Importe As Double, ByVal Debe As Boolean, ByVal Cirpf As Boolean, ByVal CotSS As Boolean,
                                          ByVal idPuesto As Integer, ByVal idConceptoPuestoTrabajo As Integer, ByVal idTipoPersona As Integer, ByVal conceptogeneral As CONCEPTOSGENERALES, ByVal orden As Integer, ByVal AplicaReduccion As Boolean, ByVal PorIrpf As Double, ByVal PorRedJor As Double, ByVal PorRedTra As Double, ByVal TieneDesglose As Boolean, ByVal VieneDeIncidencia As Boolean, ByVal FechaInicioConcepto As Date, ByVal FechaFinConcepto As Date)

        Try

            Dim nl As New NOMINATRABAJADORLINEA
            nl.IDPUESTOTRABAJO = idPuesto
            nl.IDCONCEPTOGENERAL = conceptogeneral.IDCONCEPTOSGENERALES
            nl.CONCEPTOSGENERALES = conceptogeneral
            nl.IDCONCEPTOSGENERALES = conceptogeneral.IDCONCEPTOSGENERALES
            nl.IDCONCEPTOSPUESTODETRABAJO = idConceptoPuestoTrabajo
            nl.ORDEN = orden
            nl.IDTIPOPERSONA = idTipoPersona
            ' The description is cut to at most 120 characters.
            nl.DESCRIPCIONCONCEPTO = Descripcion.Substring(0, Math.Min(Len(Descripcion), 120))
            nl.APLICACIONPRESUPUESTARIA = Aplicacion
            nl.REDUCCIONJORNADA = 1
            nl.TRABAJOATIEMPOPARCIAL = 1
            nl.REDUCCIONJORNADA = PorRedJor
            nl.VIENEDEINCIDENCIA = VieneDeIncidencia
            nl.TRABAJOATIEMPOPARCIAL = PorRedTra
            nl.CANTIDAD = Cantidad
            nl.CONCEPTOAL100 = Importe
            nl.FECHAINICIOCONCEPTO = FechaInicioConcepto
            nl.FECHAFINCONCEPTO = FechaFinConcepto
            ' When the rounded quantity is positive, the given amount is treated as a total and
            ' divided per unit after applying both reduction factors. For example, 300 at 0.5
            ' reduction over 10 days gives 15 per day and a line total of 150. Quantities that
            ' round to 0 (including 0.5 under banker's rounding) are not divided.
            If Math.Round(nl.CANTIDAD, 0) > 0 Then
                ' incidencias viene en cantidad y en días, luego hay que dividir
                nl.IMPORTE = CDbl(Importe * nl.REDUCCIONJORNADA * nl.TRABAJOATIEMPOPARCIAL / CDbl(nl.CANTIDAD))
            Else
                nl.IMPORTE = CDbl(Importe * nl.REDUCCIONJORNADA * nl.TRABAJOATIEMPOPARCIAL)
            End If
            nl.TOTALDEDUCCIONES = 0
            nl.TOTALRETRIBUCIONES = 0
            ' Debe marks an earning, rounded here to 3 decimals; otherwise the product is a
            ' deduction, left unrounded.
            If Debe Then
                nl.TOTALRETRIBUCIONES = Math.Round(CDec(nl.CANTIDAD * nl.IMPORTE), 3, MidpointRounding.AwayFromZero)
            Else
                nl.TOTALDEDUCCIONES = nl.CANTIDAD * nl.IMPORTE
            End If
            ' Header IRPF and social security totals are accumulated before the line totals are
            ' rounded to 2 decimals, so they carry the finer values.
            If Cirpf Then
                nc.TOTALIRPF = nc.TOTALIRPF + nl.TOTALRETRIBUCIONES - nl.TOTALDEDUCCIONES
                nl.PORCENTAJEIRPF = PorIrpf
            End If
            If CotSS Then nc.TOTALSEGURIDADSOCIAL = nc.TOTALSEGURIDADSOCIAL + nl.TOTALRETRIBUCIONES - nl.TOTALDEDUCCIONES

            nl.TOTALRETRIBUCIONES = Math.Round(nl.TOTALRETRIBUCIONES, 2, MidpointRounding.AwayFromZero)
            nl.TOTALDEDUCCIONES = Math.Round(CDec(nl.TOTALDEDUCCIONES), 2, MidpointRounding.AwayFromZero)

            ' The "modified" fields start as copies of the computed values.
            nl.CANTIDADMODIFICADA = nl.CANTIDAD
            nl.IMPORTEMODIFICADO = nl.IMPORTE
            nl.TOTALRETRIBUCIONESMODIFICADA = nl.TOTALRETRIBUCIONES
            nl.TOTALDEDUCCIONESMODIFICADA = nl.TOTALDEDUCCIONES


            nl.TIENEDESGLOSE = TieneDesglose

            ' The header's IDTIPOPERSONA is overwritten by each new line, so it ends with the last
            ' line's value.
            nc.IDTIPOPERSONA = nl.IDTIPOPERSONA
            nc.NOMINATRABAJADORLINEA.Add(nl)

            'anadimos acomulado por concepto de deducciones 
            If (Descripcion.PadRight(9, " ").Substring(0, 9) = "RETENCION") Or (Descripcion.PadRight(15, " ").Substring(0, 15) = "CUOTA SINDICATO") Then
                nc.OTRASDEDUCCIONES = nc.OTRASDEDUCCIONES + nl.TOTALDEDUCCIONES

            End If

            Return nl
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)

        End Try
    End Function


    ''' <summary>
    ''' Copies line nl as a breakdown entry under nominalineaagrupada, which may be a different
    ''' line, and marks nl as broken down.
    ''' </summary>
    Private Shared Sub AñadeLineaNominaTrabajadordesglose(ByVal nc As NOMINATRABAJADORCABECERA, ByVal per As PERSONAS, ByVal nl As NOMINATRABAJADORLINEA, ByVal Descripcion As String, ByVal nominalineaagrupada As NOMINATRABAJADORLINEA)
        Try
            ' Lines whose earnings plus deductions add up to zero produce no breakdown entry.
            If nl.TOTALDEDUCCIONES + nl.TOTALRETRIBUCIONES = 0 Then Exit Sub

            Dim nlnew As New NOMINATRABAJADORLINEADESGLOSE

            Dim descripcion2 As String = RTrim(Trim(nl.DESCRIPCIONCONCEPTO) + " " + Descripcion)
            If descripcion2.Length > 120 Then
                descripcion2 = descripcion2.Substring(0, 120)
            End If
            nlnew.DESCRIPCIONCONCEPTO = descripcion2


            nlnew.CANTIDAD = nl.CANTIDAD
            nlnew.IMPORTE = nl.IMPORTE

            nlnew.TOTALRETRIBUCIONES = nl.TOTALRETRIBUCIONES
            nlnew.TOTALDEDUCCIONES = nl.TOTALDEDUCCIONES
            nlnew.PORCENTAJEIRPF = nl.PORCENTAJEIRPF
            nlnew.REDUCCIONJORNADA = nl.REDUCCIONJORNADA
            ' Under a working-day reduction the description gains the days and percentage, e.g. 10
            ' days at 0.5 yields "... 10 días al 50%", again cut to 120 characters.
            If nl.REDUCCIONJORNADA < 1 Then
                descripcion2 = RTrim(Trim(nl.DESCRIPCIONCONCEPTO) + " " + Descripcion) + " " + nl.CANTIDADMODIFICADA.ToString + " días al " + (nl.REDUCCIONJORNADA * 100).ToString + "%"

                If descripcion2.Length > 120 Then
                    descripcion2 = descripcion2.Substring(0, 120)
                End If
                nlnew.DESCRIPCIONCONCEPTO = descripcion2
            End If
            nlnew.TRABAJOATIEMPOPARCIAL = nl.TRABAJOATIEMPOPARCIAL

            nlnew.CONCEPTOAL100 = nl.CONCEPTOAL100
            nlnew.APLICACIONPRESUPUESTARIA = nl.APLICACIONPRESUPUESTARIA
            nlnew.IDCONCEPTOSPUESTODETRABAJO = nl.IDCONCEPTOSPUESTODETRABAJO


            nlnew.CANTIDADMODIFICADA = nl.CANTIDADMODIFICADA
            nlnew.IMPORTEMODIFICADO = nl.IMPORTEMODIFICADO
            nlnew.TOTALDEDUCCIONESMODIFICADA = nl.TOTALRETRIBUCIONESMODIFICADA
            nlnew.TOTALDEDUCCIONESMODIFICADA = nl.TOTALDEDUCCIONESMODIFICADA
            nlnew.IDTIPOPERSONA = nl.IDTIPOPERSONA
            nlnew.IDPUESTOTRABAJO = nl.IDPUESTOTRABAJO


            nominalineaagrupada.NOMINATRABAJADORLINEADESGLOSE.Add(nlnew)

            nl.TIENEDESGLOSE = True

        Catch ex As Exception
            Throw New Exception(ex.Message, ex)

        End Try
    End Sub

    ''' <summary>
    ''' Records a payment in kind on the header and adds it to the header totals.
    ''' </summary>
    Friend Shared Sub AñadeNominaTrabajadorPagoEspecie(ByVal nc As NOMINATRABAJADORCABECERA, ByVal per As PERSONAS, ByVal Descripcion As String, ByVal Importe As Double, ByVal CotSS As Boolean, ByVal PorRedJorTotal As Double)
        Try
            Dim nl As New NOMINATRABAJADORPAGOESPECIE
            nl.DESCRIPCION = Descripcion
            nl.IMPORTE = Importe
            ' The withholding is the amount times the person's current IRPF retention rate, e.g.
            ' 200 at 15 gives 30.
            nl.CUOTA = Importe * per.SITUACIONACTUALIRPF.TIPODERETENCIONAAPLICAR / 100
            nl.SEGURIDADSOCIAL = CotSS
            nc.TOTALPAGOESPECIE = nc.TOTALPAGOESPECIE + nl.IMPORTE
            ' The social security contribution is scaled up by the total working-day reduction,
            ' e.g. 100 at 0.5 adds 200.
            If CotSS Then nc.TOTALSEGURIDADSOCIALPAGOENESPECIE = nc.TOTALSEGURIDADSOCIALPAGOENESPECIE + CDbl(nl.IMPORTE) / PorRedJorTotal
            nc.NOMINATRABAJADORPAGOESPECIE.Add(nl)

        Catch ex As Exception
            Throw New Exception(ex.Message, ex)

        End Try


    End Sub

End Class
End Namespace
