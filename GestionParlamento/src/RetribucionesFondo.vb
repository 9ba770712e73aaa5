' Builds a yearly pay spreadsheet with one row per staff member, starting from a stored template,
' and writes it to disk as an .xls file. RetribucionesTotales2017 first reads lookup IDs and the
' payroll rate row dated 1 January of the following year, then loads the template from PLANTILLAS.
' It then walks the selected people in surname and name order. For each person it picks a job post
' and derives base pay, administration and parliament seniority amounts and seniority-difference
' amounts. It adds in-kind pay, incidence totals and gross perceptions from DEVENGOS, writing them
' to columns G to N with a sum formula in column O. All state is local to the one routine, and the
' workbook is loaded from the template before any row is written and saved only after the last
' row.
Imports DevExpress.Spreadsheet

''' <summary>
''' The social fund's yearly pay sheet of ucRetribuciones100x100fondo.RetribucionesTotales2017, moved here
''' unchanged up to the file written to c:\tmp, so that it runs where WPF is absent; the screen opens the file.
''' </summary>
Public Module RetribucionesFondo

    Public Sub RetribucionesTotales2017(bd As bdParlamento.parlamentoEntities, año As Integer)
        ' Reference dates of the year (for 2017: 1 July 2017, 1 January 2018, 30 June 2018), so 2018 and later reuse this routine.
        Dim dJulio As New Date(año, 7, 1), dEnero As New Date(año + 1, 1, 1), dJunio As New Date(año + 1, 6, 30)
        ' ff is a shared flag that is reused several times: first to record whether a job post was
        ' found for the person, and later to record whether DEVENGOS rows exist.
        Dim ff As Boolean

        ' Each of these First calls throws if the code or description is missing from the table,
        ' so all five entries must exist before the routine can run.
        Dim idAltoCargo = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.ALTOCARGO").IDENUMERACION
        Dim idDipAsig = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.DIPASIG").IDENUMERACION
        Dim idProductividad = bd.CONCEPTOSGENERALES.First(Function(x) x.DESCRIPCION = "PRODUCTIVIDAD").IDCONCEPTOSGENERALES
        Dim idFondoAccionSocial = bd.CONCEPTOSGENERALES.First(Function(x) x.DESCRIPCION = "FONDO ACCION SOCIAL").IDCONCEPTOSGENERALES
        Dim idClaveA = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CLAVDEV.A").IDENUMERACION

        ' dInicio and dFinSiguiente bound the accepted leave dates. A person who left between 1
        ' January of the year and 31 December of the next year is still listed.
        Dim dInicio As Date = New Date(año, 1, 1)
        Dim dFin As Date = New Date(año, 12, 31)
        Dim dFinSiguiente As Date = New Date(año + 1, 12, 31)

        ' Of the colors declared here, only p5 is applied to a cell, when the J cell of a prorated
        ' row is filled.
        Dim pb As bdParlamento.VALORESNOMINA, pe As Workbook, sFMT As String, sText As String, p5 As System.Drawing.Color, p4 As System.Drawing.Color, p3 As System.Drawing.Color, p2 As System.Drawing.Color, p1 As System.Drawing.Color, p As System.Drawing.Color, b266 As System.Drawing.Color, b15 As System.Drawing.Color, b40 As System.Drawing.Color, b20 As System.Drawing.Color, b05 As System.Drawing.Color, b As System.Drawing.Color, p28 As System.Drawing.Color

        Dim dtc1, dtc2 As Double

        Dim imyPLANTILLA As Byte()

        ' pb holds the rate table that every seniority amount below multiplies by. It is the
        ' VALORESNOMINA row starting on 1 January of the next year, and First throws if no such
        ' row exists.
        pb = bd.VALORESNOMINA.First(Function(x) x.FECHAINCIO = dEnero)

        pe = New Workbook()

        ' The format shows two decimals with a thousands separator and the euro sign after the
        ' number, for example 1234.5 is shown as 1,234.50 €.
        sFMT = "#,##0.00 ""€"""

        p5 = System.Drawing.Color.FromArgb(255, 255, 0, 0)
        p4 = System.Drawing.Color.FromArgb(255, 146, 208, 80)
        p3 = System.Drawing.Color.FromArgb(255, 255, 255, 0)
        p2 = System.Drawing.Color.FromArgb(255, 0, 176, 80)
        p1 = System.Drawing.Color.FromArgb(255, 255, 192, 0)
        p = System.Drawing.Color.FromArgb(255, 0, 176, 240)
        b266 = System.Drawing.Color.FromArgb(255, 112, 45, 160)
        b15 = System.Drawing.Color.FromArgb(255, 255, 242, 204)
        b40 = System.Drawing.Color.FromArgb(255, 198, 224, 180)
        b20 = System.Drawing.Color.FromArgb(255, 244, 176, 132)
        b05 = System.Drawing.Color.FromArgb(255, 192, 192, 192)
        b = System.Drawing.Color.FromArgb(255, 231, 230, 230)
        p28 = System.Drawing.Color.FromArgb(255, 192, 80, 77)

        ' The template bytes come from the file attached to the PLANTILLAS row with code
        ' PLARETFON, and are loaded in Xls format so the header rows and layout are kept.
        imyPLANTILLA = bd.PLANTILLAS.First(Function(x) x.CODIGO = "PLARETFON").FICHEROS.FICHERO

        pe.LoadDocument(imyPLANTILLA, DocumentFormat.Xls)

        pe.Worksheets(0).Name = "RETRIBUCIONES  AÑO" & año.ToString

        ' idSitAcumulada limits the in-kind pay sum below to payrolls in the accumulated
        ' situation.
        Dim idSitAcumulada = bd.ENUMERACIONES.Where(Function(x) x.CODIGO = "SITNOM.ACUMULADA").First.IDENUMERACION
        Dim idTipoNomina = bd.ENUMERACIONES.Where(Function(x) x.CODIGO = "TIPONOM.S").First.IDENUMERACION

        Dim lNominas = (From n In bd.NOMINAS Where n.IDSITUACIONNOMINA = idSitAcumulada And n.IDTIPO = idTipoNomina And n.AÑO = año Select n.IDNOMINAS).ToList

        ' Selects people hired by 31 December of the year who have either no leave date or a leave
        ' date inside the two-year window. It excludes the two personnel types read above and
        ' anyone without a hire date.
        Dim qPersonas = From x In bd.PERSONAS
                        Where x.FECHAALTA <= dFin _
                           AndAlso (x.FECHABAJA Is Nothing _
                                    OrElse (x.FECHABAJA >= dInicio AndAlso x.FECHABAJA <= dFinSiguiente)) _
                           AndAlso x.IDTIPO <> idAltoCargo AndAlso x.IDTIPO <> idDipAsig _
                           AndAlso x.FECHAALTA.HasValue

        ' c is the sheet row. It is incremented before each write, so the first person lands on
        ' row 2 and row 1 stays as the template header.
        Dim c As Integer = 1

        For Each persona In (From x In qPersonas Order By x.APELLIDOS, x.NOMBRE).ToList
            ' Sums TOTALPAGOESPECIE over every payroll header of the person whose payroll is
            ' accumulated and belongs to the year, whatever the payroll type.
            Dim dPagoEspecie = persona.NOMINATRABAJADORCABECERA.Where(Function(x) x.NOMINAS.IDSITUACIONNOMINA = idSitAcumulada AndAlso x.NOMINAS.AÑO = año).Sum(Function(x) x.TOTALPAGOESPECIE)

            c += 1

            pe.Worksheets(0).Cells("A" & c.ToString).Value = persona.NIF
            pe.Worksheets(0).Cells("B" & c.ToString).Value = persona.APELLIDOSNOMBRE
            ' SEXO and TIPOPERSONAL are read without a null check, so every listed person needs
            ' both set. The department, by contrast, is written only when IDDEPARTAMENTO has a
            ' value.
            pe.Worksheets(0).Cells("C" & c.ToString).Value = persona.SEXO.DESCRIPCION
            pe.Worksheets(0).Cells("D" & c.ToString).Value = persona.TIPOPERSONAL.DESCRIPCION
            pe.Worksheets(0).Cells("E" & c.ToString).Value = ""
            If persona.IDDEPARTAMENTO.HasValue Then pe.Worksheets(0).Cells("F" & c.ToString).Value = persona.DEPARTAMENTO.DESCRIPCION
            pe.Worksheets(0).Cells("G" & c.ToString).Value = persona.CORREOELECTRONICO

            Dim pc As bdParlamento.PUESTOSTRABAJO

            ' The post is chosen in priority order: a post starting exactly on 1 July of the year,
            ' then one starting on 1 January of the next year, then the first one starting between
            ' those July and June dates. Failing all three, any post in the whole database
            ' starting on 1 July with the same type as the person's last post is used.
            ff = persona.PUESTOSTRABAJO.Any(Function(x) CDate(x.FECHAINICIO) = dJulio)

            If ff = True Then
                pc = persona.PUESTOSTRABAJO.First(Function(x) CDate(x.FECHAINICIO) = dJulio)
            Else
                ff = persona.PUESTOSTRABAJO.Any(Function(x) CDate(x.FECHAINICIO) = dEnero)
                If ff Then
                    pc = persona.PUESTOSTRABAJO.First(Function(x) CDate(x.FECHAINICIO) = dEnero)
                Else
                    ff = persona.PUESTOSTRABAJO.Any(Function(x) CDate(x.FECHAINICIO) >= dJulio AndAlso CDate(x.FECHAINICIO) <= dJunio)
                    If ff Then
                        pc = persona.PUESTOSTRABAJO.First(Function(x) CDate(x.FECHAINICIO) >= dJulio AndAlso CDate(x.FECHAINICIO) <= dJunio)
                    Else
                        Dim idpt As Integer?

                        ' Last throws if the person has no posts at all. idpt is the post type of
                        ' the last post in the collection's order.
                        idpt = persona.PUESTOSTRABAJO.Last.IDTIPOPUESTOTRABAJO

                        ff = bd.PUESTOSTRABAJO.Any(Function(x) x.FECHAINICIO = dJulio And x.IDTIPOPUESTOTRABAJO = idpt)

                        If ff Then
                            pc = bd.PUESTOSTRABAJO.First(Function(x) x.FECHAINICIO = dJulio And x.IDTIPOPUESTOTRABAJO = idpt)
                        End If
                    End If
                End If
            End If

            Dim brGRU1, brSENO1, brSENO2, brTRI1, brDIFTRI As Double

            brGRU1 = 0 : brSENO2 = 0 : brTRI1 = 0 : brDIFTRI = 0

            ' When no post was found, ff is False, so G, I, J and K stay 0 and sText is cleared.
            If ff = True Then
                Dim ddTr1 As Decimal, ddTr2 As Decimal, ddTr1b As Decimal, ddTr1b2 As Decimal

                ' Yearly base pay is the sum over the post's concepts of 12 monthly payments, or 2
                ' payments for extra concepts. For example, a 1000 monthly concept plus a 500
                ' extra concept gives 12000 + 1000 = 13000.
                For Each pd In pc.CONCEPTOSPUESTOSDETRABAJO
                    If pd.EXTRA = False Then
                        brGRU1 = brGRU1 + pd.IMPORTE * 12
                    Else
                        brGRU1 = brGRU1 + pd.IMPORTE * 2
                    End If
                Next

                ' sText is the trimmed description of the person's official group. It is matched
                ' against A1, A2, B, C1, C2 and E below. First throws if the group ID matches no
                ' enumeration.
                sText = (From x In bd.ENUMERACIONES Where x.IDENUMERACION = persona.IDGRUPOFUNCIONARIO Select x.DESCRIPCION).First.Trim

                ' Convert.ToBoolean is True for any nonzero amount. A nonzero stored monthly
                ' administration seniority amount is used as given, with 12 monthly payments plus
                ' 2 extra payments. Otherwise the counts per group are multiplied by the table
                ' rates.
                If Convert.ToBoolean(persona.IMPORTETRIENIOADMINISTRACION) Then
                    brSENO1 = persona.IMPORTETRIENIOADMINISTRACION * 12

                    brSENO2 = persona.IMPORTETRIENIOADMINISTRACIONPAGAEXTRA * 2

                    brSENO2 = brSENO1 + brSENO2

                    brSENO1 = brSENO2
                Else
                    ddTr1 = persona.TRIENIOSADMINISTRACIONA1 * pb.TRIADMA1
                    ddTr2 = persona.TRIENIOSADMINISTRACIONA2 * pb.TRIADMA2

                    ddTr1 = ddTr1 + ddTr2

                    ddTr1b = persona.TRIENIOSADMINISTRACIONB * pb.TRIADMB

                    ddTr1 = ddTr1 + ddTr1b

                    ddTr1b = persona.TRIENIOSADMINISTRACIONC1 * pb.TRIADMC1
                    ddTr2 = persona.TRIENIOSADMINISTRACIONC2 * pb.TRIADMC2

                    ddTr1 = ddTr1 + ddTr1b + ddTr2

                    ddTr1b = persona.TRIENIOSADMINISTRACIONE * pb.TRIADME

                    ddTr1 = ddTr1 + ddTr1b

                    ddTr1b2 = ddTr1 * 12

                    ddTr1 = persona.TRIENIOSADMINISTRACIONA1 * pb.TRIADMA1X
                    ddTr2 = persona.TRIENIOSADMINISTRACIONA2 * pb.TRIADMA2X

                    ddTr1 = ddTr1 + ddTr2

                    ddTr1b = persona.TRIENIOSADMINISTRACIONB * pb.TRIADMBX

                    ddTr1 = ddTr1 + ddTr1b

                    ddTr1b = persona.TRIENIOSADMINISTRACIONC1 * pb.TRIADMC1X
                    ddTr2 = persona.TRIENIOSADMINISTRACIONC2 * pb.TRIADMC2X

                    ddTr1 = ddTr1 + ddTr1b + ddTr2

                    ddTr1b = persona.TRIENIOSADMINISTRACIONE * pb.TRIADMEX

                    ddTr1 = ddTr1 + ddTr1b

                    ddTr1b = ddTr1 * 2

                    ddTr1b2 = ddTr1b2 + ddTr1b

                    brSENO2 = ddTr1b2
                End If

                ' A row is prorated only when the next seniority completion falls in the year
                ' three years ahead and the person was hired before this year. Only the month and
                ' day of that date are used in the monthly loop.
                If (persona.FECHACUMPLIMIENTOTRIENIO.HasValue AndAlso persona.FECHACUMPLIMIENTOTRIENIO.Value.Year = año + 3) And persona.FECHAALTA.Value.Year < año Then
                    pe.Worksheets(0).Cells("J" & c.ToString).Fill.BackgroundColor = p5

                    ' Copies the parliament seniority counts per group so the count for the
                    ' person's own group can be lowered by one and then added back month by month
                    ' as a fraction.
                    Dim trA1, trA2, trB, trC1, trC2, trE As Integer

                    trA1 = persona.TRIENIOSPARLAMENTOA1 : trA2 = persona.TRIENIOSPARLAMENTOA2 : trB = persona.TRIENIOSPARLAMENTOB : trC1 = persona.TRIENIOSPARLAMENTOC1 : trC2 = persona.TRIENIOSPARLAMENTOC2 : trE = persona.TRIENIOSPARLAMENTOE

                    Select Case sText
                        Case "A1"
                            trA1 = trA1 - 1
                        Case "A2"
                            trA2 = trA2 - 1
                        Case "B"
                            trB = trB - 1
                        Case "C1"
                            trC1 = trC1 - 1
                        Case "C2"
                            trC2 = trC2 - 1
                        Case "E"
                            trE = trE - 1
                    End Select

                    ' Adds up twelve monthly payments at the table rates, plus the extra payments
                    ' in June and December.
                    For c1 = 1 To 12
                        dtc1 = 0 : dtc2 = 0
                        ' DME is the number of days in the month, with February always taken as
                        ' 28.
                        Dim DME As Integer = 30
                        Select Case c1
                            Case 1, 3, 5, 7, 8, 10, 12
                                DME = 31
                            Case 2
                                DME = 28
                        End Select

                        ' Before the completion month, dtc1 and dtc2 stay 0, so the reduced count
                        ' applies.
                        If c1 < persona.FECHACUMPLIMIENTOTRIENIO.Value.Month Then

                        ElseIf c1 = persona.FECHACUMPLIMIENTOTRIENIO.Value.Month Then
                            ' In the completion month only the remaining days count. For
                            ' completion on 10 March this gives (31 - 10 + 1) / 31 = 22/31, about
                            ' 0.71 of one seniority period. dtc2 stays 0, so an extra payment in
                            ' that month uses the reduced count.
                            dtc1 = (DME - persona.FECHACUMPLIMIENTOTRIENIO.Value.Day + 1) / DME

                        Else
                            ' After the completion month, the full seniority period is added back
                            ' for both the monthly and the extra payment.
                            dtc1 = dtc1 + 1
                            dtc2 = dtc2 + 1
                        End If

                        Select Case sText
                            Case "A1"
                                ' Only the person's own group gets the fraction added. The other
                                ' groups use their unchanged counts at the monthly rate.
                                brTRI1 = brTRI1 + (pb.TRIPARA1 * (trA1 + dtc1) + pb.TRIPARA2 * trA2 + pb.TRIPARB * trB + pb.TRIPARC1 * trC1 + pb.TRIPARC2 * trC2 + pb.TRIPARE * trE)

                                ' June and December also add the extra payment at the X rates,
                                ' using dtc2, which is 0 in the completion month.
                                If (c1 = 6) Or (c1 = 12) Then
                                    brTRI1 = brTRI1 + (pb.TRIPARA1X * (trA1 + dtc2) + pb.TRIPARA2X * trA2 + pb.TRIPARBX * trB + pb.TRIPARC1X * trC1 + pb.TRIPARC2X * trC2 + pb.TRIPAREX * trE)
                                End If

                            Case "A2"
                                brTRI1 = brTRI1 + (pb.TRIPARA1 * trA1 + pb.TRIPARA2 * (trA2 + dtc1) + pb.TRIPARB * trB + pb.TRIPARC1 * trC1 + pb.TRIPARC2 * trC2 + pb.TRIPARE * trE)

                                If (c1 = 6) Or (c1 = 12) Then
                                    brTRI1 = brTRI1 + (pb.TRIPARA1X * trA1 + pb.TRIPARA2X * (trA2 + dtc2) + pb.TRIPARBX * trB + pb.TRIPARC1X * trC1 + pb.TRIPARC2X * trC2 + pb.TRIPAREX * trE)
                                End If

                            Case "B"
                                brTRI1 = brTRI1 + (pb.TRIPARA1 * trA1 + pb.TRIPARA2 * trA2 + pb.TRIPARB * (trB + dtc1) + pb.TRIPARC1 * trC1 + pb.TRIPARC2 * trC2 + pb.TRIPARE * trE)

                                If (c1 = 6) Or (c1 = 12) Then
                                    brTRI1 = brTRI1 + (pb.TRIPARA1X * trA1 + pb.TRIPARA2X * trA2 + pb.TRIPARBX * (trB + dtc2) + pb.TRIPARC1X * trC1 + pb.TRIPARC2X * trC2 + pb.TRIPAREX * trE)
                                End If

                            Case "C1"
                                brTRI1 = brTRI1 + (pb.TRIPARA1 * trA1 + pb.TRIPARA2 * trA2 + pb.TRIPARB * trB + pb.TRIPARC1 * (trC1 + dtc1) + pb.TRIPARC2 * trC2 + pb.TRIPARE * trE)

                                If (c1 = 6) Or (c1 = 12) Then
                                    brTRI1 = brTRI1 + (pb.TRIPARA1X * trA1 + pb.TRIPARA2X * trA2 + pb.TRIPARBX * trB + pb.TRIPARC1X * (trC1 + dtc2) + pb.TRIPARC2X * trC2 + pb.TRIPAREX * trE)
                                End If

                            Case "C2"
                                brTRI1 = brTRI1 + (pb.TRIPARA1 * trA1 + pb.TRIPARA2 * trA2 + pb.TRIPARB * trB + pb.TRIPARC1 * trC1 + pb.TRIPARC2 * (trC2 + dtc1) + pb.TRIPARE * trE)

                                If (c1 = 6) Or (c1 = 12) Then
                                    brTRI1 = brTRI1 + (pb.TRIPARA1X * trA1 + pb.TRIPARA2X * trA2 + pb.TRIPARBX * trB + pb.TRIPARC1X * trC1 + pb.TRIPARC2X * (trC2 + dtc2) + pb.TRIPAREX * trE)
                                End If

                            Case "E"
                                brTRI1 = brTRI1 + (pb.TRIPARA1 * trA1 + pb.TRIPARA2 * trA2 + pb.TRIPARB * trB + pb.TRIPARC1 * trC1 + pb.TRIPARC2 * trC2 + pb.TRIPARE * (trE + dtc1))

                                If (c1 = 6) Or (c1 = 12) Then
                                    brTRI1 = brTRI1 + (pb.TRIPARA1X * trA1 + pb.TRIPARA2X * trA2 + pb.TRIPARBX * trB + pb.TRIPARC1X * trC1 + pb.TRIPARC2X * trC2 + pb.TRIPAREX * (trE + dtc2))
                                End If

                        End Select

                    Next
                Else
                    ' Without proration, parliament seniority is each count times its monthly
                    ' rate, taken 12 times, plus each count times its extra rate, taken twice.
                    ddTr1 = persona.TRIENIOSPARLAMENTOA1 * pb.TRIPARA1
                    ddTr2 = persona.TRIENIOSPARLAMENTOA2 * pb.TRIPARA2

                    ddTr1 = ddTr1 + ddTr2

                    ddTr1b = persona.TRIENIOSPARLAMENTOB * pb.TRIPARB

                    ddTr1 = ddTr1 + ddTr1b

                    ddTr1b = persona.TRIENIOSPARLAMENTOC1 * pb.TRIPARC1
                    ddTr2 = persona.TRIENIOSPARLAMENTOC2 * pb.TRIPARC2

                    ddTr1 = ddTr1 + ddTr1b + ddTr2

                    ddTr1b = persona.TRIENIOSPARLAMENTOE * pb.TRIPARE

                    ddTr1 = ddTr1 + ddTr1b

                    ddTr1b2 = ddTr1 * 12

                    ddTr1 = persona.TRIENIOSPARLAMENTOA1 * pb.TRIPARA1X
                    ddTr2 = persona.TRIENIOSPARLAMENTOA2 * pb.TRIPARA2X

                    ddTr1 = ddTr1 + ddTr2

                    ddTr1b = persona.TRIENIOSPARLAMENTOB * pb.TRIPARBX

                    ddTr1 = ddTr1 + ddTr1b

                    ddTr1b = persona.TRIENIOSPARLAMENTOC1 * pb.TRIPARC1X
                    ddTr2 = persona.TRIENIOSPARLAMENTOC2 * pb.TRIPARC2X

                    ddTr1 = ddTr1 + ddTr1b + ddTr2

                    ddTr1b = persona.TRIENIOSPARLAMENTOE * pb.TRIPAREX

                    ddTr1 = ddTr1 + ddTr1b

                    ddTr1b = ddTr1 * 2

                    ddTr1b2 = ddTr1b2 + ddTr1b

                    brTRI1 = ddTr1b2
                End If

                ddTr1 = persona.TRIENIOSADMINISTRACIONA1 * pb.TRIADMA1
                ddTr2 = persona.TRIENIOSADMINISTRACIONA2 * pb.TRIADMA2

                ddTr1 = ddTr1 + ddTr2

                ddTr1b = persona.TRIENIOSADMINISTRACIONB * pb.TRIADMB

                ddTr1 = ddTr1 + ddTr1b

                ddTr1b = persona.TRIENIOSADMINISTRACIONC1 * pb.TRIADMC1
                ddTr2 = persona.TRIENIOSADMINISTRACIONC2 * pb.TRIADMC2

                ddTr1 = ddTr1 + ddTr1b + ddTr2

                ddTr1b = persona.TRIENIOSADMINISTRACIONE * pb.TRIADME

                ddTr1 = ddTr1 + ddTr1b

                ddTr1b2 = ddTr1 * 12

                ddTr1 = persona.TRIENIOSADMINISTRACIONA1 * pb.TRIADMA1X
                ddTr2 = persona.TRIENIOSADMINISTRACIONA2 * pb.TRIADMA2X

                ddTr1 = ddTr1 + ddTr2

                ddTr1b = persona.TRIENIOSADMINISTRACIONB * pb.TRIADMBX

                ddTr1 = ddTr1 + ddTr1b

                ddTr1b = persona.TRIENIOSADMINISTRACIONC1 * pb.TRIADMC1X
                ddTr2 = persona.TRIENIOSADMINISTRACIONC2 * pb.TRIADMC2X

                ddTr1 = ddTr1 + ddTr1b + ddTr2

                ddTr1b = persona.TRIENIOSADMINISTRACIONE * pb.TRIADMEX

                ddTr1 = ddTr1 + ddTr1b

                ddTr1b = ddTr1 * 2

                ddTr1b2 = ddTr1b2 + ddTr1b

                brSENO2 = ddTr1b2

                ' Each seniority-difference record adds the gap between two groups' rates, times
                ' its number of periods, for 12 months and 2 extra payments.
                Dim lDiferencias = persona.DIFERENCIATRIENIOS.ToList

                For Each dt In lDiferencias
                    Dim dTri1 As Double = 0, dTri2 As Double = 0, dTri1X As Double = 0, dTri2X As Double = 0, dAux1 As Double = 0, dAux2 As Double = 0, dDifMes As Double = 0, dAux3 As Double = 0, dDifExtra As Double = 0

                    ' TIPO A takes administration rates and TIPO P takes parliament rates. Any
                    ' other TIPO, or an unknown group code, leaves the rates at 0 and adds
                    ' nothing.
                    If dt.TIPO = "A" Then
                        ' Characters 0–1 and 3–4 of DESCRIPCION each name a group, and Trim lets a
                        ' one-letter group such as B match. A description shorter than five
                        ' characters makes Substring throw.
                        Select Case dt.DESCRIPCION.Substring(0, 2).Trim
                            Case "A1"
                                dTri1 = CDbl(pb.TRIADMA1)
                                dTri1X = CDbl(pb.TRIADMA1X)
                            Case "A2"
                                dTri1 = CDbl(pb.TRIADMA2)
                                dTri1X = CDbl(pb.TRIADMA2X)
                            Case "B"
                                dTri1 = CDbl(pb.TRIADMB)
                                dTri1X = CDbl(pb.TRIADMBX)
                            Case "C1"
                                dTri1 = CDbl(pb.TRIADMC1)
                                dTri1X = CDbl(pb.TRIADMC1X)
                            Case "C2"
                                dTri1 = CDbl(pb.TRIADMC2)
                                dTri1X = CDbl(pb.TRIADMC2X)
                            Case "E"
                                dTri1 = CDbl(pb.TRIADME)
                                dTri1X = CDbl(pb.TRIADMEX)
                        End Select

                        Select Case dt.DESCRIPCION.Substring(3, 2).Trim
                            Case "A1"
                                dTri2 = CDbl(pb.TRIADMA1)
                                dTri2X = CDbl(pb.TRIADMA1X)
                            Case "A2"
                                dTri2 = CDbl(pb.TRIADMA2)
                                dTri2X = CDbl(pb.TRIADMA2X)
                            Case "B"
                                dTri2 = CDbl(pb.TRIADMB)
                                dTri2X = CDbl(pb.TRIADMBX)
                            Case "C1"
                                dTri2 = CDbl(pb.TRIADMC1)
                                dTri2X = CDbl(pb.TRIADMC1X)
                            Case "C2"
                                dTri2 = CDbl(pb.TRIADMC2)
                                dTri2X = CDbl(pb.TRIADMC2X)
                            Case "E"
                                dTri2 = CDbl(pb.TRIADME)
                                dTri2X = CDbl(pb.TRIADMEX)
                        End Select
                    End If

                    If dt.TIPO = "P" Then
                        Select Case dt.DESCRIPCION.Substring(0, 2).Trim
                            Case "A1"
                                dTri1 = CDbl(pb.TRIPARA1)
                                dTri1X = CDbl(pb.TRIPARA1X)
                            Case "A2"
                                dTri1 = CDbl(pb.TRIPARA2)
                                dTri1X = CDbl(pb.TRIPARA2X)
                            Case "B"
                                dTri1 = CDbl(pb.TRIPARB)
                                dTri1X = CDbl(pb.TRIPARBX)
                            Case "C1"
                                dTri1 = CDbl(pb.TRIPARC1)
                                dTri1X = CDbl(pb.TRIPARC1X)
                            Case "C2"
                                dTri1 = CDbl(pb.TRIPARC2)
                                dTri1X = CDbl(pb.TRIPARC2X)
                            Case "E"
                                dTri1 = CDbl(pb.TRIPARE)
                                dTri1X = CDbl(pb.TRIPAREX)
                        End Select

                        Select Case dt.DESCRIPCION.Substring(3, 2).Trim
                            Case "A1"
                                dTri2 = CDbl(pb.TRIPARA1)
                                dTri2X = CDbl(pb.TRIPARA1X)
                            Case "A2"
                                dTri2 = CDbl(pb.TRIPARA2)
                                dTri2X = CDbl(pb.TRIPARA2X)
                            Case "B"
                                dTri2 = CDbl(pb.TRIPARB)
                                dTri2X = CDbl(pb.TRIPARBX)
                            Case "C1"
                                dTri2 = CDbl(pb.TRIPARC1)
                                dTri2X = CDbl(pb.TRIPARC1X)
                            Case "C2"
                                dTri2 = CDbl(pb.TRIPARC2)
                                dTri2X = CDbl(pb.TRIPARC2X)
                            Case "E"
                                dTri2 = CDbl(pb.TRIPARE)
                                dTri2X = CDbl(pb.TRIPAREX)
                        End Select
                    End If

                    ' Each difference is rounded to cents, away from zero, before multiplying. For
                    ' example, rates of 50.10 and 40.05 with 2 periods give 20.10, then 20.10 × 12
                    ' = 241.20 is added, plus the extra payment part. NUMEROTRIENIOS.Value throws
                    ' if the count is empty.
                    dDifExtra = Math.Round((dTri1X - dTri2X) * dt.NUMEROTRIENIOS.Value, 2, MidpointRounding.AwayFromZero)
                    dDifMes = Math.Round((dTri1 - dTri2) * dt.NUMEROTRIENIOS.Value, 2, MidpointRounding.AwayFromZero)

                    brDIFTRI = brDIFTRI + dDifMes * 12 + dDifExtra * 2
                Next
            Else
                sText = ""
            End If

            ' Columns G to K receive base pay, in-kind pay, administration seniority, parliament
            ' seniority and seniority differences, all in the euro format.
            pe.Worksheets(0).Cells("G" & c.ToString).Value = brGRU1
            pe.Worksheets(0).Cells("G" & c.ToString).NumberFormat = sFMT

            pe.Worksheets(0).Cells("H" & c.ToString).Value = dPagoEspecie
            pe.Worksheets(0).Cells("H" & c.ToString).NumberFormat = sFMT

            pe.Worksheets(0).Cells("I" & c.ToString).Value = brSENO2
            pe.Worksheets(0).Cells("I" & c.ToString).NumberFormat = sFMT

            pe.Worksheets(0).Cells("J" & c.ToString).Value = brTRI1
            pe.Worksheets(0).Cells("J" & c.ToString).NumberFormat = sFMT

            pe.Worksheets(0).Cells("K" & c.ToString).Value = brDIFTRI
            pe.Worksheets(0).Cells("K" & c.ToString).NumberFormat = sFMT

            Dim ddTotDes, ddBaseCot, dPrIntegras As Double

            ' Column L is the total of every incidence amount of the person, with no filter on
            ' year.
            ddTotDes = (From x In persona.INCIDENCIAS Select x.IMPORTE).Sum

            pe.Worksheets(0).Cells("L" & c.ToString).Value = ddTotDes
            pe.Worksheets(0).Cells("L" & c.ToString).NumberFormat = sFMT

            ' Column M receives the same all-incidences total as column L.
            ddBaseCot = (From x In persona.INCIDENCIAS Select x.IMPORTE).Sum

            pe.Worksheets(0).Cells("M" & c.ToString).Value = ddBaseCot
            pe.Worksheets(0).Cells("M" & c.ToString).NumberFormat = sFMT

            '-punto c), 9   de las retribuciones en concepto de percepciones integras a las que hayan tenido derecho los beneficiarios, de conformidad con lo
            '-dispuesto en el Estatuto Básico del Empleado Público, la LFCE y el Estatuto del personal al servicio del parlamento).
            dPrIntegras = 0
            ' Sums gross perceptions from accruals with key A for this year that are not tied to a
            ' payroll, matched by NIF. The Any check means Sum runs only when matching rows exist,
            ' and otherwise the column stays 0.
            ff = bd.DEVENGOS.Any(Function(x) x.PERCEPTORES.NIFPERCEPTOR = persona.NIF And x.IDNOMINA Is Nothing And x.IDCLAVE = idClaveA And x.EJERCICIO = año)
            If ff = True Then
                dPrIntegras = bd.DEVENGOS.Where(Function(x) x.PERCEPTORES.NIFPERCEPTOR = persona.NIF And x.IDNOMINA Is Nothing And x.IDCLAVE = idClaveA And x.EJERCICIO = año).Sum(Function(x) x.PERCEPCIONESINTEGRAS)
            End If

            pe.Worksheets(0).Cells("N" & c.ToString).Value = dPrIntegras
            pe.Worksheets(0).Cells("N" & c.ToString).NumberFormat = sFMT

            ' The total column holds a formula summing columns G to N of the same row.
            pe.Worksheets(0).Cells("O" & c.ToString).Formula = "=SUMA(G" & c.ToString & ":N" & c.ToString & ")"
            pe.Worksheets(0).Cells("O" & c.ToString).NumberFormat = sFMT
        Next

        ' The workbook is saved as Xls to a fixed path, and any existing file there is overwritten
        ' on each run.
        System.IO.File.WriteAllBytes("c:\tmp\RETRIBUCIONESPARAELFONDO2017.xls", pe.SaveDocument(DocumentFormat.Xls))

    End Sub

End Module
