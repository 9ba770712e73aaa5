' Builds the SILTRA bases document for one employer account and one payroll month as a
' siltra.Bases object tree. The header carries the account, the periods and the settlement type as
' parallel Items and ItemsElementName arrays. It also holds a single LiquidacionMes, whose
' Trabajadores node is filled at the end. For each payslip with at least one period accepted by
' dto.EsAltaRegularMes, per-concept totals are stored on the payslip entity and one Tramo is built
' for each accepted period that has a nonzero global amount. FicheroCRA reads the
' SUMACONCEPTO563IMPORTE and SUMACONCEPTO663IMPORTE fields written here when it handles deputies.
Imports bdParlamento

''' <summary>
''' The SILTRA bases file of ucGenerarFicheroSILTRA.GenerarFicheroDeBasesSILTRA, moved here unchanged so that it
''' runs without WPF: the screen's controls come in as arguments (EsRectificacion: cbEsrectificacion; idTipo: cbTipo, a
''' TIPLIQ enumeration whose VALORALFABETICO1 is the settlement type; FechaControl: deFecha; NumeroLiquidacion:
''' txtNumeroLiquidacion).
''' </summary>
Public Module FicheroBasesSiltra

    ''' <summary>The bases of the payslips tempPersonas of payroll nominas for the employer account cuentaPatronal.</summary>
    Public Function ConstruyeBases(bd As parlamentoEntities, tempPersonas As List(Of NOMINATRABAJADORCABECERA), nominas As NOMINAS, cuentaPatronal As CUENTASCOTIZACIONPATRONAL,
                                   tituloDocumento As String, EsRectificacion As Boolean?, idTipo As Integer, FechaControl As Date, NumeroLiquidacion As Object) As siltra.Bases
        Dim fBases = New siltra.Bases
        fBases.Autorizado = cuentaPatronal.AUTORIZADO
        fBases.ReferenciaExterna = tituloDocumento
        ' If the nullable flag is Nothing, it counts as False here, so the rectification indicator
        ' stays unset and unspecified.
        If EsRectificacion Then
            fBases.IndicadorRectificacion = siltra.IndicadorRectificacion.S
            fBases.IndicadorRectificacionSpecified = True
        End If
        ' The document holds exactly one Liquidacion, the one for this employer account.
        Dim fBasesCCC As New siltra.Liquidacion
        fBases.Liquidacion = New siltra.Liquidacion() {fBasesCCC}
        fBasesCCC.Ccc = New siltra.CtaCot
        ' CODIGO must have at least 11 characters: the first two are the province and the next
        ' nine are the number.
        fBasesCCC.Ccc.Numero = cuentaPatronal.CODIGO.Substring(2, 9)
        fBasesCCC.Ccc.Provincia = cuentaPatronal.CODIGO.Substring(0, 2)
        fBasesCCC.Ccc.Regimen = cuentaPatronal.REGIMEN
        ' obj and tipos are parallel arrays: tipos(i) names which choice element obj(i) is. Both
        ' must grow together and be filled at the same index.
        Dim obj(2) As Object
        Dim PeriodoDesde = New siltra.Periodo
        PeriodoDesde.Anho = nominas.AÑO.ToString
        PeriodoDesde.Mes = ObtieneMesSiltra(nominas.MES)
        ' The settlement type code is VALORALFABETICO1 of enumeration idTipo, and First throws if
        ' idTipo is unknown. This code later decides the control period and the extra L03 data
        ' item.
        Dim Tipo = (From x In bd.ENUMERACIONES Where x.IDENUMERACION = idTipo).First.VALORALFABETICO1
        ' The from and to periods are both the payroll month, so the document covers a single
        ' month.
        Dim PeriodoHasta = New siltra.Periodo
        PeriodoHasta.Anho = nominas.AÑO.ToString
        PeriodoHasta.Mes = ObtieneMesSiltra(nominas.MES)
        obj(0) = PeriodoDesde
        obj(1) = PeriodoHasta
        obj(2) = Tipo
        Dim tipos(2) As siltra.ItemsChoiceType
        tipos(0) = siltra.ItemsChoiceType.PeriodoDesde
        tipos(1) = siltra.ItemsChoiceType.PeriodoHasta
        tipos(2) = siltra.ItemsChoiceType.Tipo

        ' Every type except L00 and L90 also carries a control period, taken only from the
        ' year and month of FechaControl.
        If Tipo <> "L00" And Tipo <> "L90" Then

            ' ReDim Preserve grows both arrays to index 3 together and keeps the first three
            ' entries.
            ReDim Preserve obj(3)
            ReDim Preserve tipos(3)
            Dim PeriodoControl = New siltra.Periodo
            PeriodoControl.Anho = FechaControl.Year
            PeriodoControl.Mes = ObtieneMesSiltra(FechaControl.Month)
            obj(3) = PeriodoControl
            tipos(3) = siltra.ItemsChoiceType.FechaControl
        End If
        ' NumeroLiquidacion is an Object compared with a string, so Nothing behaves like an empty
        ' string and skips this block. When a number is given, it is written at index 4 with
        ' motive 1.
        If NumeroLiquidacion <> "" Then
            ReDim Preserve obj(4)
            ReDim Preserve tipos(4)
            'Se le asigna esta variable cuando el Valor ALfabetico1=="L03"
            'Y se puede cargar con el mismo número que le marcó la TGSS(antes de establecerse el rectificativo.
            Dim rect = New siltra.RectificacionFueraPlazo
            rect.NumeroLiquidacion = NumeroLiquidacion
            rect.MotivoRectificacion = "1"
            obj(4) = rect
            tipos(4) = siltra.ItemsChoiceType.RectificacionFueraPlazo
        End If
        fBasesCCC.ItemsElementName = tipos
        fBasesCCC.Items = obj

        ' Trabajadores is placed in Liq.Items here, but its Trabajador array is only assigned
        ' after the payslip loop.
        Dim Trabajadores As New siltra.Trabajadores()
        Dim Liq = New siltra.LiquidacionMes

        Liq.Items = New Object() {Trabajadores}
        ' MesLiquidativo repeats the payroll month, in the same format as the header periods.
        Liq.MesLiquidativo = New siltra.Periodo
        Liq.MesLiquidativo.Anho = nominas.AÑO.ToString
        Liq.MesLiquidativo.Mes = ObtieneMesSiltra(nominas.MES)
        fBasesCCC.Items1 = New Object() {Liq}

        Dim listaTrabajadoresSiltra As New List(Of siltra.Trabajador)

        ' A payslip with no period accepted by dto.EsAltaRegularMes produces no Trabajador, and
        ' its SUMACONCEPTO fields are not touched.
        For Each p In tempPersonas
            If p.PERIODOSSILTRA.Any(AddressOf dto.EsAltaRegularMes) Then
                ' Every sum runs over the tramos of the accepted periods only. Concept 200 gathers
                ' tramo codes 705 to 713. Each group is summed separately for IMPORTE,
                ' IMPORTEGLOBAL, IMPORTEEMPRESA and IMPORTETRABAJADOR, and a group with no
                ' matching tramo sums to zero.
                p.SUMACONCEPTO200IMPORTE = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "705" Or x.TIPOSTRAMOS.CODIGO = "706" Or x.TIPOSTRAMOS.CODIGO = "707" Or x.TIPOSTRAMOS.CODIGO = "708" Or x.TIPOSTRAMOS.CODIGO = "709" Or x.TIPOSTRAMOS.CODIGO = "710" Or x.TIPOSTRAMOS.CODIGO = "711" Or x.TIPOSTRAMOS.CODIGO = "712" Or x.TIPOSTRAMOS.CODIGO = "713").Sum(Function(x) x.IMPORTE)
                p.SUMACONCEPTO200IMPORTEGLOBAL = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "705" Or x.TIPOSTRAMOS.CODIGO = "706" Or x.TIPOSTRAMOS.CODIGO = "707" Or x.TIPOSTRAMOS.CODIGO = "708" Or x.TIPOSTRAMOS.CODIGO = "709" Or x.TIPOSTRAMOS.CODIGO = "710" Or x.TIPOSTRAMOS.CODIGO = "711" Or x.TIPOSTRAMOS.CODIGO = "712" Or x.TIPOSTRAMOS.CODIGO = "713").Sum(Function(x) x.IMPORTEGLOBAL)
                p.SUMACONCEPTO200IMPORTEEMPRESA = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "705" Or x.TIPOSTRAMOS.CODIGO = "706" Or x.TIPOSTRAMOS.CODIGO = "707" Or x.TIPOSTRAMOS.CODIGO = "708" Or x.TIPOSTRAMOS.CODIGO = "709" Or x.TIPOSTRAMOS.CODIGO = "710" Or x.TIPOSTRAMOS.CODIGO = "711" Or x.TIPOSTRAMOS.CODIGO = "712" Or x.TIPOSTRAMOS.CODIGO = "713").Sum(Function(x) x.IMPORTEEMPRESA)
                p.SUMACONCEPTO200IMPORTETRABAJADOR = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "705" Or x.TIPOSTRAMOS.CODIGO = "706" Or x.TIPOSTRAMOS.CODIGO = "707" Or x.TIPOSTRAMOS.CODIGO = "708" Or x.TIPOSTRAMOS.CODIGO = "709" Or x.TIPOSTRAMOS.CODIGO = "710" Or x.TIPOSTRAMOS.CODIGO = "711" Or x.TIPOSTRAMOS.CODIGO = "712" Or x.TIPOSTRAMOS.CODIGO = "713").Sum(Function(x) x.IMPORTETRABAJADOR)

                ' Concepts 500, 509, 551 and 598 each match a single tramo code. Concepts 509 and
                ' 551 skip some of the four amounts.
                p.SUMACONCEPTO500IMPORTE = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "500").Sum(Function(x) x.IMPORTE)
                p.SUMACONCEPTO500IMPORTEGLOBAL = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "500").Sum(Function(x) x.IMPORTEGLOBAL)
                p.SUMACONCEPTO500IMPORTEEMPRESA = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "500").Sum(Function(x) x.IMPORTEEMPRESA)
                p.SUMACONCEPTO500IMPORTETRABAJADOR = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "500").Sum(Function(x) x.IMPORTETRABAJADOR)

                p.SUMACONCEPTO509IMPORTEGLOBAL = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "509").Sum(Function(x) x.IMPORTEGLOBAL)
                p.SUMACONCEPTO509IMPORTE = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "509").Sum(Function(x) x.IMPORTE)
                p.SUMACONCEPTO509IMPORTEEMPRESA = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "509").Sum(Function(x) x.IMPORTEEMPRESA)
                p.SUMACONCEPTO509IMPORTETRABAJADOR = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "509").Sum(Function(x) x.IMPORTETRABAJADOR)

                p.SUMACONCEPTO551IMPORTEGLOBAL = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "551").Sum(Function(x) x.IMPORTEGLOBAL)
                p.SUMACONCEPTO551IMPORTEEMPRESA = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "551").Sum(Function(x) x.IMPORTEEMPRESA)
                p.SUMACONCEPTO551IMPORTETRABAJADOR = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "551").Sum(Function(x) x.IMPORTETRABAJADOR)

                ' For 563, only the company amount is kept, and it is stored in the IMPORTE field.
                ' FicheroCRA subtracts it, together with 663, from a deputy's base.
                p.SUMACONCEPTO563IMPORTE = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "563").Sum(Function(x) x.IMPORTEEMPRESA)
                p.SUMACONCEPTO598IMPORTEGLOBAL = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "598").Sum(Function(x) x.IMPORTEGLOBAL)
                p.SUMACONCEPTO598IMPORTEEMPRESA = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "598").Sum(Function(x) x.IMPORTEEMPRESA)
                p.SUMACONCEPTO598IMPORTETRABAJADOR = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "598").Sum(Function(x) x.IMPORTETRABAJADOR)

                ' Concept 601 also takes code 603, and concept 611 below also takes code 613.
                p.SUMACONCEPTO601IMPORTEGLOBAL = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "601" Or x.TIPOSTRAMOS.CODIGO = "603").Sum(Function(x) x.IMPORTEGLOBAL)
                p.SUMACONCEPTO601IMPORTE = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "601" Or x.TIPOSTRAMOS.CODIGO = "603").Sum(Function(x) x.IMPORTE)
                p.SUMACONCEPTO601IMPORTEEMPRESA = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "601" Or x.TIPOSTRAMOS.CODIGO = "603").Sum(Function(x) x.IMPORTEEMPRESA)
                p.SUMACONCEPTO601IMPORTETRABAJADOR = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "601" Or x.TIPOSTRAMOS.CODIGO = "603").Sum(Function(x) x.IMPORTETRABAJADOR)

                p.SUMACONCEPTO611IMPORTEGLOBAL = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "611" Or x.TIPOSTRAMOS.CODIGO = "613").Sum(Function(x) x.IMPORTEGLOBAL)
                p.SUMACONCEPTO611IMPORTE = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "611" Or x.TIPOSTRAMOS.CODIGO = "613").Sum(Function(x) x.IMPORTE)
                p.SUMACONCEPTO611IMPORTEEMPRESA = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "611" Or x.TIPOSTRAMOS.CODIGO = "613").Sum(Function(x) x.IMPORTEEMPRESA)
                p.SUMACONCEPTO611IMPORTETRABAJADOR = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "611" Or x.TIPOSTRAMOS.CODIGO = "613").Sum(Function(x) x.IMPORTETRABAJADOR)

                ' Like 563, concept 663 keeps only the company amount, stored in its IMPORTE
                ' field.
                p.SUMACONCEPTO663IMPORTE = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "663").Sum(Function(x) x.IMPORTEEMPRESA)

                p.SUMACONCEPTO698IMPORTEGLOBAL = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "698").Sum(Function(x) x.IMPORTEGLOBAL)
                p.SUMACONCEPTO698IMPORTEEMPRESA = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "698").Sum(Function(x) x.IMPORTEEMPRESA)
                p.SUMACONCEPTO698IMPORTETRABAJADOR = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "698").Sum(Function(x) x.IMPORTETRABAJADOR)

                ' The 700 group sums codes 701 to 703 for the global, company and worker amounts,
                ' but its IMPORTE sums code 703 alone.
                p.SUMACONCEPTO700IMPORTEGLOBAL = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "701" Or x.TIPOSTRAMOS.CODIGO = "702" Or x.TIPOSTRAMOS.CODIGO = "703").Sum(Function(x) x.IMPORTEGLOBAL)
                p.SUMACONCEPTO700IMPORTE = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "703").Sum(Function(x) x.IMPORTE)
                p.SUMACONCEPTO700IMPORTEEMPRESA = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "701" Or x.TIPOSTRAMOS.CODIGO = "702" Or x.TIPOSTRAMOS.CODIGO = "703").Sum(Function(x) x.IMPORTEEMPRESA)
                p.SUMACONCEPTO700IMPORTETRABAJADOR = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "701" Or x.TIPOSTRAMOS.CODIGO = "702" Or x.TIPOSTRAMOS.CODIGO = "703").Sum(Function(x) x.IMPORTETRABAJADOR)

                ' Concepts 798 and 998 each match their own code, for the global, company and
                ' worker amounts.
                p.SUMACONCEPTO798IMPORTEGLOBAL = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "798").Sum(Function(x) x.IMPORTEGLOBAL)
                p.SUMACONCEPTO798IMPORTEEMPRESA = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "798").Sum(Function(x) x.IMPORTEEMPRESA)
                p.SUMACONCEPTO798IMPORTETRABAJADOR = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "798").Sum(Function(x) x.IMPORTETRABAJADOR)

                p.SUMACONCEPTO998IMPORTEGLOBAL = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "998").Sum(Function(x) x.IMPORTEGLOBAL)
                p.SUMACONCEPTO998IMPORTEEMPRESA = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "998").Sum(Function(x) x.IMPORTEEMPRESA)
                p.SUMACONCEPTO998IMPORTETRABAJADOR = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "998").Sum(Function(x) x.IMPORTETRABAJADOR)

                Dim trabajadorSiltra As New siltra.Trabajador
                ' The worker is identified by the affiliation number NUMEROAFILIACIONMUTUA.
                trabajadorSiltra.Naf = p.PERSONAS.NUMEROAFILIACIONMUTUA
                Dim tramosPersona As New List(Of siltra.Tramos)
                Dim ts = New siltra.Tramos
                Dim tramo As New List(Of siltra.Tramo)

                ' Tramos are produced in start-date order, at most one per accepted period.
                ' FECHAINICIO and FECHAFIN must both have values, or .Value throws.
                For Each pe In p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).OrderBy(Function(x) x.FECHAINICIO)
                    ' Convert.ToBoolean of the amount is True for any nonzero value, so a period
                    ' whose global amounts are all zero yields no Tramo.
                    If pe.TRAMOSSILTRA.Any(Function(x) Convert.ToBoolean(x.IMPORTEGLOBAL)) Then
                        Dim unTramo = New siltra.Tramo
                        unTramo.FechaDesde = New siltra.Fecha
                        ' Day numbers are padded to two digits, so 5 becomes 05. Months go through
                        ' ObtieneMesSiltra and years are written in full.
                        unTramo.FechaDesde.Dia = pe.FECHAINICIO.Value.Day.ToString.PadLeft(2, "0")
                        unTramo.FechaDesde.Mes = ObtieneMesSiltra(pe.FECHAINICIO.Value.Month)
                        unTramo.FechaDesde.Anho = pe.FECHAINICIO.Value.Year.ToString


                        unTramo.FechaHasta = New siltra.Fecha
                        unTramo.FechaHasta.Dia = pe.FECHAFIN.Value.Day.ToString.PadLeft(2, "0")
                        unTramo.FechaHasta.Mes = ObtieneMesSiltra(pe.FECHAFIN.Value.Month)
                        unTramo.FechaHasta.Anho = pe.FECHAFIN.Value.Year.ToString

                        Dim lstDatos = New List(Of siltra.Dato)
                        'Necesario para la Creación de la Cotización por Bonificación de Tarifa Plana.
                        'AL no haber recuperado convenientemente los datos se fuerza a que sea especial
                        If Tipo = "L03" Then
                            ' The L03 data item is added before any per-tramo data, so it comes
                            ' first in the tramo's list.
                            Dim datoEsp = New siltra.Dato
                            datoEsp.TipoDato = siltra.TipoDato.I
                            datoEsp.Codigo = "54"
                            datoEsp.Valor = "5"
                            lstDatos.Add(datoEsp)
                        End If
                        For Each c In pe.TRAMOSSILTRA.ToList
                            ' This lookup runs once per tramo. If an enumeration exists whose
                            ' CODIGO is SILTRA611. followed by the period's account code, code 601
                            ' is reported as 611 for that account.
                            Dim InCubChoqueTotal As Boolean = (From x In bd.ENUMERACIONES Where x.CODIGO = "SILTRA611." + c.PERIODOSSILTRA.CUENTASCOTIZACIONPATRONAL.CODIGO).Any
                            ' Only tramo types that are asked of the user, and that have a nonzero
                            ' amount or company amount, become data items.
                            If c.TIPOSTRAMOS.SOLICITADOALUSUARIO = True And (c.IMPORTE <> 0 Or c.IMPORTEEMPRESA <> 0) Then
                                Dim d = New siltra.Dato
                                d.Codigo = c.TIPOSTRAMOS.CODIGO
                                If c.TIPOSTRAMOS.CODIGO = "601" And InCubChoqueTotal Then
                                    d.Codigo = "611"
                                End If
                                ' Amounts are sent in cents, so an IMPORTE of 123.45 gives 12345.
                                d.Valor = Convert.ToDouble(c.IMPORTE) * 100
                                ' The data type comes from TIPOFICHEROXML. Type H sends the
                                ' integer part of IMPORTE instead of cents, so 7.9 gives 7. Any
                                ' other description leaves TipoDato at its default.
                                Select Case c.TIPOSTRAMOS.TIPOFICHEROXML.DESCRIPCION
                                    Case "C"
                                        d.TipoDato = siltra.TipoDato.C
                                    Case "H"
                                        d.TipoDato = siltra.TipoDato.H
                                        d.Valor = Int(c.IMPORTE).ToString
                                    Case "I"
                                        d.TipoDato = siltra.TipoDato.I
                                End Select


                                ' This runs after the type switch, so for these tramo types the
                                ' company amount in cents always wins, even over the H rule.
                                If c.TIPOSTRAMOS.SEMANDAIMPORTEEMPRESA Then
                                    d.Valor = Convert.ToDouble(c.IMPORTEEMPRESA) * 100
                                End If
                                lstDatos.Add(d)
                            End If
                        Next

                        ' A Tramo whose tramos produced no data still gets a DatosTramo, with an
                        ' empty array.
                        Dim datos = New siltra.DatosTramo
                        datos.Dato = lstDatos.ToArray
                        unTramo.Item = datos

                        tramo.Add(unTramo)
                    End If
                Next
                ' A worker whose accepted periods all had zero global amounts is still added, with
                ' an empty Tramos array.
                trabajadorSiltra.Tramos = tramo.ToArray
                listaTrabajadoresSiltra.Add(trabajadorSiltra)
            End If
        Next
        ' Assigned once every payslip has been handled, which completes the tree that is returned.
        Trabajadores.Trabajador = listaTrabajadoresSiltra.ToArray
        Return fBases
    End Function

End Module
