' Builds the temporary economic allowance workbook for the deputies still active in a legislature,
' with one row per person. Each row holds the service time, the monthly base amount, the years to
' pay and formulas that subtract what was already paid. Calculatiempo returns [years, months,
' days] between two dates. GeneraCesantia adds the current term to each earlier term that ended at
' most 60 days before the running start date, then folds days into 30-day months and months into
' years. When FINLEG.ALM is "SI", the deputies' last posts and the persons are closed on 30 April,
' and one SaveChanges stores this at the end.
Imports bdParlamento
Imports DevExpress.Spreadsheet
Imports GestionParlamento.FuncionesGlobales

''' <summary>The severance sheet of ucCesantia.Calcular_ItemClick and its Calculatiempo, moved there unchanged, WPF-free.</summary>
Public Module Cesantia

    ''' <summary>The LISCESAN workbook of the deputies still in the legislature legislatura (IDLEGISLATURA); saves the closed posts when FINLEG.ALM is SI.</summary>
    Public Function GeneraCesantia(bd As parlamentoEntities, legislatura As Integer, fechaFin As Date, fechaDipPer As Date) As Workbook
        Dim fechaf As Date = fechaFin
        ' _legis is the legislature's NUMERO, not its id. All later filters compare NUMERO, and
        ' the backward loop steps through it.
        Dim _legis = bd.LEGISLATURAS.First(Function(x) x.IDLEGISLATURA = legislatura).NUMERO
        ' The current payroll unit values are taken from the row with no FECHAFIN. First throws if
        ' there is none.
        Dim valoresN = bd.VALORESNOMINA.First(Function(x) x.FECHAFIN Is Nothing)
        Dim plantilla = bd.PLANTILLAS.First(Function(x) x.CODIGO = "CESANPAG").FICHEROS.FICHERO
        Dim Libro As Workbook = New Workbook()
        Libro.LoadDocument(plantilla, DocumentFormat.Xls)


        Dim plantillaLiquida = bd.PLANTILLAS.First(Function(x) x.CODIGO = "LISCESAN").FICHEROS.FICHERO
        Dim LibroLiquida As Workbook = New Workbook()
        LibroLiquida.LoadDocument(plantillaLiquida, DocumentFormat.Xls)

        LibroLiquida.Worksheets(0).Name = "ASIGNACIÓN ECONÓMICA TEMPORAL  "
        ' Day and month are written without zero padding.
        LibroLiquida.Worksheets(0).Cells("B1").Value = "ASIGNACIÓN ECONÓMICA TEMPORAL :" & fechaf.Day.ToString & "/" & fechaf.Month.ToString & "/" & fechaf.Year.ToString

        Dim lPersonasLegisActias = bd.PERSONASLEGISLATURAS.Where(Function(x) x.LEGISLATURAS.NUMERO = _legis And x.FECHAFIN Is Nothing)
        Dim myFont As System.Drawing.Font
        Dim fila As Integer = 12
        ' filaI is incremented before each use, so the first person lands on row 7.
        Dim filaI As Integer = 6


        Dim NOMINASLIQUIDA As String = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "FINLEG.ALM").VALORALFABETICO1
        For Each lPersonasLegis In lPersonasLegisActias.OrderBy(Function(x) x.PERSONAS.APELLIDOS & x.PERSONAS.NOMBRE).ToList

            ' fechaf is reset for each person because the previous person may have switched it to
            ' fechaDipPer.
            fechaf = fechaFin

            filaI += 1
            LibroLiquida.Worksheets(0).Range("A" & filaI.ToString & ":R" & filaI.ToString).Borders.SetAllBorders(System.Drawing.Color.Black, BorderLineStyle.Thin)
            Dim festi(2) As Integer
            Dim meses(2) As Integer
            Dim fechaIni As Date? = lPersonasLegis.FECHAINICIO
            ' If the person also has a closed row in the same legislature, that row's FECHAINICIO
            ' becomes the start, so an interrupted term is counted from its first stretch.
            If bd.PERSONASLEGISLATURAS.Any(Function(x) x.LEGISLATURAS.NUMERO = _legis And
                                                      x.FECHAFIN IsNot Nothing And
                                                      x.IDPERSONA = lPersonasLegis.PERSONAS.IDPERSONA) Then
                fechaIni = bd.PERSONASLEGISLATURAS.First(Function(x) x.LEGISLATURAS.NUMERO = _legis And
                                                      x.FECHAFIN IsNot Nothing And
                                                      x.IDPERSONA = lPersonasLegis.PERSONAS.IDPERSONA).FECHAINICIO
            End If


            ' Mesa and Diputación Permanente members are counted up to fechaDipPer instead of
            ' fechaFin.
            If lPersonasLegis.PERSONAS.PERTENECEAMESA Or lPersonasLegis.PERSONAS.TIPOSSESIONES.Any(Function(x) x.TIPOSSESIONES.DESCRIPCION = "DIPUTACIÓN PERMANENTE") Then
                fechaf = fechaDipPer
            End If
            ' Adding one day makes the end day inclusive. The result is [years, months, days].
            festi = CType(Calculatiempo(fechaf.AddDays(1), fechaIni.Value), Integer())
            LibroLiquida.Worksheets(0).Cells("A" & filaI.ToString).Value = lPersonasLegis.PERSONAS.NIF
            LibroLiquida.Worksheets(0).Cells("B" & filaI.ToString).Value = lPersonasLegis.PERSONAS.APELLIDOSNOMBRE
            Dim trienios As Double = 0
            Dim sexenios As Double = 0
            Dim quinquenios As Double = 0
            Dim trienioAdmi As Double = 0
            Dim quinquenioAdmi As Double = 0
            Dim dipuExt As Double = 0
            Dim Tipocausa = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CAUBAJ.FINLE").IDENUMERACION

            Dim Diputado As Boolean = False
            If lPersonasLegis.PERSONAS.PUESTOSTRABAJO.Any(Function(x) x.TIPOPERSONA.DESCRIPCION = "DIPUTADOS") Then
                ' The latest DIPUTADOS post by FECHAINICIO supplies the monthly base as the sum of
                ' its non-extra concepts.
                Dim puesto = lPersonasLegis.PERSONAS.PUESTOSTRABAJO.Where(Function(x) x.TIPOPERSONA.DESCRIPCION = "DIPUTADOS").OrderBy(Function(x) x.FECHAINICIO).Last()

                For Each con In puesto.CONCEPTOSPUESTOSDETRABAJO
                    If Not con.EXTRA Then
                        dipuExt += Convert.ToDouble(con.IMPORTE)
                    End If
                Next
                ' Closing happens only with the flag set and for people not counted to
                ' fechaDipPer. If fechaFin equals fechaDipPer, nobody is closed.
                If NOMINASLIQUIDA = "SI" And fechaf <> fechaDipPer Then
                    puesto.FECHAFIN = New DateTime(fechaf.Year, 4, 30)
                    puesto.LIQUIDAPAGA = True
                    lPersonasLegis.PERSONAS.FECHABAJA = New DateTime(fechaf.Year, 4, 30)
                    lPersonasLegis.PERSONAS.FECHABAJASEGURIDADSOCIAL = New DateTime(fechaf.Year, 4, 30)
                    lPersonasLegis.PERSONAS.IDCAUSADEBAJA = Tipocausa

                End If

            Else
                ' Without a DIPUTADOS post, the DIPUTADO-A post type's non-extra concepts are used
                ' and Diputado is set, which skips every seniority supplement below.
                For Each con In bd.TIPOSPUESTOSTRABAJO.First(Function(x) x.DESCRIPCION = "DIPUTADO-A").CONCEPTOSTIPOSPUESTOSTRABAJO
                    If Not con.EXTRA Then
                        dipuExt += Convert.ToDouble(con.IMPORTE)
                    End If
                Next
                Diputado = True
            End If
            If Diputado = False Then
                ' A nonzero stored administration triennium amount wins. A zero or null amount
                ' falls back to counts per group multiplied by the current unit values.
                If Convert.ToBoolean(lPersonasLegis.PERSONAS.IMPORTETRIENIOADMINISTRACION) Then
                    trienioAdmi = Convert.ToDouble(lPersonasLegis.PERSONAS.IMPORTETRIENIOADMINISTRACION)
                Else
                    ' If any count or unit value is Nothing, the nullable sum is Nothing and
                    ' .Value throws.
                    Dim trienioadm As Decimal? = (lPersonasLegis.PERSONAS.TRIENIOSADMINISTRACIONA1 * valoresN.TRIADMA1) + lPersonasLegis.PERSONAS.TRIENIOSADMINISTRACIONA2 * valoresN.TRIADMA2 +
                                                 (lPersonasLegis.PERSONAS.TRIENIOSADMINISTRACIONB * valoresN.TRIADMB) +
                                                 (lPersonasLegis.PERSONAS.TRIENIOSADMINISTRACIONC1 * valoresN.TRIADMC1) + (lPersonasLegis.PERSONAS.TRIENIOSADMINISTRACIONC2 * valoresN.TRIADMC2) +
                                                 (lPersonasLegis.PERSONAS.TRIENIOSADMINISTRACIONE * valoresN.TRIADME)

                    trienioAdmi = Convert.ToDouble(trienioadm.Value)

                End If


                Dim trienioparl As Decimal? = (lPersonasLegis.PERSONAS.TRIENIOSPARLAMENTOA1 * valoresN.TRIPARA1) + lPersonasLegis.PERSONAS.TRIENIOSPARLAMENTOA2 * valoresN.TRIPARA2 +
                                          (lPersonasLegis.PERSONAS.TRIENIOSPARLAMENTOB * valoresN.TRIPARB) +
                                          (lPersonasLegis.PERSONAS.TRIENIOSPARLAMENTOC1 * valoresN.TRIPARC1) + (lPersonasLegis.PERSONAS.TRIENIOSPARLAMENTOC2 * valoresN.TRIPARC2) +
                                          (lPersonasLegis.PERSONAS.TRIENIOSPARLAMENTOE * valoresN.TRIPARE)
                trienios = Convert.ToDouble(trienioparl.Value)
                sexenios = Convert.ToDouble(lPersonasLegis.PERSONAS.SEXENIOS)
                quinquenios = Convert.ToDouble(lPersonasLegis.PERSONAS.QUINQUENIO)

            End If

            ' Column F is the monthly base: the post concepts plus triennia, quinquennia and
            ' sexennia.
            LibroLiquida.Worksheets(0).Cells("F" & filaI.ToString).Value = dipuExt + trienioAdmi + trienios + quinquenios + sexenios
            meses(0) += festi(0)
            meses(1) += festi(1)
            meses(2) += festi(2)


            ' This counts the person's legislature rows across all legislatures and writes that
            ' count to column O.
            Dim numdias As Integer = bd.PERSONASLEGISLATURAS.Count(Function(x) x.IDPERSONA = lPersonasLegis.PERSONAS.IDPERSONA)

            LibroLiquida.Worksheets(0).Cells("O" & filaI.ToString).Value = numdias
            If lPersonasLegis.PERSONAS.PERTENECEAMESA Then
                LibroLiquida.Worksheets(0).Cells("P" & filaI.ToString).Value = "SI"
            End If
            If lPersonasLegis.PERSONAS.TIPOSSESIONES.Any(Function(x) x.TIPOSSESIONES.DESCRIPCION = "DIPUTACIÓN PERMANENTE") Then
                LibroLiquida.Worksheets(0).Cells("Q" & filaI.ToString).Value = "SI"
            End If
            Dim mesesmenor6 As Boolean = False
            ' Walks back from the previous legislature to 1. A term that ended at most 60 days
            ' before fechaIni is added, and fechaIni moves to that term's start so the next older
            ' term is measured against it. A larger gap sets mesesmenor6, which colours the row
            ' and sends paid days to H/I.
            For i As Integer = _legis.Value - 1 To 1 Step -1

                If bd.PERSONASLEGISLATURAS.Any(Function(x) x.IDPERSONA = lPersonasLegis.PERSONAS.IDPERSONA And x.LEGISLATURAS.NUMERO = i) Then
                    Dim legisAnte = bd.PERSONASLEGISLATURAS.First(Function(x) x.IDPERSONA = lPersonasLegis.PERSONAS.IDPERSONA And x.LEGISLATURAS.NUMERO = i)
                    If (fechaIni.Value - legisAnte.FECHAFIN.Value).TotalDays <= 60 Then
                        fechaIni = legisAnte.FECHAINICIO
                        Dim hastaF As Date = legisAnte.FECHAFIN.Value
                        festi = CType(Calculatiempo(hastaF.AddDays(1), legisAnte.FECHAINICIO.Value), Integer())


                        meses(0) += festi(0)
                        meses(1) += festi(1)
                        meses(2) += festi(2)
                    Else
                        mesesmenor6 = True
                    End If
                End If
            Next
            ' Normalises with 30-day months and 12-month years. For example, 65 days become 2
            ' months and 5 days, and 14 months become 1 year and 2 months.
            If meses(2) > 29 Then
                Dim mesesD As Integer = Integer.Parse(CType(Math.Truncate(meses(2) / 30), String))
                meses(2) -= mesesD * 30
                meses(1) += mesesD
            End If
            If meses(1) > 11 Then
                Dim añosD As Integer = Integer.Parse(CType(Math.Truncate(meses(1) / 12), String))
                meses(1) -= añosD * 12
                meses(0) += añosD
            End If
            If mesesmenor6 Then
                LibroLiquida.Worksheets(0).Range("A" & filaI.ToString & ":R" & filaI.ToString).Fill.BackgroundColor = System.Drawing.Color.FromArgb(255, 0, 176, 240)

            End If
            LibroLiquida.Worksheets(0).Cells("C" & filaI.ToString).Value = meses(0)
            LibroLiquida.Worksheets(0).Cells("D" & filaI.ToString).Value = meses(1)
            LibroLiquida.Worksheets(0).Cells("E" & filaI.ToString).Value = meses(2)

            ' A leftover of six or more months counts as one more year, and the result is clamped
            ' to 3–12. For example, 0 years 8 months gives 1 and then 3, 1 year 7 months gives 2
            ' and then 3, and 15 years gives 12. With 0 years and at most 5 months, G stays empty.
            If meses(0) > 0 Or (meses(0) = 0 And meses(1) > 5) Then
                If meses(1) > 5 Then
                    meses(0) += 1
                End If
                Dim festin As Integer = Math.Max(3, Math.Min(12, meses(0)))
                LibroLiquida.Worksheets(0).Cells("G" & filaI.ToString).Value = festin
            End If

            ' The formulas use Spanish function names and ";" separators. L is the whole months of
            ' MIN(360 − H·30 − I − J·30 − K, G·30 − J·30 − K), M is the days left over, and N =
            ' L·F + F/30·M. For example, with G=3, H=I=0, J=1 and K=10, MIN(320, 50) = 50, so L=1
            ' and M=20.
            LibroLiquida.Worksheets(0).Cells("L" & filaI.ToString).Formula = "=TRUNCAR(MIN(12*30-H" & filaI.ToString & "*30-I" & filaI.ToString & "-J" & filaI.ToString & "*30-K" & filaI.ToString & ";G" & filaI.ToString & "*30-J" & filaI.ToString & "*30-K" & filaI.ToString & ")/30;0) "
            LibroLiquida.Worksheets(0).Cells("M" & filaI.ToString).Formula = "=MIN(12*30-H" & filaI.ToString & "*30-I" & filaI.ToString & "-J" & filaI.ToString & "*30-K" & filaI.ToString & ";G" & filaI.ToString & "*30-J" & filaI.ToString & "*30-K" & filaI.ToString & ")-L" & filaI.ToString & "*30"
            LibroLiquida.Worksheets(0).Cells("N" & filaI.ToString).Formula = "=REDONDEAR(L" & filaI.ToString & " *  F" & filaI.ToString & " + F" & filaI.ToString & "/ 30 *M" & filaI.ToString & ";2)"
            Dim cdiasM As Integer = 0
            ' Days already paid are split into 30-day months and days, so 75 becomes 2 and 15.
            ' They go to H/I after a gap and to J/K otherwise.
            If lPersonasLegis.PERSONAS.ASIGNACIONTEMPORALCOBRADA.Any() Then
                cdiasM = lPersonasLegis.PERSONAS.ASIGNACIONTEMPORALCOBRADA.Sum(Function(x) x.DIASPAGADO).Value
            End If

            Dim cdiasMeses As Integer = 0
            If cdiasM > 29 Then
                cdiasMeses = Integer.Parse(CType(Math.Truncate(CType(cdiasM, Decimal) / CType(30, Decimal)), String))
                cdiasM -= (cdiasMeses * 30)
                If mesesmenor6 Then
                    LibroLiquida.Worksheets(0).Cells("H" & filaI.ToString).Value = cdiasMeses
                    LibroLiquida.Worksheets(0).Cells("I" & filaI.ToString).Value = CDec(cdiasM)
                Else
                    LibroLiquida.Worksheets(0).Cells("J" & filaI.ToString).Value = cdiasMeses
                    LibroLiquida.Worksheets(0).Cells("K" & filaI.ToString).Value = CDec(cdiasM)
                End If
            Else
                If mesesmenor6 Then
                    LibroLiquida.Worksheets(0).Cells("H" & filaI.ToString).Value = 0
                    LibroLiquida.Worksheets(0).Cells("I" & filaI.ToString).Value = CDec(cdiasM)
                Else
                    LibroLiquida.Worksheets(0).Cells("J" & filaI.ToString).Value = 0
                    LibroLiquida.Worksheets(0).Cells("K" & filaI.ToString).Value = CDec(cdiasM)
                End If

            End If


            ' Column R shows the end date actually used for this person, either fechaFin or
            ' fechaDipPer.
            LibroLiquida.Worksheets(0).Cells("R" & filaI.ToString).Value = fechaf

        Next

        ' The post and person closures made in the loop are stored only when the flag is "SI".
        If NOMINASLIQUIDA = "SI" Then
            bd.SaveChanges()
        End If
        Return LibroLiquida
    End Function

    ''' <summary>
    ''' Returns an Object holding Integer(2) as [years, months, days], which callers cast with
    ''' CType. For example, from 10 Feb of year Y to 5 May of Y+1, the raw differences are 1, 3 and
    ''' −5. The loop then borrows April's 30 days, giving [1, 2, 25].
    ''' </summary>
    Public Function Calculatiempo(ByVal ldtfecha1 As Date, ByVal ldtfecha2 As Date)


        Dim ldtfechaanterior As Date = DateAdd("M", -1, ldtfecha1)
        Dim lintAnyos As Integer
        Dim lIntmeses As Integer
        Dim lintdias As Integer

        lintAnyos = DatePart("yyyy", ldtfecha1) - DatePart("yyyy", ldtfecha2)
        lIntmeses = DatePart("m", ldtfecha1) - DatePart("m", ldtfecha2)
        lintdias = DatePart("d", ldtfecha1) - DatePart("d", ldtfecha2)
        ' DateSerial with day 0 gives the last day of the previous month, so this tests whether
        ' ldtfecha2's month has 31 days. Within the same year, that case adds ldtfecha1's month
        ' length to the days and takes one month away.
        If lintAnyos = 0 And Day(DateSerial(Year(ldtfecha2), Month(ldtfecha2) + 1, 0)) = 31 Then
            lintdias += Day(DateSerial(Year(ldtfecha1), Month(ldtfecha1) + 1, 0))
            lIntmeses -= 1
        End If
        ' Each negative-day borrow uses the length of the month before the last one borrowed,
        ' stepping back one month at a time.
        Do While lintdias < 0
            lintdias += Day(DateSerial(Year(ldtfechaanterior), Month(ldtfechaanterior) + 1, 0))
            lIntmeses -= 1
            ldtfechaanterior = DateAdd("M", -1, ldtfechaanterior)
        Loop
        ' Negative months are made positive by borrowing one year.
        If lIntmeses < 0 Then
            lIntmeses += 12
            lintAnyos -= 1
        End If
        Dim tiempo(2) As Integer
        tiempo(0) = lintAnyos
        tiempo(1) = lIntmeses
        tiempo(2) = lintdias
        Return tiempo
    End Function

End Module
