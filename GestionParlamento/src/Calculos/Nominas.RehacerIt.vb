' Rebuilds the IT lines of one worker's payroll header for a month. When the direct-payment base
' days plus effective days come to under 30, it walks the header's eligible lines and sums them.
' Each line is then either prorated to the days not on leave or detached, with its breakdown rows,
' from the context, and the amount taken away is collected. It then adds up to two lines for the
' two IT concepts looked up by NOMBRE, one carrying the recorded sickness and accident bases and
' one carrying the remainder. Each line gets a budget code chosen by the person's staff type.
Imports System.Data.Objects.DataClasses
Imports bdReloj
Imports GestionParlamento.Sistemas

Namespace Calculos
Partial Public Class Nominas
	Implements zendaVex.IVentanaProgreso

	''' <summary>
	''' DiferenciaPagoDirecto works both as a switch and as an amount: zero selects prorating,
	''' nonzero selects detaching, and in the final step it is added to the remainder line.
	''' </summary>
	Private Shared Sub RehacerNominaIt(ByVal bd As bdParlamento.parlamentoEntities, ByVal nc As bdParlamento.NOMINATRABAJADORCABECERA, ByVal Todoslosconceptosgenerales As List(Of bdParlamento.CONCEPTOSGENERALES), ByVal DiasdelMes As Integer, ByVal per As bdParlamento.PERSONAS, ByVal nom As bdParlamento.NOMINAS,
	 ByVal listaDeEnfermedadesEnUnMes As EnfermedadPeriodos, ByVal nupume As Integer, ByVal DiferenciaPagoDirecto As Double,
	  ByVal DiasTotalesPagoDirecto As Integer)

		Try
			' TotalIt sums the original total of every eligible line. TotalPageDirect sums only
			' what is taken away, meaning whole detached lines or the part cut off by prorating.
			Dim TotalIt As Double = 0
			Dim TotalPageDirect As Double = 0
			Dim TotalItAcc As Double = 0

			' First throws if either concept name is absent from the list passed in.
			Dim IDITEnfermedad = Todoslosconceptosgenerales.First(Function(x) x.NOMBRE = "PREECOITACOM").IDCONCEPTOSGENERALES
			Dim IDITNoEnfermedad = Todoslosconceptosgenerales.First(Function(x) x.NOMBRE = "PREPORDIRREENIT").IDCONCEPTOSGENERALES

			Dim ImporteIT As Double = 0
			Dim EnfermedadString As String = ""
			' NoEsJoven is False whenever any illness in the month passes SoloMayores. Otherwise
			' it is True only when DIASBASEPAGODIRECTO is negative.
			Dim NoEsJoven As Boolean? = Not If(listaDeEnfermedadesEnUnMes.enfermedad.Any(AddressOf SoloMayores), True, nc.DIASBASEPAGODIRECTO >= 0)

			' At 30 or more days the loop is skipped, so TotalIt and TotalPageDirect both stay 0
			' for the final step.
			If nc.DIASBASEPAGODIRECTO + nc.DIASEFECTIVOS < 30 Then
				' The IDITNoEnfermedad line is excluded so it never counts toward TotalIt. ToList
				' takes a snapshot, so lines can be detached while looping.
				For Each liNomina In nc.NOMINATRABAJADORLINEA.Where(Function(x) If(IDsNoIt.Contains(x.IDCONCEPTOSGENERALES) AndAlso x.IDCONCEPTOSGENERALES <> IDITNoEnfermedad, True, False)).ToList

					If liNomina.CONCEPTOSGENERALES.DESCRIPCION.Contains("PRODUC") Or liNomina.CONCEPTOSGENERALES.DESCRIPCION.Contains("SOCIA") Then

					Else

						' This is counted before the EXTRA check and before any detaching, so
						' TotalIt keeps the full original amounts.
						TotalIt += liNomina.TOTALRETRIBUCIONES

						' Maternity days count here, but not in DiasPP2 below.
						Dim DiasPP = (nc.DIASENFERMOS + nc.DIASACCIDENTES + nc.DIASBASEPAGODIRECTO + nc.DIASMATERNIDAD) >= 30
						Dim NoEsPPyNoEsJoven = DiasPP And Not NoEsJoven

						If NoEsPPyNoEsJoven Then 'No tiene cobertura y no es pagable
							TotalPageDirect += liNomina.TOTALRETRIBUCIONES
							If liNomina.NOMINATRABAJADORLINEADESGLOSE.Count > 0 Then
								' Breakdown rows are detached one by one from a snapshot, before
								' their parent line.
								For Each ldeses In liNomina.NOMINATRABAJADORLINEADESGLOSE.ToList
									bd.ObjectStateManager.ChangeObjectState(ldeses, System.Data.Entity.EntityState.Detached)
								Next
							End If
							bd.ObjectStateManager.ChangeObjectState(liNomina, System.Data.Entity.EntityState.Detached)
						Else

							' EXTRA lines are left unchanged, though they were already added to
							' TotalIt.
							If liNomina.CONCEPTOSGENERALES.EXTRA Then

							Else
								' Example: a 31-day month with 10 sick days and no other leave
								' gives 31 - 10 = 21.
								Dim DiasConBajaEnfNoGuardadas = (Math.Max(30, DiasdelMes) - nc.DIASACCIDENTES - nc.DIASENFERMOS) - nc.DIASBASEPAGODIRECTO
								Dim DiasConBaja = DiasConBajaEnfNoGuardadas - nc.DIASMATERNIDAD
								' If the person's leave date falls inside the payroll period, days
								' are counted from the period start to that date inclusive.
								' Example: start on the 1st, leave on the 15th, 5 sick days gives
								' 15 - 5 = 10. Maternity is not subtracted on this path. Any
								' comparison that yields no value counts as false.
								If If((per.FECHABAJA >= nom.FECHAINICIO), True, False) AndAlso If((per.FECHABAJA <= nom.FECHAFIN), True, False) AndAlso If((per.FECHAALTA <= nom.FECHAFIN), True, False) Then
									DiasConBaja = (CDate(per.FECHABAJA) - CDate(nom.FECHAINICIO)).TotalDays + 1 - nc.DIASACCIDENTES - nc.DIASENFERMOS - nc.DIASBASEPAGODIRECTO

								End If

								' In February, with between 1 and 27 sick days, the count moves by
								' one day. It goes down if any of the person's illnesses is
								' EsEnfermedadComun, otherwise it goes up.
								If nom.MES = 2 And nc.DIASENFERMOS < 28 And nc.DIASENFERMOS > 0 Then ''bisiesto
									If per.ENFERMEDADES.Any(AddressOf EsEnfermedadComun) Then
										DiasConBaja -= 1
									Else
										DiasConBaja += 1
									End If
								End If
								Dim ImporteCOMPLEMENTO As Double = 0

								If DiasConBaja > 0 Then
									If DiferenciaPagoDirecto = 0 Then 'No hay proceso de IT para rehacerla, solo aplica este if en nóminas que tiene proceso IT de activo en ese mes, y que solo tenga 1 linea de subsidio en ese mes
										' Example: a total of 1500 over 30 days with 20 days at
										' work gives 1000. Then 500 moves to TotalPageDirect,
										' CANTIDAD becomes 20 and IMPORTE becomes 50. Rounding is
										' to cents, with halves rounded away from zero.
										ImporteCOMPLEMENTO = Math.Round(Double.Parse((liNomina.TOTALRETRIBUCIONES / CDec(DiasdelMes) * DiasConBaja)), 2, MidpointRounding.AwayFromZero)
										TotalPageDirect = TotalPageDirect + liNomina.TOTALRETRIBUCIONES - ImporteCOMPLEMENTO
										liNomina.TOTALRETRIBUCIONES = ImporteCOMPLEMENTO
										liNomina.CANTIDAD = DiasConBaja
										liNomina.IMPORTE = liNomina.TOTALRETRIBUCIONES / liNomina.CANTIDAD

									Else
										' ImporteCOMPLEMENTO is still 0 here, so the whole line
										' total moves to TotalPageDirect.
										If liNomina.NOMINATRABAJADORLINEADESGLOSE.Count > 0 Then
											For Each Add In liNomina.NOMINATRABAJADORLINEADESGLOSE.ToList
												bd.ObjectStateManager.ChangeObjectState(Add, System.Data.Entity.EntityState.Detached)
											Next
										End If
										bd.ObjectStateManager.ChangeObjectState(liNomina, System.Data.Entity.EntityState.Detached)
										TotalPageDirect = TotalPageDirect + liNomina.TOTALRETRIBUCIONES - ImporteCOMPLEMENTO

									End If

								Else

									' With no days left and a nonzero DiferenciaPagoDirecto, the
									' line is kept as it is and nothing is added to
									' TotalPageDirect.
									If DiferenciaPagoDirecto = 0 Then
										If liNomina.NOMINATRABAJADORLINEADESGLOSE.Count > 0 Then
											For Each Add In liNomina.NOMINATRABAJADORLINEADESGLOSE.ToList
												bd.ObjectStateManager.ChangeObjectState(Add, System.Data.Entity.EntityState.Detached)
											Next
										End If
										bd.ObjectStateManager.ChangeObjectState(liNomina, System.Data.Entity.EntityState.Detached)
										TotalPageDirect = TotalPageDirect + liNomina.TOTALRETRIBUCIONES - ImporteCOMPLEMENTO
									End If
								End If

							End If
						End If
					End If
				Next
			End If

			'revisar caso proceso de pago directo tiene menos dias que de la baja sumando los dias de accidentes y enfermo
			'y no cumpla las condiciones normales para el privilegiado
			Dim DiasPP2 = (nc.DIASENFERMOS + nc.DIASACCIDENTES + nc.DIASBASEPAGODIRECTO) >= 30
			' This step runs even when the loop was skipped. In that case TotalIt is 0, so the
			' remainder line gets the negated bases.
			Dim NoEsPPyNoEsJoven2 = DiasPP2 And Not NoEsJoven
			If NoEsPPyNoEsJoven2 Then
				Dim Add = Todoslosconceptosgenerales.Where(Function(x) x.IDCONCEPTOSGENERALES = IDITNoEnfermedad).First
				' The first line carries the sum of the two sickness bases and the accident base.
				ImporteIT = nc.BASEENFERMEDADAL60 + nc.BASEENFERMEDADAL75 + nc.BASEACCIDENTES
				EnfermedadString = "" & Add.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & Add.APLICACIONPRESUPUESTARIAFUNCIONARIOA1
				If per.TIPOPERSONALDESCRIPCION = "LABORAL" Then EnfermedadString = "" & Add.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & Add.APLICACIONPRESUPUESTARIALABORAL
				If per.TIPOPERSONALDESCRIPCION = "EVENTUAL" Then EnfermedadString = "" & Add.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & Add.APLICACIONPRESUPUESTARIAEVENTUAL
				If per.TIPOPERSONALDESCRIPCION = "DIPUTADOS" Then EnfermedadString = "" & Add.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & Add.APLICACIONPRESUPUESTARIAALTOSCARGOS
				' Strips the leading dot when the concept part is empty. Because the string always
				' contains ".", it never reaches Substring on an empty string.
				If EnfermedadString.Trim.Substring(0, 1) = "." Then EnfermedadString = EnfermedadString.Trim.Substring(1)
				' A line is only added when its amount is nonzero. This holds for every call below
				' as well.
				If ImporteIT <> 0 Then
					Dim SSSIN		As	bdParlamento.NOMINATRABAJADORLINEA =	AñadeLineaNominaTrabajadorNew(nc,per,Add.DESCRIPCION,EnfermedadString,1,ImporteIT,Add.RETRIBUCIONES,Add.COTIZAIRPF,Add.COTIZASEGURIDADSOCIAL,0,0,per.IDTIPO,
													Add,Add.ORDEN,False,per.SITUACIONACTUALIRPF.TIPODERETENCIONAAPLICAR,1,1,False,True,nom.FECHAINICIO,nom.FECHAFIN)
				End If
				Add = Todoslosconceptosgenerales.Where(Function(x) x.IDCONCEPTOSGENERALES = IDITEnfermedad).First

				' Example: TotalIt 1500, bases 400 + 200 + 0 gives 900 for the remainder line.
				ImporteIT = (TotalIt - nc.BASEENFERMEDADAL60 - nc.BASEENFERMEDADAL75) - CDbl(nc.BASEACCIDENTES)

				' The difference is only added when some base exists and the difference is
				' positive.
				If nc.BASEENFERMEDADAL60 + nc.BASEENFERMEDADAL75 + nc.BASEACCIDENTES > 0 AndAlso DiferenciaPagoDirecto > 0 Then
					ImporteIT = Math.Round(ImporteIT + DiferenciaPagoDirecto, 2, MidpointRounding.AwayFromZero)
				End If

				EnfermedadString = "" & Add.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & Add.APLICACIONPRESUPUESTARIAFUNCIONARIOA1
				If per.TIPOPERSONALDESCRIPCION = "LABORAL" Then EnfermedadString = "" & Add.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & Add.APLICACIONPRESUPUESTARIALABORAL
				If per.TIPOPERSONALDESCRIPCION = "EVENTUAL" Then EnfermedadString = "" & Add.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & Add.APLICACIONPRESUPUESTARIAEVENTUAL
				If per.TIPOPERSONALDESCRIPCION = "DIPUTADOS" Then EnfermedadString = "" & Add.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & Add.APLICACIONPRESUPUESTARIAALTOSCARGOS
				If EnfermedadString.Trim.Substring(0, 1) = "." Then EnfermedadString = EnfermedadString.Trim.Substring(1)
				If ImporteIT <> 0 Then
					Dim SSSIN		As	bdParlamento.NOMINATRABAJADORLINEA =	AñadeLineaNominaTrabajadorNew(nc,per,Add.DESCRIPCION,EnfermedadString,1,ImporteIT,Add.RETRIBUCIONES,Add.COTIZAIRPF,Add.COTIZASEGURIDADSOCIAL,0,0,per.IDTIPO,
													Add,Add.ORDEN,False,per.SITUACIONACTUALIRPF.TIPODERETENCIONAAPLICAR,1,1,False,True,nom.FECHAINICIO,nom.FECHAFIN)
				End If

			Else
				Dim Add = Todoslosconceptosgenerales.Where(Function(x) x.IDCONCEPTOSGENERALES = IDITEnfermedad).First

				' On this path the remainder line starts from the removed amounts rather than from
				' TotalIt.
				ImporteIT = TotalPageDirect - CDbl(nc.BASEENFERMEDADAL60) - CDbl(nc.BASEENFERMEDADAL75) - CDbl(nc.BASEACCIDENTES)

				' The difference is added only when the direct-payment days are positive and do
				' not match the month's days. Example: 20 days in a 30-day month qualifies, while
				' 30 of 30 does not.
				If DiasdelMes <> DiasTotalesPagoDirecto Then
					If DiasTotalesPagoDirecto > 0 Then 'sumado a la linea de la IT direccta si no suma 30 dias.
						ImporteIT = Math.Round(ImporteIT + DiferenciaPagoDirecto, 2, MidpointRounding.AwayFromZero)
					End If
				End If

				EnfermedadString = "" & Add.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & Add.APLICACIONPRESUPUESTARIAFUNCIONARIOA1
				If per.TIPOPERSONALDESCRIPCION = "LABORAL" Then EnfermedadString = "" & Add.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & Add.APLICACIONPRESUPUESTARIALABORAL
				If per.TIPOPERSONALDESCRIPCION = "EVENTUAL" Then EnfermedadString = "" & Add.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & Add.APLICACIONPRESUPUESTARIAEVENTUAL
				If per.TIPOPERSONALDESCRIPCION = "DIPUTADOS" Then EnfermedadString = "" & Add.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & Add.APLICACIONPRESUPUESTARIAALTOSCARGOS
				If EnfermedadString.Trim.Substring(0, 1) = "." Then EnfermedadString = EnfermedadString.Trim.Substring(1)

				If ImporteIT <> 0 Then
					Dim SSSIN		As	bdParlamento.NOMINATRABAJADORLINEA =	AñadeLineaNominaTrabajadorNew(nc,per,Add.DESCRIPCION,EnfermedadString,1,ImporteIT,Add.RETRIBUCIONES,Add.COTIZAIRPF,Add.COTIZASEGURIDADSOCIAL,0,0,per.IDTIPO,
													Add,Add.ORDEN,False,per.SITUACIONACTUALIRPF.TIPODERETENCIONAAPLICAR,1,1,False,True,nom.FECHAINICIO,nom.FECHAFIN)
				End If

				' The bases line is added after the remainder line here, which is the reverse of
				' the order above.
				If nc.BASEENFERMEDADAL60 + nc.BASEENFERMEDADAL75 + nc.BASEACCIDENTES > 0 Then

					Add = Todoslosconceptosgenerales.Where(Function(x) x.IDCONCEPTOSGENERALES = IDITNoEnfermedad).First

					ImporteIT = nc.BASEENFERMEDADAL60 + nc.BASEENFERMEDADAL75 + nc.BASEACCIDENTES
					EnfermedadString = "" & Add.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & Add.APLICACIONPRESUPUESTARIAFUNCIONARIOA1
					If per.TIPOPERSONALDESCRIPCION = "LABORAL" Then EnfermedadString = "" & Add.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & Add.APLICACIONPRESUPUESTARIALABORAL
					If per.TIPOPERSONALDESCRIPCION = "EVENTUAL" Then EnfermedadString = "" & Add.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & Add.APLICACIONPRESUPUESTARIAEVENTUAL
					If per.TIPOPERSONALDESCRIPCION = "DIPUTADOS" Then EnfermedadString = "" & Add.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & Add.APLICACIONPRESUPUESTARIAALTOSCARGOS
					If EnfermedadString.Trim.Substring(0, 1) = "." Then EnfermedadString = EnfermedadString.Trim.Substring(1)
					If ImporteIT <> 0 Then
						Dim SSSIN		As	bdParlamento.NOMINATRABAJADORLINEA =	AñadeLineaNominaTrabajadorNew(nc,per,Add.DESCRIPCION,EnfermedadString,1,ImporteIT,Add.RETRIBUCIONES,Add.COTIZAIRPF,Add.COTIZASEGURIDADSOCIAL,0,0,per.IDTIPO,
														Add,Add.ORDEN,False,per.SITUACIONACTUALIRPF.TIPODERETENCIONAAPLICAR,1,1,False,True,nom.FECHAINICIO,nom.FECHAFIN)
					End If

				End If
			End If


		Catch ex As Exception
			' Rethrows with the same message and keeps the original exception as the inner one.
			Throw New Exception(ex.Message, ex)
		End Try
	End Sub
End Class
End Namespace
