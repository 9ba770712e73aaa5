' Builds Model 190 records for one year from the audited accruals in DEVENGOS and hands them to
' Utilidades.GeneraFichero, which writes them to ruta. Accruals are grouped by recipient NIF. For
' each recipient the function reads family data from the latest IRPF history of the matching
' PERSONAS row and the sickness and accident amounts from that person's SILTRA periods. It then
' emits one perceptor record for each of the keys A, F, G, K and L that the recipient has. Running
' counts and totals from those records fill the declarant record and the ByRef outputs. Records
' are sorted by name and key before writing.
Imports bdParlamento
Imports System.Linq
Imports norbeno
Imports norbeno.Modelo190
Imports System.Windows.Forms
Imports DevExpress.Xpf.Core
Imports norbeno.tsFechas

''' <summary>
''' The logic of ucGeneracion190.Genera190, moved here unchanged so that it runs without WPF: the Model 190 records of the
''' audited accruals (DEVENGOS) of the year, written to ruta; Situacion names the recipient being processed (for the error
''' message); ConOut/PercOut/RetenOut give the number of records and the totals for the screen's message.
''' </summary>
Public Module Modelo190Parlamento

    ''' <summary>
    ''' Returns the same DatosModelo190 object it passes to the file writer. Situacion is
    ''' overwritten for each recipient before any work on it, so if an exception escapes it names
    ''' the recipient being processed. ConOut, PercOut and RetenOut are assigned only after the file
    ''' has been written, so on any exception they keep the caller's values. PERCEPTORES rows may
    ''' get CODIGOPROVINCIA filled in memory, but nothing here saves the context.
    ''' </summary>
    Public Function GeneraFichero190(bd As bdParlamento.parlamentoEntities, Año190 As Integer, ruta As String, ByRef Situacion As String,
                                     ByRef ConOut As Integer, ByRef PercOut As Double, ByRef RetenOut As Double) As norbeno.Modelo190.DatosModelo190
        ' The declarant record is attached before its fields are filled; DatosModelo190 holds the
        ' same object, so the assignments made after the loop still reach the file.
        Dim DatosModelo190 As New norbeno.Modelo190.DatosModelo190
        Dim RegistroDeclarante As New norbeno.Modelo190.RegistroDeclarante
        Dim ListadoRegistroPerceptor As New List(Of norbeno.Modelo190.RegistroPerceptor)
        DatosModelo190.Declarante = RegistroDeclarante
        ' Set before the loop because every perceptor record copies
        ' RegistroDeclarante.NifDeclarante. The same value is assigned again when the declarant
        ' record is completed.
        RegistroDeclarante.NifDeclarante = "S0000000A"
        'Devengos
        Dim TipoNominaDevengos As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPONOM.S").IDENUMERACION
        'Parlamentarios
        Dim TipoNominaParlamentarios As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPONOM.C").IDENUMERACION
        ' Each enumeration id is resolved by its CODIGO with First, which throws
        ' InvalidOperationException if the code is missing. This id and the two payroll type ids
        ' restrict the payrolls whose Social Security totals become deductible expenses.
        Dim SituacionAcumulada As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "SITNOM.ACUMULADA").IDENUMERACION

        ' Only accruals of the year that have an audit date (FECHAFISCALIZACION) are grouped,
        ' keyed by recipient NIF. Only the key is used later; each recipient's rows are queried
        ' again, and the output list is re-sorted at the end.
        Dim GruposPerceptor = (From x As DEVENGOS In bd.DEVENGOS
                               Where x.FECHA.Year = Año190 And
                               x.FECHAFISCALIZACION <> Nothing
                               Order By x.PERCEPTORES.APELLIDOSNOMBREDENOMINACION).GroupBy(Function(x) x.PERCEPTORES.NIFPERCEPTOR).ToList

        ' Con counts only the perceptor records actually added to the list, and the declarant
        ' record reports it as the number of perceptions.
        Dim Con As Integer = 0
        ' Both totals add the reported amounts after the incapacity amounts have been moved out of
        ' the key A fields, so they match the sum of the amount fields of all emitted records.
        Dim TotalPercInExc As Double = 0.0
        Dim TotalReten As Double = 0.0

        ' These ids pick the accrual keys. Each key found for a recipient yields at most one
        ' record of that key.
        Dim ClaveA As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CLAVDEV.A").IDENUMERACION
        Dim ClaveF As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CLAVDEV.F").IDENUMERACION
        Dim ClaveG As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CLAVDEV.G").IDENUMERACION
        Dim ClaveK As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CLAVDEV.K").IDENUMERACION
        Dim ClaveL As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CLAVDEV.L").IDENUMERACION

        ' One pass per distinct recipient NIF. A recipient can add up to five records: A, F, G, K
        ' and L.
        For Each G In GruposPerceptor
            ' Name, province and the DEVENGOS navigation used for keys F, G, K and L come from the
            ' first PERCEPTORES row with this NIF.
            Dim Perceptor = bd.PERCEPTORES.First(Function(x) x.NIFPERCEPTOR = G.Key)
            ' Assigned first so that an exception anywhere below leaves this recipient's name in
            ' the caller's variable.
            Situacion = Perceptor.APELLIDOSNOMBREDENOMINACION

            ' Materialised with the same year and audit filter as the grouping. The key sums below
            ' run in memory on this list.
            Dim DevengosPerceptor = (From x As DEVENGOS In bd.DEVENGOS
                                     Where x.PERCEPTORES.NIFPERCEPTOR = G.Key And
                                     x.FECHA.Year = Año190 And
                                     x.FECHAFISCALIZACION <> Nothing).ToList

            ' Progress text with the year and the recipient name, sent once per recipient.
            Avisos.Estado("Generando Fichero 190 Año " & Año190.ToString & " ... " &
                                    Perceptor.APELLIDOSNOMBREDENOMINACION)

            ' Checked against the database without the audit-date condition. It needs a key A row
            ' with either PERCEPCIONESINTEGRAS set or a nonzero VALORACION. The amounts of the
            ' record come only from audited rows, so a record can be emitted with zero amounts.
            Dim ExisteClaveA As Boolean = bd.DEVENGOS.Any(Function(x) x.PERCEPTORES.NIFPERCEPTOR = G.Key And
                                                              x.IDCLAVE = ClaveA And
                                                              x.FECHA.Year = Año190 And
                                                              (x.PERCEPCIONESINTEGRAS <> Nothing Or x.VALORACION.Value <> 0))
            ' Key A money base and withholdings. They start as audited key A sums and are later
            ' reduced by the incapacity amounts.
            Dim BaseReducible1 As Double = 0.0
            Dim Retenciones1 As Double = 0.0

            ' True when any row of the year, of any key and audited or not, has a nonzero in-kind
            ' valuation. It only gates the in-kind sums below.
            Dim ExisteEspecie As Boolean = bd.DEVENGOS.Any(Function(x) x.PERCEPTORES.NIFPERCEPTOR = G.Key And
                                                               x.VALORACION <> 0 And
                                                               x.FECHA.Year = Año190)
            ' In-kind valuation and payments on account, summed over audited rows of any key. Both
            ' are reported only in the key A record.
            Dim BaseEspecie As Double = 0.0
            Dim IngresosCuentaEspecie As Double = 0.0

            ' Presence flags for keys F, G, K and L ignore the audit date. Their amounts come from
            ' audited rows only.
            Dim ExisteClaveF As Boolean = bd.DEVENGOS.Any(Function(x) x.PERCEPTORES.NIFPERCEPTOR = G.Key And
                                                              x.IDCLAVE = ClaveF And
                                                              x.FECHA.Year = Año190)
            ' Base and withholdings for key F. They feed both the record fields and the running
            ' totals.
            Dim BaseClaveF As Double = 0.0
            Dim RetencionesClaveF As Double = 0.0

            Dim ExisteClaveG As Boolean = bd.DEVENGOS.Any(Function(x) x.PERCEPTORES.NIFPERCEPTOR = G.Key And
                                                              x.IDCLAVE = ClaveG And
                                                              x.FECHA.Year = Año190)
            ' Base and withholdings for key G, used like those of key F.
            Dim BaseClaveG As Double = 0.0
            Dim RetencionesClaveG As Double = 0.0

            Dim ExisteClaveK As Boolean = bd.DEVENGOS.Any(Function(x) x.PERCEPTORES.NIFPERCEPTOR = G.Key And
                                                              x.IDCLAVE = ClaveK And
                                                              x.FECHA.Year = Año190)
            ' Base and withholdings for key K, used like those of key F.
            Dim BaseClaveK As Double = 0.0
            Dim RetencionesClaveK As Double = 0.0

            Dim ExisteClaveL As Boolean = bd.DEVENGOS.Any(Function(x) x.PERCEPTORES.NIFPERCEPTOR = G.Key And
                                                              x.IDCLAVE = ClaveL And
                                                              x.FECHA.Year = Año190)
            ' Base and withholdings for key L. The withholdings are set to zero before use.
            Dim BaseClaveL As Double = 0.0
            Dim RetencionesClaveL As Double = 0.0

            ' Family data, deductible expenses and SILTRA adjustments are computed only when the
            ' recipient's NIF matches a PERSONAS row. Otherwise the defaults declared below are
            ' written.
            Dim ExistePersona As Boolean = bd.PERSONAS.Any(Function(x) x.NIF = G.Key)

            ' Looked up again for each recipient. It uses the same code as TipoNominaDevengos and
            ' restricts SILTRA periods to payrolls of that type.
            Dim TipoNominaS As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPONOM.S").IDENUMERACION
            ' The three period types ENF, ENF-PD and ACC select the incapacity periods and choose
            ' the calculation branch further down.
            Dim TipoTramoEnf As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPERTRAM.ENF").IDENUMERACION
            Dim TipoTramoEnfPD As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPERTRAM.ENF-PD").IDENUMERACION
            ' Tramo types 563 and 663 select the SILTRA tramo line whose company amount is used in
            ' the ENF-PD and ACC branches.
            Dim TipoTramo563 As Integer = bd.TIPOSTRAMOS.First(Function(x) x.CODIGO = "563").IDTIPOTRAMOS
            Dim TipoTramo663 As Integer = bd.TIPOSTRAMOS.First(Function(x) x.CODIGO = "663").IDTIPOTRAMOS
            Dim TipoTramoAcc As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPERTRAM.ACC").IDENUMERACION

            ' Accumulators for amounts paid during incapacity periods, money and in kind. They are
            ' reported in their own fields and subtracted from the key A money base and from the
            ' in-kind base.
            Dim BasePercepcionReconocida As Double = 0.0
            Dim RetencionesPercepcionReconocida As Double = 0.0
            Dim BasePercepcionEspReconocida As Double = 0.0
            Dim RetencionesPercepcionEspReconocida As Double = 0.0

            ' Defaults written when there is no PERSONAS row or no IRPF history up to the year:
            ' birth year 0, family situation 3, empty spouse NIF, disability "0" and zero amounts.
            Dim AñoNacimientoPerceptor As Integer = 0
            Dim SituacionFamiliar As Integer = 3
            Dim NifConyuge As String = ""
            Dim Discapacidad As String = "0"
            Dim GastosDeducibles As Double = 0.0
            Dim PensionCompensatoria As Double = 0.0
            Dim AnualidadAlimentos As Double = 0.0

            ' Descendant counters. Each plain counter has an "Enteros" twin that counts only
            ' children flagged ENTEROIRPF.
            Dim NumeroDescendientes As Integer = 0
            Dim NumeroHijosMenores3 As Integer = 0
            Dim NumeroHijosMenores3Enteros As Integer = 0
            Dim NumeroHijos As Integer = 0
            Dim NumeroHijosEnteros As Integer = 0
            ' One digit each for the first three qualifying children: 0 when there is no such
            ' child, 1 when ENTEROIRPF is set, 2 otherwise.
            Dim CasoEspecial1 As Integer = 0
            Dim CasoEspecial2 As Integer = 0
            Dim CasoEspecial3 As Integer = 0
            Dim NumeroHijosRestantes As Integer = 0
            Dim NumeroHijosRestantesEnteros As Integer = 0
            Dim NumeroHijosDisca33 As Integer = 0
            Dim NumeroHijosDisca33Enteros As Integer = 0
            Dim NumeroHijosDiscaMovilidad As Integer = 0
            Dim NumeroHijosDiscaMovilidadEnteros As Integer = 0
            Dim NumeroHijosDisca65 As Integer = 0
            Dim NumeroHijosDisca65Enteros As Integer = 0

            ' Ascendant counters. Each "Convivencia" twin counts only ascendants with CONVIVENCIA
            ' = 1.
            Dim NumeroAscendientesTotal As Integer = 0
            Dim NumeroAscendientes65 As Integer = 0
            Dim NumeroAscendientes75 As Integer = 0
            Dim NumeroAscendientes65Convivencia As Integer = 0
            Dim NumeroAscendientes75Convivencia As Integer = 0
            Dim NumeroAscendientesDisca33 As Integer = 0
            Dim NumeroAscendientesDisca65 As Integer = 0
            Dim NumeroAscendientesDisca33Convivencia As Integer = 0
            Dim NumeroAscendientesDisca65Convivencia As Integer = 0
            Dim NumeroAscendientesMovilidad As Integer = 0
            Dim NumeroAscendientesMovilidadConvivencia As Integer = 0

            ' Set only from a history entry of exactly the declared year. It leads to
            ' ComuPresVivHab = "1".
            Dim ComunidadPresentVivienHab As Boolean = False

            ' Assigned only inside the ExistePersona branch, and used only there.
            Dim Persona As PERSONAS

            If ExistePersona Then
                Persona = bd.PERSONAS.First(Function(x) x.NIF = G.Key)
                ' Fallback for a missing province: the first two characters of the municipality
                ' code. Substring(0, 2) throws if the text is shorter than two characters.
                If Perceptor.CODIGOPROVINCIA Is Nothing And Persona.CODIGOMUNICIPIO IsNot Nothing Then
                    Perceptor.CODIGOPROVINCIA = Persona.CODIGOMUNICIPIO.ToString.Substring(0, 2)
                End If
                ' Used only when the municipality did not supply a province. The first two
                ' characters of the postal code are taken, so a postal code 28001 gives "28".
                If Perceptor.CODIGOPROVINCIA Is Nothing And Persona.CODIGOPOSTAL IsNot Nothing Then
                    Perceptor.CODIGOPROVINCIA = Persona.CODIGOPOSTAL.ToString.Substring(0, 2)
                End If
                ' FECHANACIMIENTO.Value throws if the person has no birth date.
                AñoNacimientoPerceptor = Persona.FECHANACIMIENTO.Value.Year

                'Supongo que si no hay histórico es soltero' en consecuencia no hay hijos ni ascendientes ni discapacidades
                If Persona.HISTORICOIRPF.Any(Function(x) x.FECHACALCULO.HasValue AndAlso x.FECHACALCULO.Value.Year <= Año190) Then
                    ' The latest history entry whose calculation year is not after the declared
                    ' year. Entries are ordered by full date and the last one is taken. With
                    ' entries from the year before and from the year itself, the later entry of
                    ' the year wins.
                    Dim Historico = Persona.HISTORICOIRPF.Where(Function(x) x.FECHACALCULO.HasValue AndAlso x.FECHACALCULO.Value.Year <= Año190).OrderBy(Function(x) x.FECHACALCULO).Last
                    ' Looks at every entry of the declared year, not only the one chosen above.
                    ComunidadPresentVivienHab = Persona.HISTORICOIRPF.Any(Function(x) x.FECHACALCULO.HasValue AndAlso x.FECHACALCULO.Value.Year = Año190 AndAlso x.PAGOSADQUISICIONVIVIENDAHABITUAL)

                    Dim SitFamiliar As Integer? = Historico.IDSITUACIONFAMILIAR
                    If SitFamiliar IsNot Nothing Then
                        ' The family situation is the eighth character (index 7) of the
                        ' enumeration CODIGO, parsed as an integer. A code whose eighth character
                        ' is 2 gives 2.
                        SituacionFamiliar = Integer.Parse(bd.ENUMERACIONES.First(Function(x) x.IDENUMERACION = SitFamiliar).CODIGO.Substring(7, 1))
                    Else
                        SituacionFamiliar = "3"
                    End If

                    If Historico.PORCENTAJEDEDISCAPACIDAD IsNot Nothing Then
                        ' The disability enumeration's VALORNUMERICO1 chooses the code. Value 1
                        ' gives "1", or "2" when the history also records a need for third-party
                        ' help or reduced mobility. Value 2 gives "3". Any other value leaves "0".
                        Dim Porcentaje As String = bd.ENUMERACIONES.First(Function(x) x.IDENUMERACION = Historico.PORCENTAJEDEDISCAPACIDAD).VALORNUMERICO1.ToString
                        Select Case Porcentaje
                            Case 1
                                Discapacidad = "1"
                                If Historico.NECEAYUDATERCPERSOMOVILRED Then
                                    Discapacidad = "2"
                                End If
                            Case 2
                                Discapacidad = "3"
                        End Select
                    Else
                        Discapacidad = "0"
                    End If
                    ' A null spouse NIF keeps the empty default.
                    If Historico.NIFCONYUGE IsNot Nothing Then
                        NifConyuge = Historico.NIFCONYUGE
                    End If
                    PensionCompensatoria = Historico.PENSIONCOMPENSATORIAAFAVORDELCONYUGE
                    AnualidadAlimentos = Convert.ToDouble(Historico.ANUALPORALIFAVORHIJOS)

                    ' Rango is the 1-based position of the child among the children counted so
                    ' far, in list order. Positions 1 to 3 fill the CasoEspecial digits, and
                    ' position 4 onward goes to NumeroHijosRestantes.
                    Dim Rango As Integer = 1
                    ' Only children born in or before the declared year are considered.
                    Dim Hijos As List(Of HIJOSHISTORICOIRPF) = Historico.HIJOSHISTORICOIRPF.ToList.Where(Function(x) x.FECHANACIMIENTO.HasValue AndAlso x.FECHANACIMIENTO.Value.Year <= Año190).ToList
                    For Each H In Hijos
                        ' Age is the difference of calendar years, not the exact age. A child born
                        ' three years before the declared year has Edad 3 whatever the birthday.
                        Dim Edad As Integer = Año190 - H.FECHANACIMIENTO.Value.Year
                        ' AndAlso keeps DICAPACIDAD from being read when there is no disability
                        ' id. The child qualifies when younger than 25, or at any age when the
                        ' disability's VALORNUMERICO1 is above 0.
                        Dim DCald As Boolean? = H.IDDISCAPACIDAD IsNot Nothing AndAlso H.DICAPACIDAD.VALORNUMERICO1 > 0
                        Dim ComprobarEdad As Boolean? = If(Edad < 25, True, DCald)

                        If ComprobarEdad Then
                            Dim Año As Integer = H.FECHANACIMIENTO.Value.Year

                            If Año > 0 Then
                                Dim Porcentaje1 As Integer = 0

                                If H.IDDISCAPACIDAD IsNot Nothing Then
                                    ' Same scale as the parent's disability: 1 and 2 are the
                                    ' values tested below, and 0 means no disability.
                                    Porcentaje1 = Convert.ToInt32(bd.ENUMERACIONES.Where(Function(x) x.IDENUMERACION = H.IDDISCAPACIDAD).First.VALORNUMERICO1.Value)
                                End If
                                ' AndAlso binds tighter than Or, so the test reads: Edad < 3, or
                                ' an adoption year within the last three years. A child adopted at
                                ' age 10 two years before the declared year counts as under 3.
                                ' Under-3 children are not counted in NumeroHijos.
                                If Edad < 3 Or H.FECHAADOPCION IsNot Nothing AndAlso H.FECHAADOPCION.Value.Year > Año190 - 3 Then
                                    NumeroHijosMenores3 += 1
                                    If H.ENTEROIRPF Then
                                        NumeroHijosMenores3Enteros += 1
                                    End If
                                Else
                                    ' And binds tighter than Or, so this counts children aged 3 to
                                    ' 24, or aged 25 and over with a disability.
                                    If Edad >= 3 And Edad < 25 Or Edad >= 25 And Porcentaje1 > 0 Then
                                        NumeroHijos += 1
                                        If H.ENTEROIRPF Then
                                            NumeroHijosEnteros += 1
                                        End If

                                        If Rango = 1 Then
                                            If H.ENTEROIRPF Then
                                                CasoEspecial1 = 1
                                            Else
                                                CasoEspecial1 = 2
                                            End If
                                        End If
                                    End If
                                End If

                                ' Sets the CasoEspecial digit for the child's position: 1 when
                                ' ENTEROIRPF is set, 2 otherwise. Because only Rango is tested,
                                ' under-3 children also take a position.
                                If Rango = 1 Then
                                    If H.ENTEROIRPF Then
                                        CasoEspecial1 = 1
                                    Else
                                        CasoEspecial1 = 2
                                    End If
                                End If

                                If Rango = 2 Then
                                    If H.ENTEROIRPF Then
                                        CasoEspecial2 = 1
                                    Else
                                        CasoEspecial2 = 2
                                    End If
                                End If

                                If Rango = 3 Then
                                    If H.ENTEROIRPF Then
                                        CasoEspecial3 = 1
                                    Else
                                        CasoEspecial3 = 2
                                    End If
                                End If

                                ' From the fourth qualifying child on, the child is counted here
                                ' instead of in a CasoEspecial digit.
                                If Rango > 3 Then
                                    NumeroHijosRestantes += 1
                                    If H.ENTEROIRPF Then
                                        NumeroHijosRestantesEnteros += 1
                                    End If
                                End If

                                ' Disability counters do not depend on age. A child with value 1
                                ' and reduced mobility is counted both here and in the mobility
                                ' counter.
                                If Porcentaje1 = 1 Then
                                    NumeroHijosDisca33 += 1
                                    If H.ENTEROIRPF Then
                                        NumeroHijosDisca33Enteros += 1
                                    End If
                                End If
                                ' The mobility counter needs reduced mobility together with
                                ' disability value 1.
                                If H.MOVILIDADREDUCIDA = True And Porcentaje1 = 1 Then
                                    NumeroHijosDiscaMovilidad += 1
                                    If H.ENTEROIRPF Then
                                        NumeroHijosDiscaMovilidadEnteros += 1
                                    End If
                                End If
                                ' Disability value 2 is counted apart from value 1.
                                If Porcentaje1 = 2 Then
                                    NumeroHijosDisca65 += 1
                                    If H.ENTEROIRPF Then
                                        NumeroHijosDisca65Enteros += 1
                                    End If
                                End If

                                ' Every qualifying child advances the position, whichever age
                                ' counter it went to.
                                NumeroDescendientes += 1
                                Rango += 1
                            End If
                        End If
                    Next

                    Dim AscendientesEnteros As Integer = 0
                    ' Every ascendant of the chosen history entry is examined, with no date
                    ' filter.
                    Dim Ascendientes = Historico.ASCENDIENTESHISTORICOIRPF.ToList
                    For Each A In Ascendientes
                        Dim PorASC As Integer = 0
                        If A.IDDISCAPACIDAD IsNot Nothing Then
                            PorASC = Convert.ToInt32(bd.ENUMERACIONES.Where(Function(x) x.IDENUMERACION = A.IDDISCAPACIDAD).First.VALORNUMERICO1.Value)
                        End If

                        ' FECHANACIMIENTO.Value throws if an ascendant has no birth date. Age is a
                        ' calendar-year difference, as for children.
                        Dim Edad As Integer = Año190 - A.FECHANACIMIENTO.Value.Year
                        Dim Año As Integer = A.FECHANACIMIENTO.Value.Year
                        If Año > 0 Then
                            ' Over 74 counts only in the 75 counters.
                            If Edad > 74 Then
                                NumeroAscendientes75 += 1
                                If A.CONVIVENCIA = 1 Then
                                    NumeroAscendientes75Convivencia += 1
                                End If
                            Else
                                ' And binds tighter than Or, so this counts ages 65 to 74, or 64
                                ' and under without a disability. An ascendant aged 60 without a
                                ' disability is counted here, and one aged 60 with a disability is
                                ' not.
                                If Edad <= 74 And Edad > 64 Or Edad <= 64 And PorASC = 0 Then
                                    NumeroAscendientes65 += 1
                                    If A.CONVIVENCIA = 1 Then
                                        NumeroAscendientes65Convivencia += 1
                                    End If
                                End If
                            End If
                            ' Disability counters for ascendants do not depend on age, so an
                            ' ascendant over 74 with value 1 is counted in both groups.
                            If PorASC = 1 Then
                                NumeroAscendientesDisca33 += 1
                                If A.CONVIVENCIA = 1 Then
                                    NumeroAscendientesDisca33Convivencia += 1
                                End If
                            End If

                            ' Reduced mobility is counted whatever the disability value.
                            If A.MOVILIDADREDUCIDA = True Then
                                NumeroAscendientesMovilidad += 1
                                If A.CONVIVENCIA = 1 Then
                                    NumeroAscendientesMovilidadConvivencia += 1
                                End If
                            End If
                            If PorASC = 2 Then
                                NumeroAscendientesDisca65 += 1
                                If A.CONVIVENCIA = 1 Then
                                    NumeroAscendientesDisca65Convivencia += 1
                                End If
                            End If

                            AscendientesEnteros += 1
                            NumeroAscendientesTotal += 1
                        End If
                    Next
                End If

                ' And/AndAlso bind tighter than OrElse. The query keeps accumulated payrolls that
                ' are either of the accrual or parliamentarian type with AÑO equal to the year, or
                ' of the parliamentarian type paid in the year. FECHAPAGO.Value is evaluated in
                ' the database query.
                Dim IdsNominas As List(Of Integer) = (From c In bd.NOMINAS
                                                      Where c.IDSITUACIONNOMINA = SituacionAcumulada AndAlso
                                                      ((c.IDTIPO = TipoNominaDevengos Or c.IDTIPO = TipoNominaParlamentarios) And c.AÑO = Año190 OrElse
                                                      c.IDTIPO = TipoNominaParlamentarios AndAlso c.FECHAPAGO.Value.Year = Año190)
                                                      Select c.IDNOMINAS).ToList
                ' Deductible expenses are this person's Social Security totals across those
                ' payrolls, filtered in memory through the person's payroll headers. With no
                ' matching payroll the sum is 0.
                GastosDeducibles = CDbl((From x In Persona.NOMINATRABAJADORCABECERA Where IdsNominas.Contains(x.IDNOMINAS)).Sum(Function(x) x.TOTALSEGURIDADSOCIAL))
                ' The id of the concept named "CSS". Its line amount in each period's payroll
                ' decides whether the in-kind payment is recomputed. The lookup throws if the
                ' concept does not exist.
                Dim IdConcepto As Integer = bd.CONCEPTOSGENERALES.First(Function(x) x.NOMBRE = "CSS").IDCONCEPTOSGENERALES

                ' Only this person's periods in payrolls of the first type for the year, and only
                ' of the accident or sickness tramo types, change the reported amounts.
                If bd.PERIODOSSILTRA.Any(Function(x) x.NOMINATRABAJADORCABECERA.IDPERSONA = Persona.IDPERSONA And
                                             x.NOMINATRABAJADORCABECERA.NOMINAS.IDTIPO = TipoNominaS And
                                             (x.IDTIPOPERIODOTRAMO = TipoTramoAcc Or x.IDTIPOPERIODOTRAMO = TipoTramoEnf Or x.IDTIPOPERIODOTRAMO = TipoTramoEnfPD) And
                                             x.NOMINATRABAJADORCABECERA.NOMINAS.AÑO = Año190) Then

                    Dim Periodos = bd.PERIODOSSILTRA.Where(Function(x) x.NOMINATRABAJADORCABECERA.IDPERSONA = Persona.IDPERSONA And
                                                               x.NOMINATRABAJADORCABECERA.NOMINAS.IDTIPO = TipoNominaS And
                                                               (x.IDTIPOPERIODOTRAMO = TipoTramoAcc Or x.IDTIPOPERIODOTRAMO = TipoTramoEnf Or x.IDTIPOPERIODOTRAMO = TipoTramoEnfPD) And
                                                               x.NOMINATRABAJADORCABECERA.NOMINAS.AÑO = Año190).ToList
                    For Each Periodo In Periodos
                        ' The payroll's contributory amount: lines whose concept counts for Social
                        ' Security, plus the prorated extra pay, the prorated productivity and the
                        ' in-kind payment.
                        Dim TotalRetribuciones As Decimal = Periodo.NOMINATRABAJADORCABECERA.NOMINATRABAJADORLINEA.Where(Function(x) x.CONCEPTOSGENERALES.COTIZASEGURIDADSOCIAL).Sum(Function(x) x.TOTALRETRIBUCIONES) +
                            Periodo.NOMINATRABAJADORCABECERA.PRORRATAPAGAEXTRA +
                            Periodo.NOMINATRABAJADORCABECERA.PRORRATAPRODUCTIVIDAD +
                            Periodo.NOMINATRABAJADORCABECERA.TOTALPAGOESPECIE
                        ' The in-kind share of that amount, so 200 in kind out of 2000 gives 0.1.
                        ' A zero total throws DivideByZeroException.
                        Dim ProporcionEspecie As Decimal = Periodo.NOMINATRABAJADORCABECERA.TOTALPAGOESPECIE / TotalRetribuciones
                        ' First throws if the period's payroll has no CSS line.
                        Dim ImporteCss As Decimal = Periodo.NOMINATRABAJADORCABECERA.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOSGENERALES = IdConcepto).IMPORTE
                        Dim PagoEspecie As Decimal = Periodo.NOMINATRABAJADORCABECERA.TOTALPAGOESPECIE
                        ' Only when the CSS amount equals one of these two fixed amounts is the
                        ' in-kind payment replaced by CSS × share. With 3642 and a share of 0.1 it
                        ' becomes 364.20.
                        If ImporteCss = 3642 Or ImporteCss = 3751.2 Then
                            PagoEspecie = Math.Round(ImporteCss * ProporcionEspecie, 2, MidpointRounding.AwayFromZero)
                        End If

                        ' Taken from the CANTIDAD of the first line whose description contains
                        ' "IRPF", or 0 when there is none, which makes every withholding below 0.
                        ' It multiplies amounts directly, so 0.15 × 100.00 gives 15.00.
                        Dim PorcentajeIrpf As Double = 0
                        If Periodo.NOMINATRABAJADORCABECERA.NOMINATRABAJADORLINEA.Any(Function(x) x.DESCRIPCIONCONCEPTO.Contains("IRPF")) Then
                            PorcentajeIrpf = Convert.ToDouble(Periodo.NOMINATRABAJADORCABECERA.NOMINATRABAJADORLINEA.First(Function(x) x.DESCRIPCIONCONCEPTO.Contains("IRPF")).CANTIDAD)
                        End If

                        ' Inclusive day count of the payroll period. A period from day 1 to day 30
                        ' gives 29 + 1 = 30.
                        Dim DiasNomina As Integer = Periodo.NOMINATRABAJADORCABECERA.NOMINAS.FECHAFIN.Value.Subtract(Periodo.NOMINATRABAJADORCABECERA.NOMINAS.FECHAINICIO.Value).Days + 1

                        Select Case Periodo.IDTIPOPERIODOTRAMO
                            Case TipoTramoEnf And Periodo.IMPORTEIRPF IsNot Nothing
                                ' Sickness: in-kind incapacity amount = daily in-kind ×
                                ' NUMERODIASIRPF × 0.65, so 300 / 30 × 10 × 0.65 = 65.00. The
                                ' money part is IMPORTEIRPF minus that amount. Each part's
                                ' withholding is the part × PorcentajeIrpf, rounded to cents away
                                ' from zero.
                                Dim ImporteIT As Double = Math.Round(Double.Parse(CStr(PagoEspecie / DiasNomina * Periodo.NUMERODIASIRPF * 0.65)), 2, MidpointRounding.AwayFromZero)
                                BasePercepcionEspReconocida += ImporteIT
                                RetencionesPercepcionEspReconocida += Math.Round(ImporteIT * PorcentajeIrpf, 2, MidpointRounding.AwayFromZero)
                                BasePercepcionReconocida += Math.Round(Double.Parse(CStr(Periodo.IMPORTEIRPF - ImporteIT)), 2, MidpointRounding.AwayFromZero)
                                RetencionesPercepcionReconocida += Math.Round(Double.Parse(CStr(Periodo.IMPORTEIRPF - ImporteIT)) * PorcentajeIrpf, 2, MidpointRounding.AwayFromZero)
                            Case TipoTramoEnfPD
                                ' Sickness with direct payment: days at 60% plus days at 75%,
                                ' taken from the payroll header. With 300 / 30 daily, 5 days give
                                ' 30.00 and 4 days give 30.00, so 60.00 in total.
                                Dim ImporteIT As Double = Math.Round(Double.Parse(CStr(PagoEspecie / DiasNomina * Periodo.NOMINATRABAJADORCABECERA.DIASENFERMEDADAL60 * 0.6)), 2, MidpointRounding.AwayFromZero)
                                ImporteIT += Math.Round(Double.Parse(CStr(PagoEspecie / DiasNomina * Periodo.NOMINATRABAJADORCABECERA.DIASENFERMEDADAL75 * 0.75)), 2, MidpointRounding.AwayFromZero)
                                BasePercepcionEspReconocida += ImporteIT
                                RetencionesPercepcionEspReconocida += Math.Round(ImporteIT * PorcentajeIrpf, 2, MidpointRounding.AwayFromZero)
                                ' The company amount of the tramo 563 line, minus the in-kind
                                ' part, is the money part. First throws if the period has no such
                                ' line.
                                Dim ImporteEmpresa As Decimal = Periodo.TRAMOSSILTRA.First(Function(x) x.IDTIPOTRAMOS = TipoTramo563).IMPORTEEMPRESA
                                BasePercepcionReconocida += Math.Round(ImporteEmpresa - ImporteIT, 2, MidpointRounding.AwayFromZero)
                                RetencionesPercepcionReconocida += Math.Round(Double.Parse(CStr(ImporteEmpresa - ImporteIT)) * PorcentajeIrpf, 2, MidpointRounding.AwayFromZero)
                            Case TipoTramoAcc
                                ' Accident: 75% of the daily in-kind payment for each accident
                                ' day. The company amount comes from the tramo 663 line, and First
                                ' throws if that line is missing.
                                Dim ImporteIT As Double = Math.Round(Double.Parse(CStr(PagoEspecie / DiasNomina * Periodo.NOMINATRABAJADORCABECERA.DIASACCIDENTES * 0.75)), 2, MidpointRounding.AwayFromZero)
                                BasePercepcionEspReconocida += ImporteIT
                                RetencionesPercepcionEspReconocida += Math.Round(ImporteIT * PorcentajeIrpf, 2, MidpointRounding.AwayFromZero)
                                Dim ImporteEmpresa As Decimal = Periodo.TRAMOSSILTRA.First(Function(x) x.IDTIPOTRAMOS = TipoTramo663).IMPORTEEMPRESA
                                BasePercepcionReconocida += Math.Round(ImporteEmpresa - ImporteIT, 2, MidpointRounding.AwayFromZero)
                                RetencionesPercepcionReconocida += Math.Round(Double.Parse(CStr(ImporteEmpresa - ImporteIT)) * PorcentajeIrpf, 2, MidpointRounding.AwayFromZero)
                        End Select
                    Next
                End If
            End If

            ' In-kind sums use audited rows of any key with a nonzero valuation. They can be 0
            ' even though ExisteEspecie was true because of unaudited rows.
            If ExisteEspecie Then
                BaseEspecie = CDbl(bd.DEVENGOS.Where(Function(x) x.PERCEPTORES.NIFPERCEPTOR = G.Key And
                                                         x.VALORACION.Value <> 0 And
                                                         x.FECHA.Year = Año190 And
                                                         x.FECHAFISCALIZACION <> Nothing).Sum(Function(x) x.VALORACION.Value))
                ' Payments on account are summed over the same rows as the in-kind valuation.
                IngresosCuentaEspecie = CDbl(bd.DEVENGOS.Where(Function(x) x.PERCEPTORES.NIFPERCEPTOR = G.Key And
                                                                   x.VALORACION.Value <> 0 And
                                                                   x.FECHA.Year = Año190 And
                                                                   x.FECHAFISCALIZACION <> Nothing).Sum(Function(x) x.INGRESOSACUENTAEFECTUADOS.Value))
            End If

            ' Only the key A record carries the in-kind amounts, family data, deductible expenses
            ' and incapacity amounts. A recipient without key A reports none of them.
            If ExisteClaveA Then
                If AñoNacimientoPerceptor = 0 And Perceptor.NIFREPRESENTANTE IsNot Nothing AndAlso Perceptor.NIFREPRESENTANTE.Trim <> "" Then
                    AñoNacimientoPerceptor = Integer.Parse(Perceptor.NIFREPRESENTANTE)
                End If

                Dim RegistroPerceptor As New norbeno.Modelo190.RegistroPerceptor

                ' The total perceptions and the base start from the same audited key A sum. The
                ' total withholdings are rounded to cents now, while Retenciones1 is rounded only
                ' when the incapacity amounts are subtracted.
                If DevengosPerceptor.Any(Function(x) x.IDCLAVE = ClaveA) Then
                    RegistroPerceptor.TotalPercepcionesIntegras = CDbl(DevengosPerceptor.Where(Function(x) x.IDCLAVE = ClaveA).Sum(Function(x) x.PERCEPCIONESINTEGRAS))
                    BaseReducible1 = CDbl(DevengosPerceptor.Where(Function(x) x.IDCLAVE = ClaveA).Sum(Function(x) x.PERCEPCIONESINTEGRAS))
                    RegistroPerceptor.TotalRetencionesIntegras = Math.Round(Double.Parse(CStr(DevengosPerceptor.Where(Function(x) x.IDCLAVE = ClaveA).Sum(Function(x) x.RETENCIONES))), 2, MidpointRounding.AwayFromZero)
                    Retenciones1 = CDbl(DevengosPerceptor.Where(Function(x) x.PERCEPTORES.NIFPERCEPTOR = G.Key AndAlso x.IDCLAVE = ClaveA).Sum(Function(x) x.RETENCIONES))
                End If

                ' The totals also add the in-kind valuation and payments on account of audited
                ' rows of every key. Key A perceptions of 1000 and a valuation of 200 give a total
                ' of 1200.
                If DevengosPerceptor.Any(Function(x) x.VALORACION IsNot Nothing AndAlso x.FECHA.Year = Año190) Then
                    RegistroPerceptor.TotalPercepcionesIntegras += DevengosPerceptor.Where(Function(x) x.VALORACION IsNot Nothing AndAlso x.FECHA.Year = Año190).Sum(Function(x) x.VALORACION)
                End If

                If DevengosPerceptor.Any(Function(x) x.INGRESOSACUENTAEFECTUADOS IsNot Nothing AndAlso x.FECHA.Year = Año190) Then
                    RegistroPerceptor.TotalRetencionesIntegras += Math.Round(Double.Parse(CStr(DevengosPerceptor.Where(Function(x) x.INGRESOSACUENTAEFECTUADOS IsNot Nothing AndAlso x.FECHA.Year = Año190).Sum(Function(x) x.INGRESOSACUENTAEFECTUADOS))), 2, MidpointRounding.AwayFromZero)
                End If

                RegistroPerceptor.TipoRegistro = "2"
                RegistroPerceptor.ModeloDeclaracion = "190"
                RegistroPerceptor.Ejercicio = Año190
                RegistroPerceptor.NifDeclarante = RegistroDeclarante.NifDeclarante
                RegistroPerceptor.NifPerceptor = Perceptor.NIFPERCEPTOR
                ' The name is trimmed, commas are removed and each pair of spaces becomes one.
                ' Four spaces in a row end up as two.
                RegistroPerceptor.ApeNombreRsoPerceptor = Perceptor.APELLIDOSNOMBREDENOMINACION.Trim.Replace(",", "").Replace("  ", " ")

                ' Two spaces stand for an unknown province.
                If Perceptor.CODIGOPROVINCIA Is Nothing Then
                    RegistroPerceptor.CodigoProvincial = "  "
                Else
                    RegistroPerceptor.CodigoProvincial = Perceptor.CODIGOPROVINCIA
                End If

                RegistroPerceptor.ClavePercepcion = "A"
                ' Key A uses subkey "00". Keys F, G, K and L use "01".
                RegistroPerceptor.SubClave = "00"

                ' Both amounts are rounded to cents before subtracting. A base of 20000.00 minus
                ' 1500.25 of incapacity money gives 18499.75.
                BaseReducible1 = Math.Round(Math.Round(BaseReducible1, 2, MidpointRounding.AwayFromZero) - Math.Round(BasePercepcionReconocida, 2, MidpointRounding.AwayFromZero), 2, MidpointRounding.AwayFromZero)
                Retenciones1 = Math.Round(Retenciones1, 2, MidpointRounding.AwayFromZero) - Math.Round(RetencionesPercepcionReconocida, 2, MidpointRounding.AwayFromZero)

                ' The reduced base and withholdings go into the totals. The incapacity amounts are
                ' added further down, so the overall total is not counted twice.
                TotalPercInExc += BaseReducible1
                TotalReten += Retenciones1
                RegistroPerceptor.PerDineNoIncaLabPerint = BaseReducible1
                ' Each amount is split into integer and cents. 18499.75 gives 18499 and 75.
                ' Truncate goes toward zero, so -12.34 gives -12 and -34.
                RegistroPerceptor.PerDineNoIncaLabPerintParEnt = Math.Truncate(BaseReducible1)
                RegistroPerceptor.PerDineNoIncaLabPerintParDec = Math.Round((BaseReducible1 - Math.Truncate(BaseReducible1)) * 100, 0)
                RegistroPerceptor.PerDineNoIncaLabRetPra = Retenciones1
                RegistroPerceptor.PerDineNoIncaLabRetPraParEnt = Math.Truncate(Retenciones1)
                RegistroPerceptor.PerDineNoIncaLabRetPraParDec = Math.Round((Math.Round(Retenciones1, 2, MidpointRounding.AwayFromZero) - Math.Truncate(Retenciones1)) * 100, 0)

                ' The in-kind base and payments on account are reduced by the in-kind incapacity
                ' amounts, each rounded to cents first.
                BaseEspecie = Math.Round(Math.Round(BaseEspecie, 2, MidpointRounding.AwayFromZero) - Math.Round(BasePercepcionEspReconocida, 2, MidpointRounding.AwayFromZero), 2, MidpointRounding.AwayFromZero)
                IngresosCuentaEspecie = Math.Round(Math.Round(IngresosCuentaEspecie, 2, MidpointRounding.AwayFromZero) - Math.Round(RetencionesPercepcionEspReconocida, 2, MidpointRounding.AwayFromZero), 2, MidpointRounding.AwayFromZero)

                TotalPercInExc += BaseEspecie
                TotalReten += IngresosCuentaEspecie
                RegistroPerceptor.PerEspNoIncaLabPerint = BaseEspecie
                RegistroPerceptor.PerEspNoIncaLabPerintParEnt = Math.Truncate(BaseEspecie)
                RegistroPerceptor.PerEspNoIncaLabPerintParDec = Math.Round((BaseEspecie - Math.Truncate(BaseEspecie)) * 100, 0)
                RegistroPerceptor.PerEspNoIncaLabRetPra = IngresosCuentaEspecie
                RegistroPerceptor.PerEspNoIncaLabRetPraParEnt = Math.Truncate(IngresosCuentaEspecie)
                RegistroPerceptor.PerEspNoIncaLabRetPraParDec = Math.Round((IngresosCuentaEspecie - Math.Truncate(IngresosCuentaEspecie)) * 100, 0)

                ' Fixed values written for every key A record.
                RegistroPerceptor.CeutaOMelilla = "0"
                RegistroPerceptor.AñoNacimiento = AñoNacimientoPerceptor
                RegistroPerceptor.SituacionFamilia = SituacionFamiliar
                RegistroPerceptor.NifConyuge = NifConyuge
                RegistroPerceptor.Discapacidad = Discapacidad
                RegistroPerceptor.ContratoRelacion = "1"
                ' Deductible expenses split into integer and cents like the amounts above.
                RegistroPerceptor.GastosDeducibles = GastosDeducibles
                RegistroPerceptor.GastosDeduciblesEnt = Math.Truncate(GastosDeducibles)
                RegistroPerceptor.GastosDeduciblesDec = Math.Round((GastosDeducibles - Math.Truncate(GastosDeducibles)) * 100, 0)

                RegistroPerceptor.PensionCompensatoria = PensionCompensatoria
                RegistroPerceptor.PensionCompensatoriaEnt = Math.Truncate(PensionCompensatoria)
                RegistroPerceptor.PensionCompensatoriaDec = Math.Round((PensionCompensatoria - Math.Truncate(PensionCompensatoria)) * 100, 0)

                RegistroPerceptor.AnualidadporAlimentos = AnualidadAlimentos
                RegistroPerceptor.AnualidadporAlimentosEnt = Math.Truncate(AnualidadAlimentos)
                RegistroPerceptor.AnualidadporAlimentosDec = Math.Round((AnualidadAlimentos - Math.Truncate(AnualidadAlimentos)) * 100, 0)

                ' Under-3 counts take one digit each and the other child counts two digits each.
                ' One under-3 child who is ENTEROIRPF and two children with one ENTEROIRPF give
                ' "110201". PadLeft(1) leaves a digit unchanged.
                RegistroPerceptor.HijosyOtrosDecendientes = NumeroHijosMenores3.ToString.PadLeft(1, "0"c) &
                    NumeroHijosMenores3Enteros.ToString.PadLeft(1, "0"c) &
                    NumeroHijos.ToString.PadLeft(2, "0"c) &
                    NumeroHijosEnteros.ToString.PadLeft(2, "0"c)
                ' Six two-digit counts in this order: value 1, mobility, value 2, each followed by
                ' its ENTEROIRPF count.
                RegistroPerceptor.HijosyOtrosDecendientesConDiscapacidad = NumeroHijosDisca33.ToString.PadLeft(2, "0"c) &
                    NumeroHijosDisca33Enteros.ToString.PadLeft(2, "0"c) &
                    NumeroHijosDiscaMovilidad.ToString.PadLeft(2, "0"c) &
                    NumeroHijosDiscaMovilidadEnteros.ToString.PadLeft(2, "0"c) &
                    NumeroHijosDisca65.ToString.PadLeft(2, "0"c) &
                    NumeroHijosDisca65Enteros.ToString.PadLeft(2, "0"c)

                ' Four one-digit counts: 65 to 74, then 75 and over, each followed by its
                ' cohabiting count.
                RegistroPerceptor.Ascendientes = NumeroAscendientes65.ToString.PadLeft(1, "0"c) &
                    NumeroAscendientes65Convivencia.ToString.PadLeft(1, "0"c) &
                    NumeroAscendientes75.ToString.PadLeft(1, "0"c) &
                    NumeroAscendientes75Convivencia.ToString.PadLeft(1, "0"c)

                ' Six one-digit counts in this order: value 1, mobility, value 2, each followed by
                ' its cohabiting count.
                RegistroPerceptor.AscendientesConDiscapacidad = NumeroAscendientesDisca33.ToString.PadLeft(1, "0"c) &
                    NumeroAscendientesDisca33Convivencia.ToString.PadLeft(1, "0"c) &
                    NumeroAscendientesMovilidad.ToString.PadLeft(1, "0"c) &
                    NumeroAscendientesMovilidadConvivencia.ToString.PadLeft(1, "0"c) &
                    NumeroAscendientesDisca65.ToString.PadLeft(1, "0"c) &
                    NumeroAscendientesDisca65Convivencia.ToString.PadLeft(1, "0"c)

                ' Three digits for the first three children. Two children, the first ENTEROIRPF
                ' and the second not, give "120".
                RegistroPerceptor.Com3PrimerosHijos = CasoEspecial1.ToString &
                    CasoEspecial2.ToString &
                    CasoEspecial3.ToString

                ' When false the field keeps whatever the record type holds by default.
                If ComunidadPresentVivienHab Then
                    RegistroPerceptor.ComuPresVivHab = "1"
                End If

                ' The incapacity money amounts moved out of the base are reported in their own
                ' fields and then added to the totals.
                RegistroPerceptor.PerDineIncaLabPerint = BasePercepcionReconocida
                RegistroPerceptor.PerDineIncaLabPerintParEnt = Math.Truncate(BasePercepcionReconocida)
                RegistroPerceptor.PerDineIncaLabPerintParDec = Math.Round((BasePercepcionReconocida - Math.Truncate(BasePercepcionReconocida)) * 100, 0)
                RegistroPerceptor.PerDineIncaLabRetPra = RetencionesPercepcionReconocida
                RegistroPerceptor.PerDineIncaLabRetPraParEnt = Math.Truncate(RetencionesPercepcionReconocida)
                RegistroPerceptor.PerDineIncaLabRetPraParDec = Math.Round((RetencionesPercepcionReconocida - Math.Truncate(RetencionesPercepcionReconocida)) * 100, 0)

                TotalPercInExc += BasePercepcionReconocida
                TotalReten += RetencionesPercepcionReconocida

                RegistroPerceptor.PerEspIncaLabPerint = BasePercepcionEspReconocida
                RegistroPerceptor.PerEspIncaLabPerintParEnt = Math.Truncate(BasePercepcionEspReconocida)
                RegistroPerceptor.PerEspIncaLabPerintParDec = Math.Round((BasePercepcionEspReconocida - Math.Truncate(BasePercepcionEspReconocida)) * 100, 0)
                ' When the cents round up to 100 they become 0 and the integer part gains one.
                ' 12.996 gives 12 and 100, which becomes 13 and 0.
                If RegistroPerceptor.PerEspIncaLabPerintParDec = "100" Then
                    RegistroPerceptor.PerEspIncaLabPerintParDec = "0"
                    RegistroPerceptor.PerEspIncaLabPerintParEnt = (Integer.Parse(RegistroPerceptor.PerEspIncaLabPerintParEnt) + 1).ToString
                End If

                ' Withholdings on the in-kind incapacity amounts, split the same way.
                RegistroPerceptor.PerEspIncaLabRetPra = RetencionesPercepcionEspReconocida
                RegistroPerceptor.PerEspIncaLabRetPraParEnt = Math.Truncate(RetencionesPercepcionEspReconocida)
                RegistroPerceptor.PerEspIncaLabRetPraParDec = Math.Round((RetencionesPercepcionEspReconocida - Math.Truncate(RetencionesPercepcionEspReconocida)) * 100, 0)

                TotalPercInExc += BasePercepcionEspReconocida
                TotalReten += RetencionesPercepcionEspReconocida

                ' The counter and the list grow together, so Con matches the number of records
                ' added.
                Con += 1
                ListadoRegistroPerceptor.Add(RegistroPerceptor)
            End If

            If ExisteClaveF Then
                Dim RegistroPerceptor1 As New norbeno.Modelo190.RegistroPerceptor

                ' The total perceptions add audited key F amounts to the VALORACION of every key F
                ' row of this recipient for the year, read through the navigation without the
                ' audit filter. The base and withholdings below use audited rows only.
                RegistroPerceptor1.TotalPercepcionesIntegras = CDbl(DevengosPerceptor.Where(Function(x) x.IDCLAVE = ClaveF).Sum(Function(x) x.PERCEPCIONESINTEGRAS) +
                                                                    Perceptor.DEVENGOS.Where(Function(x) x.IDCLAVE = ClaveF AndAlso x.FECHA.Year = Año190).Sum(Function(x) x.VALORACION))
                RegistroPerceptor1.TotalRetencionesIntegras = CDbl(DevengosPerceptor.Where(Function(x) x.IDCLAVE = ClaveF).Sum(Function(x) x.RETENCIONES) +
                                                                   Perceptor.DEVENGOS.Where(Function(x) x.IDCLAVE = ClaveF AndAlso x.FECHA.Year = Año190).Sum(Function(x) x.INGRESOSACUENTAEFECTUADOS))
                BaseClaveF = CDbl(DevengosPerceptor.Where(Function(x) x.PERCEPTORES.NIFPERCEPTOR = G.Key AndAlso x.IDCLAVE = ClaveF).Sum(Function(x) x.PERCEPCIONESINTEGRAS))
                RetencionesClaveF = CDbl(DevengosPerceptor.Where(Function(x) x.PERCEPTORES.NIFPERCEPTOR = G.Key AndAlso x.IDCLAVE = ClaveF).Sum(Function(x) x.RETENCIONES))

                RegistroPerceptor1.TipoRegistro = "2"
                RegistroPerceptor1.ModeloDeclaracion = "190"
                RegistroPerceptor1.Ejercicio = Año190
                RegistroPerceptor1.NifDeclarante = RegistroDeclarante.NifDeclarante
                RegistroPerceptor1.NifPerceptor = Perceptor.NIFPERCEPTOR
                ' For keys F, G, K and L the name only loses its commas. It is not trimmed.
                RegistroPerceptor1.ApeNombreRsoPerceptor = Perceptor.APELLIDOSNOMBREDENOMINACION.Replace(",", "")
                If Perceptor.CODIGOPROVINCIA Is Nothing Then
                    RegistroPerceptor1.CodigoProvincial = "  "
                Else
                    RegistroPerceptor1.CodigoProvincial = Perceptor.CODIGOPROVINCIA
                End If
                RegistroPerceptor1.ClavePercepcion = "F"
                RegistroPerceptor1.SubClave = "01"
                ' Key F amounts join the declarant totals unreduced.
                TotalPercInExc += BaseClaveF
                TotalReten += RetencionesClaveF
                RegistroPerceptor1.PerDineNoIncaLabPerint = BaseClaveF
                RegistroPerceptor1.PerDineNoIncaLabRetPra = RetencionesClaveF
                RegistroPerceptor1.PerDineNoIncaLabPerintParEnt = Math.Truncate(BaseClaveF)
                RegistroPerceptor1.PerDineNoIncaLabPerintParDec = Math.Round((BaseClaveF - Math.Truncate(BaseClaveF)) * 100, 0)
                RegistroPerceptor1.PerDineNoIncaLabRetPraParEnt = Math.Truncate(RetencionesClaveF)
                RegistroPerceptor1.PerDineNoIncaLabRetPraParDec = Math.Round((RetencionesClaveF - Math.Truncate(RetencionesClaveF)) * 100, 0)
                Con += 1
                ListadoRegistroPerceptor.Add(RegistroPerceptor1)
            End If

            If ExisteClaveG Then
                Dim RegistroPerceptor1 As New norbeno.Modelo190.RegistroPerceptor

                ' Same construction as key F, for key G rows.
                RegistroPerceptor1.TotalPercepcionesIntegras = CDbl(DevengosPerceptor.Where(Function(x) x.IDCLAVE = ClaveG).Sum(Function(x) x.PERCEPCIONESINTEGRAS) +
                                                                    Perceptor.DEVENGOS.Where(Function(x) x.IDCLAVE = ClaveG AndAlso x.FECHA.Year = Año190).Sum(Function(x) x.VALORACION))
                RegistroPerceptor1.TotalRetencionesIntegras = CDbl(DevengosPerceptor.Where(Function(x) x.IDCLAVE = ClaveG).Sum(Function(x) x.RETENCIONES) +
                                                                   Perceptor.DEVENGOS.Where(Function(x) x.IDCLAVE = ClaveG AndAlso x.FECHA.Year = Año190).Sum(Function(x) x.INGRESOSACUENTAEFECTUADOS))
                BaseClaveG = CDbl(DevengosPerceptor.Where(Function(x) x.PERCEPTORES.NIFPERCEPTOR = G.Key AndAlso x.IDCLAVE = ClaveG).Sum(Function(x) x.PERCEPCIONESINTEGRAS))
                RetencionesClaveG = CDbl(DevengosPerceptor.Where(Function(x) x.PERCEPTORES.NIFPERCEPTOR = G.Key AndAlso x.IDCLAVE = ClaveG).Sum(Function(x) x.RETENCIONES))

                RegistroPerceptor1.TipoRegistro = "2"
                RegistroPerceptor1.ModeloDeclaracion = "190"
                RegistroPerceptor1.Ejercicio = Año190
                RegistroPerceptor1.NifDeclarante = RegistroDeclarante.NifDeclarante
                RegistroPerceptor1.NifPerceptor = Perceptor.NIFPERCEPTOR
                RegistroPerceptor1.ApeNombreRsoPerceptor = Perceptor.APELLIDOSNOMBREDENOMINACION.Replace(",", "")
                If Perceptor.CODIGOPROVINCIA Is Nothing Then
                    RegistroPerceptor1.CodigoProvincial = "  "
                Else
                    RegistroPerceptor1.CodigoProvincial = Perceptor.CODIGOPROVINCIA
                End If
                RegistroPerceptor1.ClavePercepcion = "G"
                RegistroPerceptor1.SubClave = "01"
                TotalPercInExc += BaseClaveG
                TotalReten += RetencionesClaveG
                RegistroPerceptor1.PerDineNoIncaLabPerint = BaseClaveG
                RegistroPerceptor1.PerDineNoIncaLabRetPra = RetencionesClaveG
                RegistroPerceptor1.PerDineNoIncaLabPerintParEnt = Math.Truncate(BaseClaveG)
                RegistroPerceptor1.PerDineNoIncaLabPerintParDec = Math.Round((BaseClaveG - Math.Truncate(BaseClaveG)) * 100, 0)
                RegistroPerceptor1.PerDineNoIncaLabRetPraParEnt = Math.Truncate(RetencionesClaveG)
                RegistroPerceptor1.PerDineNoIncaLabRetPraParDec = Math.Round((RetencionesClaveG - Math.Truncate(RetencionesClaveG)) * 100, 0)
                Con += 1
                ListadoRegistroPerceptor.Add(RegistroPerceptor1)
            End If

            If ExisteClaveK Then
                Dim RegistroPerceptor1 As New norbeno.Modelo190.RegistroPerceptor

                ' Same construction as key F, for key K rows.
                RegistroPerceptor1.TotalPercepcionesIntegras = CDbl(DevengosPerceptor.Where(Function(x) x.IDCLAVE = ClaveK).Sum(Function(x) x.PERCEPCIONESINTEGRAS) +
                                                                    Perceptor.DEVENGOS.Where(Function(x) x.IDCLAVE = ClaveK AndAlso x.FECHA.Year = Año190).Sum(Function(x) x.VALORACION))
                RegistroPerceptor1.TotalRetencionesIntegras = CDbl(DevengosPerceptor.Where(Function(x) x.IDCLAVE = ClaveK).Sum(Function(x) x.RETENCIONES) +
                                                                   Perceptor.DEVENGOS.Where(Function(x) x.IDCLAVE = ClaveK AndAlso x.FECHA.Year = Año190).Sum(Function(x) x.INGRESOSACUENTAEFECTUADOS))
                BaseClaveK = CDbl(DevengosPerceptor.Where(Function(x) x.PERCEPTORES.NIFPERCEPTOR = G.Key AndAlso x.IDCLAVE = ClaveK).Sum(Function(x) x.PERCEPCIONESINTEGRAS))
                RetencionesClaveK = CDbl(DevengosPerceptor.Where(Function(x) x.PERCEPTORES.NIFPERCEPTOR = G.Key AndAlso x.IDCLAVE = ClaveK).Sum(Function(x) x.RETENCIONES))

                RegistroPerceptor1.TipoRegistro = "2"
                RegistroPerceptor1.ModeloDeclaracion = "190"
                RegistroPerceptor1.Ejercicio = Año190
                RegistroPerceptor1.NifDeclarante = RegistroDeclarante.NifDeclarante
                RegistroPerceptor1.NifPerceptor = Perceptor.NIFPERCEPTOR
                RegistroPerceptor1.ApeNombreRsoPerceptor = Perceptor.APELLIDOSNOMBREDENOMINACION.Replace(",", "")
                If Perceptor.CODIGOPROVINCIA Is Nothing Then
                    RegistroPerceptor1.CodigoProvincial = "  "
                Else
                    RegistroPerceptor1.CodigoProvincial = Perceptor.CODIGOPROVINCIA
                End If
                RegistroPerceptor1.ClavePercepcion = "K"
                RegistroPerceptor1.SubClave = "01"
                TotalPercInExc += BaseClaveK
                TotalReten += RetencionesClaveK
                RegistroPerceptor1.PerDineNoIncaLabPerint = BaseClaveK
                RegistroPerceptor1.PerDineNoIncaLabRetPra = RetencionesClaveK
                RegistroPerceptor1.PerDineNoIncaLabPerintParEnt = Math.Truncate(BaseClaveK)
                RegistroPerceptor1.PerDineNoIncaLabPerintParDec = Math.Round((BaseClaveK - Math.Truncate(BaseClaveK)) * 100, 0)
                RegistroPerceptor1.PerDineNoIncaLabRetPraParEnt = Math.Truncate(RetencionesClaveK)
                RegistroPerceptor1.PerDineNoIncaLabRetPraParDec = Math.Round((RetencionesClaveK - Math.Truncate(RetencionesClaveK)) * 100, 0)
                Con += 1
                ListadoRegistroPerceptor.Add(RegistroPerceptor1)
            End If

            If ExisteClaveL Then
                Dim RegistroPerceptor1 As New norbeno.Modelo190.RegistroPerceptor

                ' Same construction for the key L totals as for key F.
                RegistroPerceptor1.TotalPercepcionesIntegras = CDbl(DevengosPerceptor.Where(Function(x) x.IDCLAVE = ClaveL).Sum(Function(x) x.PERCEPCIONESINTEGRAS) +
                                                                    Perceptor.DEVENGOS.Where(Function(x) x.IDCLAVE = ClaveL AndAlso x.FECHA.Year = Año190).Sum(Function(x) x.VALORACION))
                RegistroPerceptor1.TotalRetencionesIntegras = CDbl(DevengosPerceptor.Where(Function(x) x.IDCLAVE = ClaveL).Sum(Function(x) x.RETENCIONES) +
                                                                   Perceptor.DEVENGOS.Where(Function(x) x.IDCLAVE = ClaveL AndAlso x.FECHA.Year = Año190).Sum(Function(x) x.INGRESOSACUENTAEFECTUADOS))
                ' Key L withholdings are always reported as zero, and the record is added only
                ' when the audited key L base is positive. Otherwise nothing from key L reaches
                ' the list or the totals.
                BaseClaveL = CDbl(DevengosPerceptor.Where(Function(x) x.IDCLAVE = ClaveL).Sum(Function(x) x.PERCEPCIONESINTEGRAS))
                RetencionesClaveL = 0
                If BaseClaveL > 0 Or RetencionesClaveL > 0 Then
                    RegistroPerceptor1.TipoRegistro = "2"
                    RegistroPerceptor1.ModeloDeclaracion = "190"
                    RegistroPerceptor1.Ejercicio = Año190
                    RegistroPerceptor1.NifDeclarante = RegistroDeclarante.NifDeclarante
                    RegistroPerceptor1.NifPerceptor = Perceptor.NIFPERCEPTOR
                    RegistroPerceptor1.ApeNombreRsoPerceptor = Perceptor.APELLIDOSNOMBREDENOMINACION.Replace(",", "")
                    If Perceptor.CODIGOPROVINCIA Is Nothing Then
                        RegistroPerceptor1.CodigoProvincial = "  "
                    Else
                        RegistroPerceptor1.CodigoProvincial = Perceptor.CODIGOPROVINCIA
                    End If
                    RegistroPerceptor1.ClavePercepcion = "L"
                    RegistroPerceptor1.SubClave = "01"
                    TotalPercInExc += BaseClaveL
                    TotalReten += RetencionesClaveL
                    RegistroPerceptor1.PerDineNoIncaLabPerint = BaseClaveL
                    RegistroPerceptor1.PerDineNoIncaLabRetPra = RetencionesClaveL
                    RegistroPerceptor1.PerDineNoIncaLabPerintParEnt = Math.Truncate(BaseClaveL)
                    RegistroPerceptor1.PerDineNoIncaLabPerintParDec = Math.Round((BaseClaveL - Math.Truncate(BaseClaveL)) * 100, 0)
                    RegistroPerceptor1.PerDineNoIncaLabRetPraParEnt = Math.Truncate(RetencionesClaveL)
                    RegistroPerceptor1.PerDineNoIncaLabRetPraParDec = Math.Round((RetencionesClaveL - Math.Truncate(RetencionesClaveL)) * 100, 0)
                    Con += 1
                    ListadoRegistroPerceptor.Add(RegistroPerceptor1)
                End If
            End If
        Next

        ' Record type 1 is the declarant record, completed only after the loop, when the count and
        ' totals are known.
        RegistroDeclarante.TipoRegistro = "1"
        RegistroDeclarante.ModeloDeclaracion = "190"
        RegistroDeclarante.Ejercicio = Año190

        RegistroDeclarante.NifDeclarante = "S0000000A"
        RegistroDeclarante.ApeNombreRsoDeclarante = "ENTIDAD DECLARANTE"
        RegistroDeclarante.TipodeSoporte = "T"

        ' Fixed identification and contact values of the declarant, written as given.
        RegistroDeclarante.PerConQuienRelacionarseTlf = "900000000"
        RegistroDeclarante.PerConQuienRelacionarseNom = "PEREZ GOMEZ LUCIA"
        RegistroDeclarante.NumIdenDecla = "1900000000001"
        ' Counts every perceptor record of every key.
        RegistroDeclarante.NumTotaldePercepciones = Con.ToString
        ' Totals split into integer and cents like the perceptor amounts. 1234.56 gives 1234 and
        ' 56.
        RegistroDeclarante.ImpTotPercepcionesParEnt = Math.Truncate(TotalPercInExc)
        RegistroDeclarante.ImpTotPercepcionesParDec = Math.Round((TotalPercInExc - Math.Truncate(TotalPercInExc)) * 100, 0)
        RegistroDeclarante.ImpTotRetencionesParEnt = Math.Truncate(TotalReten)
        RegistroDeclarante.ImpTotRetencionesParDec = Math.Round((TotalReten - Math.Truncate(TotalReten)) * 100, 0)

        RegistroDeclarante.CorreoElectronicoPerConQuienRelacionarse = "contacto@entidad.example"

        ' Sorting on the name concatenated with the key letter keeps one recipient's records
        ' together in the order A, F, G, K, L.
        DatosModelo190.Perceptores = (From x As norbeno.Modelo190.RegistroPerceptor In ListadoRegistroPerceptor Order By String.Concat(x.ApeNombreRsoPerceptor, x.ClavePercepcion)).ToList

        ' The file is written before the ByRef outputs are set, so a failure here leaves them as
        ' the caller had them.
        norbeno.Modelo190.Utilidades.GeneraFichero(DatosModelo190, ruta)
        ConOut = Con : PercOut = TotalPercInExc : RetenOut = TotalReten
        Return DatosModelo190
    End Function

End Module
