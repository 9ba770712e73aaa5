' Fills the PLARETFON template with one row per person in the year's window whose type is neither
' TIPPER.ALTOCARGO nor TIPPER.DIPASIG, then saves it as an .xls file at a fixed path. The
' reference ids and the VALORESNOMINA rate record are looked up once, before the loop. For each
' person, sorted by surname and name, the code picks one job post. Only when a post is found does
' it compute annual productivity, administration and parliament trienios and trienio differences
' from those rates. Payment in kind, incidences and accrued amounts are read for every person. Any
' failed lookup throws before the file is written.
Imports DevExpress.Spreadsheet

''' <summary>
''' The retributions received in a year of ucRetribucionesCobradasEnUnAño.RetribucionesTotales2017, moved here
''' unchanged up to the file written to c:\tmp, so that it runs where WPF is absent; the screen opens the file.
''' </summary>
Public Module RetribucionesCobradas

    ''' <summary>
    ''' año drives every date used: the reference dates, the person window, the payrolls read and
    ''' the accrual exercise; the workbook is only written to disk, not returned.
    ''' </summary>
    Public Sub RetribucionesTotales2017(bd As bdParlamento.parlamentoEntities, año As Integer)
        ' Reference dates of the year (for 2017: 1 July 2017, 1 January 2018, 30 June 2018), so 2018 and later reuse this routine.
        Dim dJulio As New Date(año, 7, 1), dEnero As New Date(año + 1, 1, 1), dJunio As New Date(año + 1, 6, 30)

        ' Person window: joined on or before 31 December of año and either with no leave date or
        ' leaving between 1 January of año and 31 December of año + 1, so leavers of the following
        ' year are included.
        Dim inicioanual As Date = New Date(año, 1, 1)
        Dim finanual As Date = New Date(año, 12, 31)
        Dim finanual19 As Date = New Date(año + 1, 12, 31)

        ' Each lookup uses a fixed code or description. First throws when one is missing, so
        ' the whole report fails through the screen's Catch.
        Dim idACTIVO As Integer = (From x In bd.ENUMERACIONES Where x.CODIGO = "TIPPER.ALTOCARGO").First.IDENUMERACION
        Dim idDIPASIG As Integer = (From x In bd.ENUMERACIONES Where x.CODIGO = "TIPPER.DIPASIG").First.IDENUMERACION
        Dim idPRODUCT As Integer = (From x In bd.CONCEPTOSGENERALES Where x.DESCRIPCION = "PRODUCTIVIDAD").First.IDCONCEPTOSGENERALES
        Dim idFAS As Integer = (From x In bd.CONCEPTOSGENERALES Where x.DESCRIPCION = "FONDO ACCION SOCIAL").First.IDCONCEPTOSGENERALES
        Dim idCDEVENGA As Integer = (From x In bd.ENUMERACIONES Where x.CODIGO = "CLAVDEV.A").First.IDENUMERACION

        ' All trienio rates come from the single VALORESNOMINA record whose FECHAINCIO equals
        ' dEnero, 1 January of año + 1; First throws when there is none.
        Dim valoresinicioanual As bdParlamento.VALORESNOMINA = (From x In bd.VALORESNOMINA Where x.FECHAINCIO = dEnero).First

        Dim oExcel As New Workbook
        ' Currency format with two decimals and the euro sign, applied to every amount column from
        ' G to O.
        Dim FormatoFecha As String = "#,##0.00 ""€"""
        ' Colorrojo is the fill for column J of persons whose parliament trienios are accrued
        ' month by month below.
        Dim Colorrojo As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 255, 0, 0)
        Dim Colorverdec As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 146, 208, 80)
        Dim Coloramarillo As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 255, 255, 0)
        Dim Cologverdeo As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 0, 176, 80)
        Dim Colornaranja As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 255, 192, 0)
        Dim Colorazul As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 0, 176, 240)
        Dim ColorMorado As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 112, 45, 160)
        Dim f2ce0a As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 255, 242, 204)
        Dim ddebf7 As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 198, 224, 180)
        Dim Colornaranjaclaro As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 244, 176, 132)
        Dim ColorGrisCLaro As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 192, 192, 192)
        Dim colorgris As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 231, 230, 230)
        Dim Colorrojomedio As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 192, 80, 77)

        ' The template is the stored file of PLANTILLAS code PLARETFON, read as Xls; data rows are
        ' written over its first sheet from row 2 down.
        Dim document As Byte() = bd.PLANTILLAS.Where(Function(x) x.CODIGO = "PLARETFON").First.FICHEROS.FICHERO
        oExcel.LoadDocument(document, DevExpress.Spreadsheet.DocumentFormat.Xls)

        oExcel.Worksheets(0).Name = "RETRIBUCIONES  AÑO" & año.ToString

        ' idbaja holds the id of SITNOM.ACUMULADA, so only accumulated ordinary (TIPONOM.S)
        ' payrolls of año count towards payment in kind.
        Dim idbaja = (From x In bd.ENUMERACIONES.Where(Function(x) x.CODIGO = "SITNOM.ACUMULADA")).First.IDENUMERACION
        Dim idnominaordinaria = (From x In bd.ENUMERACIONES.Where(Function(x) x.CODIGO = "TIPONOM.S")).First.IDENUMERACION

        'coger las nominas generadas en el año en curso
        Dim Nominasaño = (From c In bd.NOMINAS.Where(Function(c) c.IDSITUACIONNOMINA = idbaja And c.IDTIPO = idnominaordinaria And c.AÑO = año)).Select(Function(c) c.IDNOMINAS).ToList

        ' i is raised before each row is written, so the first person lands on row 2.
        Dim i As Integer = 1

        ' ToList reads all persons first; each row then reads navigation properties of its own
        ' person.
        For Each coordinador In (From x In bd.PERSONAS.Where(Function(x) x.FECHAALTA <= finanual And (x.FECHABAJA Is Nothing OrElse (x.FECHABAJA >= inicioanual And x.FECHABAJA <= finanual19)) And x.IDTIPO <> idACTIVO And x.IDTIPO <> idDIPASIG)).OrderBy(Function(x) x.APELLIDOS).ThenBy(Function(x) x.NOMBRE).ToList
            i += 1


            ' Payment in kind is the sum of TOTALPAGOESPECIE over the person's payslips of those
            ' payrolls, 0 when there are none.
            Dim TotalPagoenespecie = coordinador.NOMINATRABAJADORCABECERA.Where(Function(x) Nominasaño.Contains(x.IDNOMINAS)).Sum(Function(x) x.TOTALPAGOESPECIE)

            ' Columns A to D hold fixed person data; E is cleared and F is left untouched when the
            ' person has no department.
            oExcel.Worksheets(0).Cells("A" & i.ToString).Value = coordinador.NIF
            oExcel.Worksheets(0).Cells("B" & i.ToString).Value = coordinador.APELLIDOSNOMBRE
            oExcel.Worksheets(0).Cells("C" & i.ToString).Value = coordinador.SEXO.DESCRIPCION
            oExcel.Worksheets(0).Cells("D" & i.ToString).Value = coordinador.TIPOPERSONAL.DESCRIPCION
            oExcel.Worksheets(0).Cells("E" & i.ToString).Value = ""
            If coordinador.IDDEPARTAMENTO.HasValue Then oExcel.Worksheets(0).Cells("F" & i.ToString).Value = coordinador.DEPARTAMENTO.DESCRIPCION
            oExcel.Worksheets(0).Cells("G" & i.ToString).Value = coordinador.CORREOELECTRONICO

            ' Post choice, in this order: a post starting exactly on dJulio, else one starting
            ' exactly on dEnero, else the first one starting between dJulio and dJunio inclusive.
            ' Failing those, any post in the database, of any person, starting on dJulio with the
            ' IDTIPOPUESTOTRABAJO of the person's last post. esiae records whether a post was
            ' found and gates every amount below.
            Dim esiae As Boolean = False
            esiae = coordinador.PUESTOSTRABAJO.Any(Function(x) x.FECHAINICIO = dJulio)
            Dim gtb As bdParlamento.PUESTOSTRABAJO

            If esiae Then
                gtb = (From x In coordinador.PUESTOSTRABAJO Where x.FECHAINICIO = dJulio).First
            Else
                esiae = (From x In coordinador.PUESTOSTRABAJO Where x.FECHAINICIO = dEnero).Any
                If esiae Then
                    gtb = (From x In coordinador.PUESTOSTRABAJO Where x.FECHAINICIO = dEnero).First
                Else
                    esiae = (From x In coordinador.PUESTOSTRABAJO Where (x.FECHAINICIO >= dJulio And x.FECHAINICIO <= dJunio)).Any
                    If esiae Then
                        gtb = (From x In coordinador.PUESTOSTRABAJO Where (x.FECHAINICIO >= dJulio And x.FECHAINICIO <= dJunio)).First
                    Else

                        Dim idsituacion As Integer
                        ' Last throws when the person has no posts, and that ends the whole
                        ' report.
                        idsituacion = coordinador.PUESTOSTRABAJO.Last.IDTIPOPUESTOTRABAJO

                        esiae = (From x In bd.PUESTOSTRABAJO Where x.FECHAINICIO = dJulio And x.IDTIPOPUESTOTRABAJO = idsituacion).Any
                        If esiae Then
                            gtb = (From x In bd.PUESTOSTRABAJO Where x.FECHAINICIO = dJulio And x.IDTIPOPUESTOTRABAJO = idsituacion).First
                        End If
                    End If
                End If
            End If

            'Productividad
            Dim importeProductividad As Double = 0.0
            'trienios
            Dim TrieniosAdministracion As Double = 0.0
            Dim TrieniosParlamento As Double = 0.0
            Dim Fas As Double = 0.0

            ' Without a post, productivity, both trienio amounts and Fas stay 0 for the row.
            If esiae Then

                ' Annual productivity from the post's concepts: ordinary ones count 12 months and
                ' extra ones 2 payments; a concept of 100 and an extra of 50 give 1200 + 100 =
                ' 1300.
                For Each det In gtb.CONCEPTOSPUESTOSDETRABAJO
                    If Not det.EXTRA Then
                        importeProductividad += CDbl(det.IMPORTE * 12)
                    Else
                        importeProductividad += CDbl(det.IMPORTE * 2)
                    End If
                Next

                ' GRUP is the trimmed description of the person's group enumeration; the accrual
                ' below recognises only A1, A2, B, C1, C2 and E.
                Dim GRUP As String = bd.ENUMERACIONES.Where(Function(x) x.IDENUMERACION = coordinador.IDGRUPOFUNCIONARIO).First.DESCRIPCION.Trim
                Dim impto As Double = 0.0

                ' A non-zero fixed administration trienio amount is taken as 12 monthly plus 2
                ' extra payments of the stored amounts; otherwise the counts per group are
                ' multiplied by the rates. Either value is replaced after the parliament block.
                If CBool(coordinador.IMPORTETRIENIOADMINISTRACION) Then

                    impto = CDbl(coordinador.IMPORTETRIENIOADMINISTRACION * 12)

                    Dim sumaacumulada As Double? = coordinador.IMPORTETRIENIOADMINISTRACIONPAGAEXTRA * 2
                    Dim sumaAcumuladaextra As Double? = impto + sumaacumulada

                    TrieniosAdministracion = sumaAcumuladaextra

                Else

                    ' ta1 multiplies each group's administration count by its monthly rate and ta
                    ' by its extra rate; the annual total is ta1 × 12 + ta × 2.
                    Dim ta1 = (valoresinicioanual.TRIADMA1 * coordinador.TRIENIOSADMINISTRACIONA1) + (valoresinicioanual.TRIADMA2 * coordinador.TRIENIOSADMINISTRACIONA2) + (valoresinicioanual.TRIADMB * coordinador.TRIENIOSADMINISTRACIONB) + (valoresinicioanual.TRIADMC1 * coordinador.TRIENIOSADMINISTRACIONC1) + (valoresinicioanual.TRIADMC2 * coordinador.TRIENIOSADMINISTRACIONC2) + (valoresinicioanual.TRIADME * coordinador.TRIENIOSADMINISTRACIONE)
                    Dim ta = (valoresinicioanual.TRIADMA1X * coordinador.TRIENIOSADMINISTRACIONA1) + (valoresinicioanual.TRIADMA2X * coordinador.TRIENIOSADMINISTRACIONA2) + (valoresinicioanual.TRIADMBX * coordinador.TRIENIOSADMINISTRACIONB) + (valoresinicioanual.TRIADMC1X * coordinador.TRIENIOSADMINISTRACIONC1) + (valoresinicioanual.TRIADMC2X * coordinador.TRIENIOSADMINISTRACIONC2) + (valoresinicioanual.TRIADMEX * coordinador.TRIENIOSADMINISTRACIONE)

                    Dim toal = ta1 * 12
                    Dim toma = ta * 2

                    Dim tta = toal + toma

                    TrieniosAdministracion = CDbl(tta)

                End If

                ' Accrual case: the trienio fulfilment date falls in año + 3 and the person joined
                ' before año. Column J turns red and the count of the person's own group drops by
                ' one, so the new trienio is added month by month instead.
                If coordinador.FECHACUMPLIMIENTOTRIENIO.HasValue AndAlso coordinador.FECHACUMPLIMIENTOTRIENIO.Value.Year = año + 3 And coordinador.FECHAALTA.Value.Year < año Then
                    oExcel.Worksheets(0).Cells("J" & i.ToString).Fill.BackgroundColor = Colorrojo
                    Dim a1, a2, a32, c1, c2, e As Integer
                    a1 = coordinador.TRIENIOSPARLAMENTOA1
                    a2 = coordinador.TRIENIOSPARLAMENTOA2
                    a32 = coordinador.TRIENIOSPARLAMENTOB
                    c1 = coordinador.TRIENIOSPARLAMENTOC1
                    c2 = coordinador.TRIENIOSPARLAMENTOC2
                    e = coordinador.TRIENIOSPARLAMENTOE

                    ' Only the person's own group loses a trienio; the other groups keep their
                    ' full counts in every month.
                    Select Case GRUP
                        Case "A1"
                            a1 -= 1
                        Case "A2"
                            a2 -= 1
                        Case "B"
                            a32 -= 1
                        Case "C1"
                            c1 -= 1
                        Case "C2"
                            c2 -= 1
                        Case "E"
                            e -= 1

                    End Select

                    ' Twelve months, each adding every group's monthly amount; months 6 and 12
                    ' also add the extra pay.
                    For ja = 1 To 12

                        Dim proporcional As Double = 0
                        Dim proporcional2 As Double = 0
                        ' Month length is fixed: 31 for the listed months, 28 for February even in
                        ' leap years, 30 otherwise.
                        Dim diasmes As Integer = 30

                        Select Case ja
                            Case 1, 3, 5, 7, 8, 10, 12
                                diasmes = 31
                            Case 2
                                diasmes = 28
                        End Select

                        ' Share of the new trienio: 0 before the fulfilment month, the fraction of
                        ' remaining days within it, and 1 after it. Fulfilment on day 10 of a
                        ' 30-day month gives (30 - 10 + 1) / 30 = 0.7. proporcional2 is 1 only
                        ' after that month, so an extra pay in the fulfilment month itself gets no
                        ' share.
                        If ja < coordinador.FECHACUMPLIMIENTOTRIENIO.Value.Month Then
                        ElseIf ja = coordinador.FECHACUMPLIMIENTOTRIENIO.Value.Month Then
                            proporcional = (diasmes - coordinador.FECHACUMPLIMIENTOTRIENIO.Value.Day + 1) / diasmes
                        Else
                            proporcional += 1
                            proporcional2 += 1
                        End If

                        ' The cases differ only in which group's count takes the share; a GRUP
                        ' outside these six matches no case, so every month adds nothing and
                        ' TrieniosParlamento stays 0.
                        Select Case GRUP
                            Case "A1"
                                Dim pa1 = (valoresinicioanual.TRIPARA1 * (a1 + proporcional))
                                Dim pa2 = (valoresinicioanual.TRIPARA2 * a2)
                                Dim tpa = pa1 + pa2

                                Dim pb = (valoresinicioanual.TRIPARB * a32)
                                Dim pc1 = (valoresinicioanual.TRIPARC1 * c1)
                                Dim pc2 = (valoresinicioanual.TRIPARC2 * c2)
                                Dim pe = (valoresinicioanual.TRIPARE * e)

                                TrieniosParlamento += tpa + pb + pc1 + pc2 + pe

                                ' In months 6 and 12 the extra rates (the X columns) are applied
                                ' with proporcional2 in place of proporcional.
                                If ja = 6 Or ja = 12 Then
                                    Dim pa1x = (valoresinicioanual.TRIPARA1X * (a1 + proporcional2))
                                    Dim pa2x = (valoresinicioanual.TRIPARA2X * a2)
                                    Dim tpax = pa1x + pa2x

                                    Dim pbx = (valoresinicioanual.TRIPARBX * a32)
                                    Dim pc1x = (valoresinicioanual.TRIPARC1X * c1)
                                    Dim pc2x = (valoresinicioanual.TRIPARC2X * c2)
                                    Dim pex = (valoresinicioanual.TRIPAREX * e)

                                    TrieniosParlamento += tpax + pbx + pc1x + pc2x + pex

                                End If

                            Case "A2"
                                Dim pa1 = (valoresinicioanual.TRIPARA1 * a1)
                                Dim pa2 = (valoresinicioanual.TRIPARA2 * (a2 + proporcional))
                                Dim tpa = pa1 + pa2

                                Dim pb = (valoresinicioanual.TRIPARB * a32)
                                Dim pc1 = (valoresinicioanual.TRIPARC1 * c1)
                                Dim pc2 = (valoresinicioanual.TRIPARC2 * c2)
                                Dim pe = (valoresinicioanual.TRIPARE * e)

                                TrieniosParlamento += tpa + pb + pc1 + pc2 + pe

                                If ja = 6 Or ja = 12 Then

                                    Dim pa1x = (valoresinicioanual.TRIPARA1X * a1)
                                    Dim pa2x = (valoresinicioanual.TRIPARA2X * (a2 + proporcional2))
                                    Dim tpax = pa1x + pa2x

                                    Dim pbx = (valoresinicioanual.TRIPARBX * a32)
                                    Dim pc1x = (valoresinicioanual.TRIPARC1X * c1)
                                    Dim pc2x = (valoresinicioanual.TRIPARC2X * c2)
                                    Dim pex = (valoresinicioanual.TRIPAREX * e)

                                    TrieniosParlamento += tpax + pbx + pc1x + pc2x + pex

                                End If
                            Case "B"
                                Dim pa1 = (valoresinicioanual.TRIPARA1 * a1)
                                Dim pa2 = (valoresinicioanual.TRIPARA2 * a2)
                                Dim tpa = pa1 + pa2

                                Dim pb = (valoresinicioanual.TRIPARB * (a32 + proporcional))
                                Dim pc1 = (valoresinicioanual.TRIPARC1 * c1)
                                Dim pc2 = (valoresinicioanual.TRIPARC2 * c2)
                                Dim pe = (valoresinicioanual.TRIPARE * e)

                                TrieniosParlamento += tpa + pb + pc1 + pc2 + pe

                                If ja = 6 Or ja = 12 Then

                                    Dim pa1x = (valoresinicioanual.TRIPARA1X * a1)
                                    Dim pa2x = (valoresinicioanual.TRIPARA2X * a2)
                                    Dim tpax = pa1x + pa2x

                                    Dim pbx = (valoresinicioanual.TRIPARBX * (a32 + proporcional2))
                                    Dim pc1x = (valoresinicioanual.TRIPARC1X * c1)
                                    Dim pc2x = (valoresinicioanual.TRIPARC2X * c2)
                                    Dim pex = (valoresinicioanual.TRIPAREX * e)

                                    TrieniosParlamento += tpax + pbx + pc1x + pc2x + pex

                                End If
                            Case "C1"
                                Dim pa1 = (valoresinicioanual.TRIPARA1 * a1)
                                Dim pa2 = (valoresinicioanual.TRIPARA2 * a2)
                                Dim tpa = pa1 + pa2

                                Dim pb = (valoresinicioanual.TRIPARB * a32)
                                Dim pc1 = (valoresinicioanual.TRIPARC1 * (c1 + proporcional))
                                Dim pc2 = (valoresinicioanual.TRIPARC2 * c2)
                                Dim pe = (valoresinicioanual.TRIPARE * e)

                                TrieniosParlamento += tpa + pb + pc1 + pc2 + pe

                                If ja = 6 Or ja = 12 Then

                                    Dim pa1x = (valoresinicioanual.TRIPARA1X * a1)
                                    Dim pa2x = (valoresinicioanual.TRIPARA2X * a2)
                                    Dim tpax = pa1x + pa2x

                                    Dim pbx = (valoresinicioanual.TRIPARBX * a32)
                                    Dim pc1x = (valoresinicioanual.TRIPARC1X * (c1 + proporcional2))
                                    Dim pc2x = (valoresinicioanual.TRIPARC2X * c2)
                                    Dim pex = (valoresinicioanual.TRIPAREX * e)

                                    TrieniosParlamento += tpax + pbx + pc1x + pc2x + pex

                                End If

                            Case "C2"
                                Dim pa1 = (valoresinicioanual.TRIPARA1 * a1)
                                Dim pa2 = (valoresinicioanual.TRIPARA2 * a2)
                                Dim tpa = pa1 + pa2

                                Dim pb = (valoresinicioanual.TRIPARB * a32)
                                Dim pc1 = (valoresinicioanual.TRIPARC1 * c1)
                                Dim pc2 = (valoresinicioanual.TRIPARC2 * (c2 + proporcional))
                                Dim pe = (valoresinicioanual.TRIPARE * e)

                                TrieniosParlamento += tpa + pb + pc1 + pc2 + pe

                                If ja = 6 Or ja = 12 Then

                                    Dim pa1x = (valoresinicioanual.TRIPARA1X * a1)
                                    Dim pa2x = (valoresinicioanual.TRIPARA2X * a2)
                                    Dim tpax = pa1x + pa2x

                                    Dim pbx = (valoresinicioanual.TRIPARBX * a32)
                                    Dim pc1x = (valoresinicioanual.TRIPARC1X * c1)
                                    Dim pc2x = (valoresinicioanual.TRIPARC2X * (c2 + proporcional2))
                                    Dim pex = (valoresinicioanual.TRIPAREX * e)

                                    TrieniosParlamento += tpax + pbx + pc1x + pc2x + pex

                                End If


                            Case "E"
                                Dim pa1 = (valoresinicioanual.TRIPARA1 * a1)
                                Dim pa2 = (valoresinicioanual.TRIPARA2 * a2)
                                Dim tpa = pa1 + pa2

                                Dim pb = (valoresinicioanual.TRIPARB * a32)
                                Dim pc1 = (valoresinicioanual.TRIPARC1 * c1)
                                Dim pc2 = (valoresinicioanual.TRIPARC2 * c2)
                                Dim pe = (valoresinicioanual.TRIPARE * (e + proporcional))

                                TrieniosParlamento += tpa + pb + pc1 + pc2 + pe

                                If ja = 6 Or ja = 12 Then

                                    Dim pa1x = (valoresinicioanual.TRIPARA1X * a1)
                                    Dim pa2x = (valoresinicioanual.TRIPARA2X * a2)
                                    Dim tpax = pa1x + pa2x

                                    Dim pbx = (valoresinicioanual.TRIPARBX * a32)
                                    Dim pc1x = (valoresinicioanual.TRIPARC1X * c1)
                                    Dim pc2x = (valoresinicioanual.TRIPARC2X * c2)
                                    Dim pex = (valoresinicioanual.TRIPAREX * (e + proporcional2))

                                    TrieniosParlamento += tpax + pbx + pc1x + pc2x + pex

                                End If
                        End Select


                    Next
                Else
                    ' Without accrual, parliament trienios are the stored counts times the rates,
                    ' monthly total × 12 plus extra total × 2; 3 B trienios at 20 monthly and 22
                    ' extra give 720 + 132 = 852.
                    Dim pa1 = (valoresinicioanual.TRIPARA1 * coordinador.TRIENIOSPARLAMENTOA1)
                    Dim pa2 = (valoresinicioanual.TRIPARA2 * coordinador.TRIENIOSPARLAMENTOA2)
                    Dim tpa = pa1 + pa2

                    Dim pb = (valoresinicioanual.TRIPARB * coordinador.TRIENIOSPARLAMENTOB)
                    Dim pc1 = (valoresinicioanual.TRIPARC1 * coordinador.TRIENIOSPARLAMENTOC1)
                    Dim pc2 = (valoresinicioanual.TRIPARC2 * coordinador.TRIENIOSPARLAMENTOC2)
                    Dim pe = (valoresinicioanual.TRIPARE * coordinador.TRIENIOSPARLAMENTOE)

                    Dim pa1x = (valoresinicioanual.TRIPARA1X * coordinador.TRIENIOSPARLAMENTOA1)
                    Dim pa2x = (valoresinicioanual.TRIPARA2X * coordinador.TRIENIOSPARLAMENTOA2)
                    Dim tpax = pa1x + pa2x

                    Dim pbx = (valoresinicioanual.TRIPARBX * coordinador.TRIENIOSPARLAMENTOB)
                    Dim pc1x = (valoresinicioanual.TRIPARC1X * coordinador.TRIENIOSPARLAMENTOC1)
                    Dim pc2x = (valoresinicioanual.TRIPARC2X * coordinador.TRIENIOSPARLAMENTOC2)
                    Dim pex = (valoresinicioanual.TRIPAREX * coordinador.TRIENIOSPARLAMENTOE)

                    Dim preferida = ((tpa + pb + pc1 + pc2 + pe) * 12) + ((tpax + pbx + pc1x + pc2x + pex) * 2)

                    TrieniosParlamento = preferida
                End If

                ' Whenever a post was found, administration trienios are recomputed here from
                ' counts and rates, and this value is the one written to column I. For example, 2
                ' A1 trienios at 40 monthly and 45 extra give 960 + 180 = 1140.
                TrieniosAdministracion = CDbl((((coordinador.TRIENIOSADMINISTRACIONA1 * valoresinicioanual.TRIADMA1) + (coordinador.TRIENIOSADMINISTRACIONA2 * valoresinicioanual.TRIADMA2) + (coordinador.TRIENIOSADMINISTRACIONB * valoresinicioanual.TRIADMB) + (coordinador.TRIENIOSADMINISTRACIONC1 * valoresinicioanual.TRIADMC1) + (coordinador.TRIENIOSADMINISTRACIONC2 * valoresinicioanual.TRIADMC2) + (coordinador.TRIENIOSADMINISTRACIONE * valoresinicioanual.TRIADME)) * 12) + (((coordinador.TRIENIOSADMINISTRACIONA1 * valoresinicioanual.TRIADMA1X) + (coordinador.TRIENIOSADMINISTRACIONA2 * valoresinicioanual.TRIADMA2X) + (coordinador.TRIENIOSADMINISTRACIONB * valoresinicioanual.TRIADMBX) + (coordinador.TRIENIOSADMINISTRACIONC1 * valoresinicioanual.TRIADMC1X) + (coordinador.TRIENIOSADMINISTRACIONC2 * valoresinicioanual.TRIADMC2X) + (coordinador.TRIENIOSADMINISTRACIONE * valoresinicioanual.TRIADMEX)) * 2))

                ' Trienio differences recorded for año: TIPO A uses administration rates and P
                ' parliament rates. DESCRIPCION holds the origin group in its first two characters
                ' and the destination group in characters 4 and 5, both trimmed, so "C1 A2" and "B
                ' C1" both parse.
                Dim diferencias = coordinador.DIFERENCIATRIENIOS.Where(Function(x) x.AÑO = año).ToList

                For Each dif In diferencias
                    Dim importeorigen As Double = 0
                    Dim importedestino As Double = 0
                    Dim importeorigenextra As Double = 0
                    Dim importedestinoextra As Double = 0
                    Dim importeanualorigen As Double = 0
                    Dim importeanualdestino As Double = 0
                    Dim diferenciames As Double = 0
                    Dim diferenciaanual As Double = 0
                    Dim diferenciaextra As Double = 0

                    If dif.TIPO = "A" Then
                        Select Case dif.DESCRIPCION.Substring(0, 2).Trim
                            Case "A1"
                                importeorigen = CDbl(valoresinicioanual.TRIADMA1)
                                importeorigenextra = CDbl(valoresinicioanual.TRIADMA1X)
                            Case "A2"
                                importeorigen = CDbl(valoresinicioanual.TRIADMA2)
                                importeorigenextra = CDbl(valoresinicioanual.TRIADMA2X)
                            Case "B"
                                importeorigen = CDbl(valoresinicioanual.TRIADMB)
                                importeorigenextra = CDbl(valoresinicioanual.TRIADMBX)
                            Case "C1"
                                importeorigen = CDbl(valoresinicioanual.TRIADMC1)
                                importeorigenextra = CDbl(valoresinicioanual.TRIADMC1X)
                            Case "C2"
                                importeorigen = CDbl(valoresinicioanual.TRIADMC2)
                                importeorigenextra = CDbl(valoresinicioanual.TRIADMC2X)
                            Case "E"
                                importeorigen = CDbl(valoresinicioanual.TRIADME)
                                importeorigenextra = CDbl(valoresinicioanual.TRIADMEX)
                        End Select

                        ' Substring(3, 2) needs a description of at least five characters; a
                        ' shorter one throws.
                        Select Case dif.DESCRIPCION.Substring(3, 2).Trim
                            Case "A1"
                                importedestino = CDbl(valoresinicioanual.TRIADMA1)
                                importedestinoextra = CDbl(valoresinicioanual.TRIADMA1X)
                            Case "A2"
                                importedestino = CDbl(valoresinicioanual.TRIADMA2)
                                importedestinoextra = CDbl(valoresinicioanual.TRIADMA2X)
                            Case "B"
                                importedestino = CDbl(valoresinicioanual.TRIADMB)
                                importedestinoextra = CDbl(valoresinicioanual.TRIADMBX)
                            Case "C1"
                                importedestino = CDbl(valoresinicioanual.TRIADMC1)
                                importedestinoextra = CDbl(valoresinicioanual.TRIADMC1X)
                            Case "C2"
                                importedestino = CDbl(valoresinicioanual.TRIADMC2)
                                importedestinoextra = CDbl(valoresinicioanual.TRIADMC2X)
                            Case "E"
                                importedestino = CDbl(valoresinicioanual.TRIADME)
                                importedestinoextra = CDbl(valoresinicioanual.TRIADMEX)
                        End Select
                    End If

                    If dif.TIPO = "P" Then
                        Select Case dif.DESCRIPCION.Substring(0, 2).Trim
                            Case "A1"
                                importeorigen = CDbl(valoresinicioanual.TRIPARA1)
                                importeorigenextra = CDbl(valoresinicioanual.TRIPARA1X)
                            Case "A2"
                                importeorigen = CDbl(valoresinicioanual.TRIPARA2)
                                importeorigenextra = CDbl(valoresinicioanual.TRIPARA2X)
                            Case "B"
                                importeorigen = CDbl(valoresinicioanual.TRIPARB)
                                importeorigenextra = CDbl(valoresinicioanual.TRIPARBX)
                            Case "C1"
                                importeorigen = CDbl(valoresinicioanual.TRIPARC1)
                                importeorigenextra = CDbl(valoresinicioanual.TRIPARC1X)
                            Case "C2"
                                importeorigen = CDbl(valoresinicioanual.TRIPARC2)
                                importeorigenextra = CDbl(valoresinicioanual.TRIPARC2X)
                            Case "E"
                                importeorigen = CDbl(valoresinicioanual.TRIPARE)
                                importeorigenextra = CDbl(valoresinicioanual.TRIPAREX)
                        End Select

                        Select Case dif.DESCRIPCION.Substring(3, 2).Trim
                            Case "A1"
                                importedestino = CDbl(valoresinicioanual.TRIPARA1)
                                importedestinoextra = CDbl(valoresinicioanual.TRIPARA1X)
                            Case "A2"
                                importedestino = CDbl(valoresinicioanual.TRIPARA2)
                                importedestinoextra = CDbl(valoresinicioanual.TRIPARA2X)
                            Case "B"
                                importedestino = CDbl(valoresinicioanual.TRIPARB)
                                importedestinoextra = CDbl(valoresinicioanual.TRIPARBX)
                            Case "C1"
                                importedestino = CDbl(valoresinicioanual.TRIPARC1)
                                importedestinoextra = CDbl(valoresinicioanual.TRIPARC1X)
                            Case "C2"
                                importedestino = CDbl(valoresinicioanual.TRIPARC2)
                                importedestinoextra = CDbl(valoresinicioanual.TRIPARC2X)
                            Case "E"
                                importedestino = CDbl(valoresinicioanual.TRIPARE)
                                importedestinoextra = CDbl(valoresinicioanual.TRIPAREX)
                        End Select
                    End If

                    ' Each difference is (origin − destination) × NUMEROTRIENIOS, rounded to cents
                    ' with halves away from zero, then counted as 12 months plus 2 extras. With
                    ' rates 40/35, extras 45/38 and 2 trienios that gives 10 and 14, adding 120 +
                    ' 28 = 148. An unknown group counts as 0 on its side, and any other TIPO adds
                    ' nothing.
                    diferenciaextra = Math.Round((importeorigenextra - importedestinoextra) * dif.NUMEROTRIENIOS.Value, 2, MidpointRounding.AwayFromZero)
                    diferenciames = Math.Round((importeorigen - importedestino) * dif.NUMEROTRIENIOS.Value, 2, MidpointRounding.AwayFromZero)
                    Fas = Fas + diferenciames * 12 + diferenciaextra * 2
                Next
            Else
                Dim sinpuesto As String = ""
            End If

            oExcel.Worksheets(0).Cells("G" & i.ToString).Value = importeProductividad
            oExcel.Worksheets(0).Cells("G" & i.ToString).NumberFormat = FormatoFecha

            oExcel.Worksheets(0).Cells("H" & i.ToString).Value = TotalPagoenespecie
            oExcel.Worksheets(0).Cells("H" & i.ToString).NumberFormat = FormatoFecha

            ' I, J and K take administration trienios, parliament trienios and the difference
            ' total Fas, all 0 when no post was found.
            oExcel.Worksheets(0).Cells("I" & i.ToString).Value = TrieniosAdministracion
            oExcel.Worksheets(0).Cells("I" & i.ToString).NumberFormat = FormatoFecha

            oExcel.Worksheets(0).Cells("J" & i.ToString).Value = TrieniosParlamento
            oExcel.Worksheets(0).Cells("J" & i.ToString).NumberFormat = FormatoFecha

            oExcel.Worksheets(0).Cells("K" & i.ToString).Value = Fas
            oExcel.Worksheets(0).Cells("K" & i.ToString).NumberFormat = FormatoFecha

            ' L and M sum IMPORTE over the person's incidences with the PRODUCTIVIDAD and FONDO
            ' ACCION SOCIAL concepts, with no filter by year or payroll.
            oExcel.Worksheets(0).Cells("L" & i.ToString).Value = (From x In coordinador.INCIDENCIAS Where x.IDCONCEPTOGENERAL = idPRODUCT).Sum(Function(x) x.IMPORTE)
            oExcel.Worksheets(0).Cells("L" & i.ToString).NumberFormat = FormatoFecha

            oExcel.Worksheets(0).Cells("M" & i.ToString).Value = (From x In coordinador.INCIDENCIAS Where x.IDCONCEPTOGENERAL = idFAS).Sum(Function(x) x.IMPORTE)
            oExcel.Worksheets(0).Cells("M" & i.ToString).NumberFormat = FormatoFecha

            Dim eshaynominas As Boolean
            ' Accruals of key CLAVDEV.A for exercise año that have no payroll, matched to the
            ' person through the perceptor's NIF; the Sum runs only when Any finds one, otherwise
            ' N gets 0.
            eshaynominas = bd.DEVENGOS.Any(Function(x) (x.PERCEPTORES.NIFPERCEPTOR = coordinador.NIF And x.IDNOMINA Is Nothing) And x.IDCLAVE = idCDEVENGA And x.EJERCICIO = año)
            Dim importedevenado As Double = 0

            If eshaynominas Then
                importedevenado = CDbl(bd.DEVENGOS.Where(Function(x) (x.PERCEPTORES.NIFPERCEPTOR = coordinador.NIF And x.IDNOMINA Is Nothing) And x.IDCLAVE = idCDEVENGA And x.EJERCICIO = año).Sum(Function(x) x.PERCEPCIONESINTEGRAS))
            End If

            oExcel.Worksheets(0).Cells("N" & i.ToString).Value = importedevenado
            oExcel.Worksheets(0).Cells("N" & i.ToString).NumberFormat = FormatoFecha

            ' O totals G to N of the row with a spreadsheet formula, so it follows later edits of
            ' those cells.
            oExcel.Worksheets(0).Cells("O" & i.ToString).Formula = "=SUMA(G" & i.ToString & ":N" & i.ToString & ")"
            oExcel.Worksheets(0).Cells("O" & i.ToString).NumberFormat = FormatoFecha

        Next

        ' The workbook is saved as Xls to a fixed file path, replacing any earlier file; if the
        ' folder does not exist, the write throws.
        System.IO.File.WriteAllBytes("c:\tmp\RETRIBUCIONESPARAELFONDO2017.xls", oExcel.SaveDocument(DevExpress.Spreadsheet.DocumentFormat.Xls))
    End Sub

End Module
