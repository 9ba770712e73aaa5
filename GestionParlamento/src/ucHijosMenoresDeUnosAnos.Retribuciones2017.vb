' Builds a yearly pay spreadsheet with one row per staff member, using the parlamentoEntities
' context and an .xls template stored in the database. RetribucionesTotales2017 first reads lookup
' IDs, the pay-rate row that starts the following January, and the IDs of the year's accumulated
' payrolls. It then walks the selected people in surname and name order. For each person it picks
' a job position through a cascade of start dates, turns that position's concepts and the person's
' trienio counts into annual amounts using the shared rate row d, and writes these with incident
' and integral-perception totals into columns G to O. The finished workbook is saved as an .xls
' file and opened; any failure closes the splash screen, shows the message and is rethrown.
Imports System.Data.Entity
Imports bd = bdParlamento
Imports bdParlamento
Imports DevExpress.Spreadsheet
Imports System.Drawing
Imports DevExpress.Office.Utils
Imports IO = System.IO

Imports DevExpress.Xpf.Editors.Settings

Imports tsw = zendaVex.modMensajes

Partial Public Class ucHijosMenoresDeUnosAnos
	Inherits System.Windows.Controls.UserControl


	''' <summary>
	''' año drives every date bound, the payroll filter and the sheet name, so the routine can run
	''' for any year whose reference rows exist.
	''' </summary>
	Private Shared Sub RetribucionesTotales2017(bd As bdParlamento.parlamentoEntities, año As Integer)
		' Reference dates of the year (for 2017: 1 July 2017, 1 January 2018, 30 June 2018), so 2018 and later reuse this routine.
		Dim dJulio As New Date(año, 7, 1), dEnero As New Date(año + 1, 1, 1), dJunio As New Date(año + 1, 6, 30)
		Try
			' Each First throws if its code or description is missing from the table; the Catch
			' below reports that to the user.
			Dim año2017 As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.ALTOCARGO").IDENUMERACION
			Dim año2018DG As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.DIPASIG").IDENUMERACION
			Dim prodNum As Integer = bd.CONCEPTOSGENERALES.First(Function(x) x.DESCRIPCION = "PRODUCTIVIDAD").IDCONCEPTOSGENERALES
			Dim fasNum As Integer = bd.CONCEPTOSGENERALES.First(Function(x) x.DESCRIPCION = "FONDO ACCION SOCIAL").IDCONCEPTOSGENERALES
			Dim sitNomEnu As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CLAVDEV.A").IDENUMERACION

			' fechainicio and fechafinal bound the calendar year, while fechafinal2 extends the
			' leave-date window to the end of the next year.
			Dim fechainicio As New DateTime(año, 1, 1)
			Dim fechafinal As New DateTime(año, 12, 31)
			Dim fechafinal2 As New DateTime(año + 1, 12, 31)

			' Single rate row for the whole run: every trienio rate below (monthly and the X
			' extra-pay variants) comes from the row whose start date is 1 January of año + 1.
			Dim d As VALORESNOMINA = bd.VALORESNOMINA.First(Function(x) x.FECHAINCIO = dEnero)


			Dim libro As New Workbook()
			' Two decimals, thousands separator and a euro suffix, applied to every amount column.
			Dim formatonumerico As String = "#,##0.00 ""€"""
			Dim ColorRojo As Color = Color.FromArgb(255, 255, 0, 0)   ' rojo
			Dim ColorVerde As Color = Color.FromArgb(255, 146, 208, 80)    ' verde
			Dim ColorAmarillo As Color = Color.FromArgb(255, 255, 255, 0)   ' amarillo
			Dim ColorVerdeFuerte As Color = Color.FromArgb(255, 0, 176, 80) ' Verde Fuerte
			Dim ColorAmarilloFuerte As Color = Color.FromArgb(255, 255, 192, 0) ' Amarillo Fuerte
			Dim ColorAzul As Color = Color.FromArgb(255, 0, 176, 240) ' Azul
			Dim ColorMurado As Color = Color.FromArgb(255, 112, 45, 160)
			Dim ColorCelesteClaro As Color = Color.FromArgb(255, 255, 242, 204)
			Dim ColorCelesteVerdeforte As Color = Color.FromArgb(255, 198, 224, 180)    ' verde
			Dim ColorNaranjaForte As Color = Color.FromArgb(255, 244, 176, 132)
			Dim ColorGris As Color = Color.FromArgb(255, 192, 192, 192) ' Gris
			Dim ColorGrisClaro As Color = Color.FromArgb(255, 231, 230, 230) ' Gris
			Dim ColorRojoFuerte As Color = Color.FromArgb(255, 192, 80, 77) ' ROJO Fuerte 

			' The template bytes come from the PLANTILLAS row with code PLARETFON and are loaded
			' as the old binary Excel format before the first sheet is renamed.
			Dim plantilla As Byte() = bd.PLANTILLAS.First(Function(x) x.CODIGO = "PLARETFON").FICHEROS.FICHERO
			libro.LoadDocument(plantilla, DocumentFormat.Xls)
			libro.Worksheets(0).Name = "RETRIBUCIONES  AÑO" & año.ToString

			Dim sitNomActEnu = (From x In bd.ENUMERACIONES Where x.CODIGO = "SITNOM.ACUMULADA").First.IDENUMERACION
			Dim tipon = (From x In bd.ENUMERACIONES Where x.CODIGO = "TIPONOM.S").First.IDENUMERACION
			' Only payrolls of the year that are in the accumulated situation and of the S type
			' count toward in-kind payments.
			Dim identificadoresDeNominas = (From c In bd.NOMINAS Where c.IDSITUACIONNOMINA = sitNomActEnu And c.IDTIPO = tipon And c.AÑO = año Select c.IDNOMINAS).ToList

			' Deferred query: people hired by the end of the year who are either still active or
			' left between 1 January of año and 31 December of año + 1. The two excluded staff
			' types are the ALTOCARGO and DIPASIG enumerations looked up above.
			Dim tabla = From x In bd.PERSONAS Where x.FECHAALTA <= fechafinal And (x.FECHABAJA Is Nothing OrElse (x.FECHABAJA >= fechainicio And x.FECHABAJA <= fechafinal2)) And
						x.IDTIPO <> año2017 And x.IDTIPO <> año2018DG


			' Starts at 1 and is incremented before writing, so data begins on row 2 and row 1 is
			' left to the template.
			Dim j As Integer = 1
			For Each per In tabla.OrderBy(Function(x) x.APELLIDOS).ThenBy(Function(x) x.NOMBRE).ToList
				' Sums in-kind payments only over payroll headers that belong to the selected
				' payrolls; a person with none gets 0.
				Dim pagosEspecie = (From x In per.NOMINATRABAJADORCABECERA Where identificadoresDeNominas.Contains(x.IDNOMINA)).Sum(Function(x) x.TOTALPAGOESPECIE)
				j += 1
				libro.Worksheets(0).Cells("A" & j.ToString).Value = per.NIF
				libro.Worksheets(0).Cells("B" & j.ToString).Value = per.APELLIDOSNOMBRE
				libro.Worksheets(0).Cells("C" & j.ToString).Value = per.SEXO.DESCRIPCION
				libro.Worksheets(0).Cells("D" & j.ToString).Value = per.TIPOPERSONAL.DESCRIPCION
				libro.Worksheets(0).Cells("E" & j.ToString).Value = ""
				If per.IDDEPARTAMENTO.HasValue Then libro.Worksheets(0).Cells("F" & j.ToString).Value = per.DEPARTAMENTO.DESCRIPCION
				libro.Worksheets(0).Cells("G" & j.ToString).Value = per.CORREOELECTRONICO
				Dim IndTecnologico As Boolean = False
				' Position cascade: one starting exactly on 1 July, else one starting on 1
				' January, else any starting between 1 July and 30 June, else any position in the
				' whole table with the same type as the person's last one that starts on 1 July.
				' IndTecnologico records whether a position was found.
				IndTecnologico = If(per.PUESTOSTRABAJO.Any(Function(x) x.FECHAINICIO = dJulio), True, False)
				Dim puestoDeTrabajo As PUESTOSTRABAJO
				If IndTecnologico Then
					puestoDeTrabajo = per.PUESTOSTRABAJO.First(Function(x) x.FECHAINICIO = dJulio)
				Else
					IndTecnologico = If(per.PUESTOSTRABAJO.Any(Function(x) x.FECHAINICIO = dEnero), True, False)
					If IndTecnologico Then
						puestoDeTrabajo = per.PUESTOSTRABAJO.First(Function(x) x.FECHAINICIO = dEnero)
					Else
						IndTecnologico = If(per.PUESTOSTRABAJO.Any(Function(x) x.FECHAINICIO >= dJulio And x.FECHAINICIO <= dJunio), True, False)
						If IndTecnologico Then
							puestoDeTrabajo = per.PUESTOSTRABAJO.First(Function(x) x.FECHAINICIO >= dJulio And x.FECHAINICIO <= dJunio)
						Else
							' Last fallback: the match is made on position type across all
							' records, not on the person's own positions.
							Dim idTipoPuestoDeTrabajo = per.PUESTOSTRABAJO.Last.IDTIPOPUESTOTRABAJO
							IndTecnologico = bd.PUESTOSTRABAJO.Any(Function(x) x.FECHAINICIO = dJulio And x.IDTIPOPUESTOTRABAJO = idTipoPuestoDeTrabajo)
							If IndTecnologico Then
								puestoDeTrabajo = bd.PUESTOSTRABAJO.First(Function(x) x.FECHAINICIO = dJulio And x.IDTIPOPUESTOTRABAJO = idTipoPuestoDeTrabajo)
							End If
						End If
					End If

				End If

				Dim HCTecnico As Double = 0
				Dim HCSeguridad As Double = 0
				Dim TRIENIOSPARLAMENTO As Double = 0
				Dim TRIENIOSADMINISTRACION As Double = 0
				' Without a position every amount stays 0, and only in-kind payments, incidents
				' and integral perceptions are filled.
				If IndTecnologico Then
					' Annualises the concepts as 12 ordinary and 2 extra payments. For example, a
					' 100 ordinary concept and a 100 extra concept give 1200 + 200 = 1400.
					For Each conceptosdepuesto As CONCEPTOSPUESTOSDETRABAJO In puestoDeTrabajo.CONCEPTOSPUESTOSDETRABAJO
						If conceptosdepuesto.EXTRA = False Then
							HCTecnico += conceptosdepuesto.IMPORTE * 12
						Else
							HCTecnico += conceptosdepuesto.IMPORTE * 2
						End If
					Next
					' The trimmed group description ("A1", "A2", "B", "C1", "C2" or "E") selects
					' which trienio slot is prorated below.
					Dim TipoFunc = bd.ENUMERACIONES.First(Function(x) x.IDENUMERACION = per.IDGRUPOFUNCIONARIO).DESCRIPCION.Trim

					' A non-zero fixed administration trienio amount takes this branch: 12 monthly
					' payments plus 2 extra payments of the stored figures.
					If per.IMPORTETRIENIOADMINISTRACION Then
						Dim Resultado As Double = per.IMPORTETRIENIOADMINISTRACION * 12
						Dim ResultadoExtra As Double? = per.IMPORTETRIENIOADMINISTRACIONPAGAEXTRA * 2
						Dim ANADIR2 As Double? = Resultado + ResultadoExtra
						HCSeguridad = ANADIR2

					Else
						' Otherwise the count per group is multiplied by that group's monthly rate
						' and by its extra rate. These are nullable Decimals, so one Nothing
						' operand makes the whole sum Nothing.
						Dim Resultado12 As Decimal? = (per.TRIENIOSADMINISTRACIONA1 * d.TRIADMA1 + per.TRIENIOSADMINISTRACIONA2 * d.TRIADMA2 + per.TRIENIOSADMINISTRACIONB * d.TRIADMB +
													   per.TRIENIOSADMINISTRACIONC1 * d.TRIADMC1 + per.TRIENIOSADMINISTRACIONC2 * d.TRIADMC2 + per.TRIENIOSADMINISTRACIONE * d.TRIADME) * 12

						Dim Resultado14 As Decimal? = (per.TRIENIOSADMINISTRACIONA1 * d.TRIADMA1X + per.TRIENIOSADMINISTRACIONA2 * d.TRIADMA2X + per.TRIENIOSADMINISTRACIONB * d.TRIADMBX +
													   per.TRIENIOSADMINISTRACIONC1 * d.TRIADMC1X + per.TRIENIOSADMINISTRACIONC2 * d.TRIADMC2X + per.TRIENIOSADMINISTRACIONE * d.TRIADMEX) * 2

						HCSeguridad = CDbl(Resultado12 + Resultado14)

					End If

					' A trienio anniversary dated in año + 3, for someone hired before año,
					' triggers month-by-month proration. The J cell is coloured red to flag that
					' row.
					If (per.FECHACUMPLIMIENTOTRIENIO IsNot Nothing AndAlso per.FECHACUMPLIMIENTOTRIENIO.Value.Year = año + 3) And per.FECHAALTA.Value.Year < año Then
						libro.Worksheets(0).Cells("J" & j.ToString).Fill.BackgroundColor = ColorRojo

						Dim triA1 As Integer = per.TRIENIOSPARLAMENTOA1
						Dim triA2 As Integer = per.TRIENIOSPARLAMENTOA2
						Dim triB As Integer = per.TRIENIOSPARLAMENTOB
						Dim triC1 As Integer = per.TRIENIOSPARLAMENTOC1
						Dim triC2 As Integer = per.TRIENIOSPARLAMENTOC2
						Dim triE As Integer = per.TRIENIOSPARLAMENTOE

						' Removes one trienio from the person's own group so the loop below can
						' add it back only for the part of the year after the anniversary.
						Select Case TipoFunc
							Case "A1" : triA1 -= 1
							Case "A2" : triA2 -= 1
							Case "B" : triB -= 1
							Case "C1" : triC1 -= 1
							Case "C2" : triC2 -= 1
							Case "E" : triE -= 1
						End Select
						' Months use fixed lengths, with February always 28. Before the
						' anniversary month nothing extra is added. In that month an1 is the share
						' of days from the anniversary onward; for example, 16 April gives (30 −
						' 16 + 1) / 30 = 0.5. Later months add a full trienio.
						For i As Integer = 1 To 12
							Dim an1 As Double = 0
							Dim an2 As Double = 0
							Dim dm As Integer = 30
							Select Case i
								Case 1, 3, 5, 7, 8, 10, 12 : dm = 31
								Case 2 : dm = 28
							End Select
							If i < per.FECHACUMPLIMIENTOTRIENIO.Value.Month Then
							ElseIf i = per.FECHACUMPLIMIENTOTRIENIO.Value.Month Then
								an1 = (dm - per.FECHACUMPLIMIENTOTRIENIO.Value.Day + 1) / dm
							Else
								' an2 is 1 only after the anniversary month. The June and December
								' extra pays therefore count the new trienio only when the
								' anniversary fell in an earlier month.
								an1 += 1
								an2 += 1
							End If
							' Each case is the same monthly sum with the prorated trienio in the
							' matching group. Months 6 and 12 also add the extra-pay rates.
							Select Case TipoFunc
								Case "A1"
									TRIENIOSPARLAMENTO += d.TRIPARA1 * (triA1 + an1) + d.TRIPARA2 * triA2 + d.TRIPARB * triB + d.TRIPARC1 * triC1 + d.TRIPARC2 * triC2 + d.TRIPARE * triE
									If i = 6 Or i = 12 Then
										TRIENIOSPARLAMENTO += d.TRIPARA1X * (triA1 + an2) + d.TRIPARA2X * triA2 + d.TRIPARBX * triB + d.TRIPARC1X * triC1 + d.TRIPARC2X * triC2 + d.TRIPAREX * triE
									End If

								Case "A2"
									TRIENIOSPARLAMENTO += d.TRIPARA1 * triA1 + d.TRIPARA2 * (triA2 + an1) + d.TRIPARB * triB + d.TRIPARC1 * triC1 + d.TRIPARC2 * triC2 + d.TRIPARE * triE
									If i = 6 Or i = 12 Then
										TRIENIOSPARLAMENTO += d.TRIPARA1X * triA1 + d.TRIPARA2X * (triA2 + an2) + d.TRIPARBX * triB + d.TRIPARC1X * triC1 + d.TRIPARC2X * triC2 + d.TRIPAREX * triE
									End If

								Case "B"
									TRIENIOSPARLAMENTO += d.TRIPARA1 * triA1 + d.TRIPARA2 * triA2 + d.TRIPARB * (triB + an1) + d.TRIPARC1 * triC1 + d.TRIPARC2 * triC2 + d.TRIPARE * triE
									If i = 6 Or i = 12 Then
										TRIENIOSPARLAMENTO += d.TRIPARA1X * triA1 + d.TRIPARA2X * triA2 + d.TRIPARBX * (triB + an2) + d.TRIPARC1X * triC1 + d.TRIPARC2X * triC2 + d.TRIPAREX * triE
									End If

								Case "C1"
									TRIENIOSPARLAMENTO += d.TRIPARA1 * triA1 + d.TRIPARA2 * triA2 + d.TRIPARB * triB + d.TRIPARC1 * (triC1 + an1) + d.TRIPARC2 * triC2 + d.TRIPARE * triE
									If i = 6 Or i = 12 Then
										TRIENIOSPARLAMENTO += d.TRIPARA1X * triA1 + d.TRIPARA2X * triA2 + d.TRIPARBX * triB + d.TRIPARC1X * (triC1 + an2) + d.TRIPARC2X * triC2 + d.TRIPAREX * triE
									End If

								Case "C2"
									TRIENIOSPARLAMENTO += d.TRIPARA1 * triA1 + d.TRIPARA2 * triA2 + d.TRIPARB * triB + d.TRIPARC1 * triC1 + d.TRIPARC2 * (triC2 + an1) + d.TRIPARE * triE
									If i = 6 Or i = 12 Then
										TRIENIOSPARLAMENTO += d.TRIPARA1X * triA1 + d.TRIPARA2X * triA2 + d.TRIPARBX * triB + d.TRIPARC1X * triC1 + d.TRIPARC2X * (triC2 + an2) + d.TRIPAREX * triE
									End If

								Case "E"
									TRIENIOSPARLAMENTO += d.TRIPARA1 * triA1 + d.TRIPARA2 * triA2 + d.TRIPARB * triB + d.TRIPARC1 * triC1 + d.TRIPARC2 * triC2 + d.TRIPARE * (triE + an1)
									If i = 6 Or i = 12 Then
										TRIENIOSPARLAMENTO += d.TRIPARA1X * triA1 + d.TRIPARA2X * triA2 + d.TRIPARBX * triB + d.TRIPARC1X * triC1 + d.TRIPARC2X * triC2 + d.TRIPAREX * (triE + an2)
									End If

							End Select
						Next

					Else
						' Without an anniversary in range, the parliament trienios are annualised
						' directly as 12 monthly payments plus 2 extra payments.
						Dim TrieniosMensual As Decimal? = (per.TRIENIOSPARLAMENTOA1 * d.TRIPARA1 + per.TRIENIOSPARLAMENTOA2 * d.TRIPARA2 + per.TRIENIOSPARLAMENTOB * d.TRIPARB +
														   per.TRIENIOSPARLAMENTOC1 * d.TRIPARC1 + per.TRIENIOSPARLAMENTOC2 * d.TRIPARC2 + per.TRIENIOSPARLAMENTOE * d.TRIPARE) * 12
						Dim TrieniosExtra As Decimal? = (per.TRIENIOSPARLAMENTOA1 * d.TRIPARA1X + per.TRIENIOSPARLAMENTOA2 * d.TRIPARA2X + per.TRIENIOSPARLAMENTOB * d.TRIPARBX +
														 per.TRIENIOSPARLAMENTOC1 * d.TRIPARC1X + per.TRIENIOSPARLAMENTOC2 * d.TRIPARC2X + per.TRIENIOSPARLAMENTOE * d.TRIPAREX) * 2
						TRIENIOSPARLAMENTO = CDbl(TrieniosMensual + TrieniosExtra)
					End If

					Dim AdmMensual As Decimal? = (per.TRIENIOSADMINISTRACIONA1 * d.TRIADMA1 + per.TRIENIOSADMINISTRACIONA2 * d.TRIADMA2 + per.TRIENIOSADMINISTRACIONB * d.TRIADMB +
												  per.TRIENIOSADMINISTRACIONC1 * d.TRIADMC1 + per.TRIENIOSADMINISTRACIONC2 * d.TRIADMC2 + per.TRIENIOSADMINISTRACIONE * d.TRIADME) * 12

					Dim AdmExtra As Decimal? = (per.TRIENIOSADMINISTRACIONA1 * d.TRIADMA1X + per.TRIENIOSADMINISTRACIONA2 * d.TRIADMA2X + per.TRIENIOSADMINISTRACIONB * d.TRIADMBX +
												per.TRIENIOSADMINISTRACIONC1 * d.TRIADMC1X + per.TRIENIOSADMINISTRACIONC2 * d.TRIADMC2X + per.TRIENIOSADMINISTRACIONE * d.TRIADMEX) * 2

					' HCSeguridad is assigned again from the table-based administration trienios,
					' and this value is the one written to column I.
					HCSeguridad = CDbl(AdmMensual + AdmExtra)

					' Each trienio-difference record with a count adds the annual gap between two
					' group rates to TRIENIOSADMINISTRACION. Records whose TIPO is neither A nor P
					' add nothing.
					For Each DifTrienio As DIFERENCIATRIENIOS In per.DIFERENCIATRIENIOS.Where(Function(x) x.NUMEROTRIENIOS.HasValue).ToList
						Dim diTriAdmnA1 As Double = 0
						Dim diTriparA1 As Double = 0
						Dim diTriAdmnA1X As Double = 0
						Dim diTriparA1X As Double = 0
						Dim diferenciaTriPar As Double = 0
						Dim diferenciaTri As Double = 0
						If DifTrienio.TIPO = "A" Then
							' Characters 0–1 and 3–4 of DESCRIPCION, trimmed, give the two group
							' codes; for example, "A2 C1" yields A2 and C1. An unmatched code
							' leaves that side's rate at 0.
							Dim TipoProCB As String = DifTrienio.DESCRIPCION.Substring(0, 2).Trim
							Select Case TipoProCB
								Case "A1" : diTriAdmnA1 = CDbl(d.TRIADMA1) : diTriAdmnA1X = CDbl(d.TRIADMA1X)
								Case "A2" : diTriAdmnA1 = CDbl(d.TRIADMA2) : diTriAdmnA1X = CDbl(d.TRIADMA2X)
								Case "B" : diTriAdmnA1 = CDbl(d.TRIADMB) : diTriAdmnA1X = CDbl(d.TRIADMBX)
								Case "C1" : diTriAdmnA1 = CDbl(d.TRIADMC1) : diTriAdmnA1X = CDbl(d.TRIADMC1X)
								Case "C2" : diTriAdmnA1 = CDbl(d.TRIADMC2) : diTriAdmnA1X = CDbl(d.TRIADMC2X)
								Case "E" : diTriAdmnA1 = CDbl(d.TRIADME) : diTriAdmnA1X = CDbl(d.TRIADMEX)
							End Select
							Dim TipoConCB As String = DifTrienio.DESCRIPCION.Substring(3, 2).Trim
							Select Case TipoConCB
								Case "A1" : diTriparA1 = CDbl(d.TRIADMA1) : diTriparA1X = CDbl(d.TRIADMA1X)
								Case "A2" : diTriparA1 = CDbl(d.TRIADMA2) : diTriparA1X = CDbl(d.TRIADMA2X)
								Case "B" : diTriparA1 = CDbl(d.TRIADMB) : diTriparA1X = CDbl(d.TRIADMBX)
								Case "C1" : diTriparA1 = CDbl(d.TRIADMC1) : diTriparA1X = CDbl(d.TRIADMC1X)
								Case "C2" : diTriparA1 = CDbl(d.TRIADMC2) : diTriparA1X = CDbl(d.TRIADMC2X)
								Case "E" : diTriparA1 = CDbl(d.TRIADME) : diTriparA1X = CDbl(d.TRIADMEX)
							End Select

						End If
						' Same parsing as the A case, but the rates come from the parliament
						' trienio table instead of the administration one.
						If DifTrienio.TIPO = "P" Then
							Dim TipoProCB As String = DifTrienio.DESCRIPCION.Substring(0, 2).Trim
							Select Case TipoProCB
								Case "A1" : diTriAdmnA1 = CDbl(d.TRIPARA1) : diTriAdmnA1X = CDbl(d.TRIPARA1X)
								Case "A2" : diTriAdmnA1 = CDbl(d.TRIPARA2) : diTriAdmnA1X = CDbl(d.TRIPARA2X)
								Case "B" : diTriAdmnA1 = CDbl(d.TRIPARB) : diTriAdmnA1X = CDbl(d.TRIPARBX)
								Case "C1" : diTriAdmnA1 = CDbl(d.TRIPARC1) : diTriAdmnA1X = CDbl(d.TRIPARC1X)
								Case "C2" : diTriAdmnA1 = CDbl(d.TRIPARC2) : diTriAdmnA1X = CDbl(d.TRIPARC2X)
								Case "E" : diTriAdmnA1 = CDbl(d.TRIPARE) : diTriAdmnA1X = CDbl(d.TRIPAREX)
							End Select
							Dim TipoConCB As String = DifTrienio.DESCRIPCION.Substring(3, 2).Trim
							Select Case TipoConCB
								Case "A1" : diTriparA1 = CDbl(d.TRIPARA1) : diTriparA1X = CDbl(d.TRIPARA1X)
								Case "A2" : diTriparA1 = CDbl(d.TRIPARA2) : diTriparA1X = CDbl(d.TRIPARA2X)
								Case "B" : diTriparA1 = CDbl(d.TRIPARB) : diTriparA1X = CDbl(d.TRIPARBX)
								Case "C1" : diTriparA1 = CDbl(d.TRIPARC1) : diTriparA1X = CDbl(d.TRIPARC1X)
								Case "C2" : diTriparA1 = CDbl(d.TRIPARC2) : diTriparA1X = CDbl(d.TRIPARC2X)
								Case "E" : diTriparA1 = CDbl(d.TRIPARE) : diTriparA1X = CDbl(d.TRIPAREX)
							End Select
						End If

						' Each rate gap is multiplied by the trienio count and rounded to cents,
						' half away from zero, before annualising. For example, a monthly gap of
						' 3.335 with 2 trienios gives 6.67, times 12 = 80.04.
						diferenciaTri = Math.Round((diTriAdmnA1X - diTriparA1X) * DifTrienio.NUMEROTRIENIOS.Value, 2, MidpointRounding.AwayFromZero)
						diferenciaTriPar = Math.Round((diTriAdmnA1 - diTriparA1) * DifTrienio.NUMEROTRIENIOS.Value, 2, MidpointRounding.AwayFromZero)
						TRIENIOSADMINISTRACION += diferenciaTriPar * 12 + diferenciaTri * 2

					Next

				Else
					Dim TipoFunc As String = ""

				End If
				' Column G takes the annual position pay, replacing the value put in that cell
				' earlier in the row.
				libro.Worksheets(0).Cells("G" & j.ToString).Value = HCTecnico
				libro.Worksheets(0).Cells("G" & j.ToString).NumberFormat = formatonumerico
				libro.Worksheets(0).Cells("H" & j.ToString).Value = pagosEspecie
				libro.Worksheets(0).Cells("H" & j.ToString).NumberFormat = formatonumerico
				libro.Worksheets(0).Cells("I" & j.ToString).Value = HCSeguridad
				libro.Worksheets(0).Cells("I" & j.ToString).NumberFormat = formatonumerico
				libro.Worksheets(0).Cells("J" & j.ToString).Value = TRIENIOSPARLAMENTO
				libro.Worksheets(0).Cells("J" & j.ToString).NumberFormat = formatonumerico
				libro.Worksheets(0).Cells("K" & j.ToString).Value = TRIENIOSADMINISTRACION
				libro.Worksheets(0).Cells("K" & j.ToString).NumberFormat = formatonumerico
				' Column L sums the year's incidents that have no payroll when their accrual also
				' has no payroll. Column M sums the same incidents when the accrual does have one.
				libro.Worksheets(0).Cells("L" & j.ToString).Value = (From x In per.INCIDENCIAS Where x.DEVENGO.EJERCICIO = año AndAlso x.IDNOMINA Is Nothing AndAlso x.DEVENGO.IDNOMINA Is Nothing).Sum(Function(x) x.IMPORTE)
				libro.Worksheets(0).Cells("L" & j.ToString).NumberFormat = formatonumerico
				libro.Worksheets(0).Cells("M" & j.ToString).Value = (From x In per.INCIDENCIAS Where x.DEVENGO.EJERCICIO = año AndAlso x.IDNOMINA Is Nothing AndAlso x.DEVENGO.IDNOMINA IsNot Nothing).Sum(Function(x) x.IMPORTE)
				libro.Worksheets(0).Cells("M" & j.ToString).NumberFormat = formatonumerico

				' Matches accruals by the person's NIF with the CLAVDEV.A key and no payroll. The
				' Any check makes the Sum run only when rows exist, so column N shows 0 otherwise.
				Dim IndicadorINTEGRAS As Boolean = bd.DEVENGOS.Any(Function(x) x.PERCEPTORES.NIFPERCEPTOR = per.NIF And x.IDNOMINA Is Nothing And x.IDCLAVE = sitNomEnu And x.EJERCICIO = año)
				Dim PERCEPCIONESINTEGRAS As Double = 0
				If IndicadorINTEGRAS Then
					PERCEPCIONESINTEGRAS = (From x In bd.DEVENGOS Where x.PERCEPTORES.NIFPERCEPTOR = per.NIF And x.IDNOMINA Is Nothing And x.IDCLAVE = sitNomEnu And x.EJERCICIO = año).Sum(Function(x) x.PERCEPCIONESINTEGRAS)
				End If
				libro.Worksheets(0).Cells("N" & j.ToString).Value = PERCEPCIONESINTEGRAS
				libro.Worksheets(0).Cells("N" & j.ToString).NumberFormat = formatonumerico
				' Column O totals G through N of the same row.
				libro.Worksheets(0).Cells("O" & j.ToString).Formula = "=SUMA(G" & j.ToString & ":N" & j.ToString & ")"
				libro.Worksheets(0).Cells("O" & j.ToString).NumberFormat = formatonumerico
			Next



			' Saves to a fixed path, overwriting any earlier file, and opens it with the program
			' the system associates with .xls.
			System.IO.File.WriteAllBytes("c:\tmp\RETRIBUCIONESPARAELFONDO2017.xls", libro.SaveDocument(DocumentFormat.Xls))
			Process.Start("c:\tmp\RETRIBUCIONESPARAELFONDO2017.xls")

		Catch ex As Exception

			' Closes the splash screen before showing the message so the dialog is not hidden. The
			' exception is then rethrown wrapped, with the original as its inner exception.
			If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
			DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
			Throw New Exception(ex.Message, ex)
		Finally
			' Runs on both paths; the IsActive check keeps a second Close from running after the
			' Catch has already closed it.
			If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
		End Try

	End Sub
End Class
