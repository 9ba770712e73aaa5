' Turns each data row of the aids workbook's first sheet into one personal letter and one queued
' mail. The row's amounts and the form's dates fill a letter item. The item is merged with the
' chosen template into a PDF, which is stored as a FICHEROS row. A CORREOS row then points at that
' file by id. Enumerations, the mail account and the templates are looked up with First, so a
' missing code throws before or during the loop.
Imports bdParlamento
Imports GestionParlamento.CombinacionCorrespondencia

''' <summary>
''' ucEnvioFondoProvisional's provisional or definitive send (moved unchanged out of its click handler so that it runs
''' without WPF): a PDF letter (template CARFONDO, or CARFONDODE when definitive) stored in FICHEROS and a CORREOS row
''' from account COMISION for each row of the aids workbook; the form's days and check boxes come in as arguments.
''' </summary>
Public Module EnvioFondoSocial

    Public Sub EnviaCartasFondoSocial(bd As parlamentoEntities, workbook As DevExpress.Spreadsheet.Workbook, DiaInicio As String, DiaFin As String, DiaEscrito As String, EnvioReal As Boolean, Definitivo As Boolean)
        Dim CORFONDEFECTO As String = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CORFON.DEFECTO").DESCRIPCION

        Dim fondoprovisional = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPFIC.FONDOPRO").IDENUMERACION
        Dim IDCta = bd.CUENTASCORREO.First(Function(x) x.CODIGO = "COMISION").IDCUENTA


        ' Row 1 is read as the header. The upper bound goes three rows past the used range's row
        ' count, so with 10 used rows it reads rows 2 to 13. The H and B checks below drop the
        ' extra rows.
        For i = 2 To workbook.Worksheets(0).GetUsedRange().RowCount + 3

            ' A row whose total in column H reads as zero gets neither a letter nor a mail.
            If workbook.Worksheets(0).Cells("H" & i.ToString.Trim).Value.NumericValue = 0 Then

            Else
                ' A row with an empty name in column B is skipped as well.
                If workbook.Worksheets(0).Cells("B" & i.ToString.Trim).Value.ToString = "" Then


                Else
                    ' The merge function takes a list, so each row gets its own one-item list, and
                    ' each PDF holds exactly one letter.
                    Dim listadoCertificados As New List(Of CombinacionCorrespondenciaCartaFondoSocial)
                    Dim ti = New System.Globalization.CultureInfo("es-ES", False).TextInfo


                    Dim itemCarta = New CombinacionCorrespondenciaCartaFondoSocial

                    listadoCertificados.Add(itemCarta)
                    itemCarta.DiaInicio = DiaInicio
                    itemCarta.DiaFin = DiaFin
                    itemCarta.DiaEscrito = DiaEscrito
                    itemCarta.DNI = workbook.Worksheets(0).Cells("A" & i.ToString.Trim).Value.ToString

                    Dim id As String
                    If itemCarta.DNI = "00000000T" Then id = "parate"
                    itemCarta.ApellidosNombre = workbook.Worksheets(0).Cells("B" & i.ToString.Trim).Value.ToString
                    ' Each amount is formatted with "n2" in the current culture. When the cell is
                    ' empty, the next line replaces it with zero in the same format, so the letter
                    ' never shows a blank amount.
                    itemCarta.AyudaCaracterGeneral = workbook.Worksheets(0).Cells("C" & i.ToString.Trim).Value.NumericValue.ToString("n2")
                    If workbook.Worksheets(0).Cells("C" & i.ToString.Trim).Value.ToString = "" Then itemCarta.AyudaCaracterGeneral = (0).ToString("n2")
                    itemCarta.AyudaDescendientes = workbook.Worksheets(0).Cells("D" & i.ToString.Trim).Value.NumericValue.ToString("n2")
                    If workbook.Worksheets(0).Cells("D" & i.ToString.Trim).Value.ToString = "" Then itemCarta.AyudaDescendientes = (0).ToString("n2")
                    itemCarta.AyudaAtencionPersonasDiscapacitada = workbook.Worksheets(0).Cells("E" & i.ToString.Trim).Value.NumericValue.ToString("n2")
                    If workbook.Worksheets(0).Cells("E" & i.ToString.Trim).Value.ToString = "" Then itemCarta.AyudaAtencionPersonasDiscapacitada = (0).ToString("n2")
                    itemCarta.AyudaCaracterExcepcional = workbook.Worksheets(0).Cells("F" & i.ToString.Trim).Value.NumericValue.ToString("n2")
                    If workbook.Worksheets(0).Cells("F" & i.ToString.Trim).Value.ToString = "" Then itemCarta.AyudaCaracterExcepcional = (0).ToString("n2")
                    itemCarta.AyudaPersonalDiscapacidad = workbook.Worksheets(0).Cells("G" & i.ToString.Trim).Value.NumericValue.ToString("n2")
                    If workbook.Worksheets(0).Cells("G" & i.ToString.Trim).Value.ToString = "" Then itemCarta.AyudaPersonalDiscapacidad = (0).ToString("n2")
                    itemCarta.TotalAyuda = workbook.Worksheets(0).Cells("H" & i.ToString.Trim).Value.NumericValue.ToString("n2")
                    If workbook.Worksheets(0).Cells("H" & i.ToString.Trim).Value.ToString = "" Then itemCarta.TotalAyuda = (0).ToString("n2")
                    Dim email As String = workbook.Worksheets(0).Cells("I" & i.ToString.Trim).Value.ToString
                    If EnvioReal = False Then email = workbook.Worksheets(0).Cells("K" & i.ToString.Trim).Value.ToString

                    ' CARFONDO is the default template and CARFONDODE replaces it for a definitive
                    ' send. Both are fetched again on every row.
                    Dim Plantilla = bd.PLANTILLAS.Where(Function(x) x.CODIGO = "CARFONDO").First
                    If Definitivo = True Then
                        Plantilla = bd.PLANTILLAS.Where(Function(x) x.CODIGO = "CARFONDODE").First

                    End If


                    Dim fusion(7) As Byte
                    ' The merge returns the PDF bytes, which replace the array declared above.
                    fusion = CombinacionCorrespondencia.Utilidades.FusionaPlantillaENPDF(Plantilla.FICHEROS.FICHERO, listadoCertificados)

                    ' The CUNOMI template is decoded as UTF-8 text to serve as the mail body. Its
                    ' $CUERPO$ marker is filled below with the provisional or definitive sentence.
                    Dim computedHtml = System.Text.Encoding.UTF8.GetString(bd.PLANTILLAS.Where(Function(x) x.CODIGO = "CUNOMI").First.FICHEROS.FICHERO)
                    Dim Fichero As New bdParlamento.FICHEROS()
                    Fichero.FICHERO = fusion
                    Fichero.IDTIPO = fondoprovisional
                    Fichero.NOMBREFICHERO = "fondo social provisional.pdf"
                    Fichero.DESCRIPCION = "CARTA FONDO SOCIAL PROVISIONAL"
                    If Definitivo = True Then
                        Fichero.NOMBREFICHERO = "fondo social definitivo.pdf"
                        Fichero.DESCRIPCION = "CARTA FONDO SOCIAL DEFINITIVO"
                    End If
                    Fichero.OBSERVACIONES = itemCarta.ApellidosNombre
                    bd.FICHEROS.AddObject(Fichero)
                    ' Saving here, before the mail is built, gives the file the key that
                    ' IDFICHEROADJUNTO copies below. It also writes any mails queued by earlier
                    ' rows, since SaveChanges persists every pending change in the context.
                    bd.SaveChanges()

                    Dim nuevocorreoENVIOINDIVIDUAL As New bdParlamento.CORREOS
                    With nuevocorreoENVIOINDIVIDUAL

                        If Definitivo = True Then
                            .ASUNTO = "Relación definifiva de ayudas concedidas en cada modalidad (Fondo de Acción Social 2025) "
                            .CUERPO = computedHtml.Replace("$CUERPO$", "Adjunto remitimos relación definitiva de ayudas concedidas en cada modalidad (Fondo de Acción Social 2025) ")
                        Else
                            .ASUNTO = " Relación provisional de ayudas concedidas en cada modalidad (Fondo de Acción Social 2025) "
                            .CUERPO = computedHtml.Replace("$CUERPO$", "Adjunto remitimos relación provisional de ayudas concedidas en cada modalidad (Fondo de Acción Social 2025) ")

                        End If


                        ' The attachment is referenced by file id rather than by a path.
                        .RUTAFICHEROADJUNTO = ""
                        .DESTINATARIO = email
                        .REMITENTE = "comisionfondosocial@camara.example"

                        .CODIGOAPLICACION = "CORREOSFONDOSOCIAL"
                        .IDFICHEROADJUNTO = Fichero.IDFICHERO

                        .IDCUENTA = IDCta
                        .FECHACREACION = Now

                    End With
                    ' The mail is only added here. It is written by the next row's file save or by
                    ' the final SaveChanges.
                    bd.CORREOS.AddObject(nuevocorreoENVIOINDIVIDUAL)

                End If


            End If
        Next


        ' This call persists the last row's mail, which no later file save would write.
        bd.SaveChanges()
    End Sub

End Module
