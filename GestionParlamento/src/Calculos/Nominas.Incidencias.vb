' Merges a person's recorded incidences into a payroll header being calculated, and runs payroll
' generation behind a modal progress window. LeeAplicaIncidencia picks the person's incidences for
' the payroll period. For each one it then does one of these: replaces existing lines of the same
' concept, appends a new line, records a SILTRA period, sets the extra-pay proration or copies
' observations. The instance keeps the payroll id, person ids, database and save flag given to the
' four-argument constructor. Iniciar opens the progress window with itself as IVentana, and
' IniciarTareas runs GenerarNominas with those stored values.
Imports bdParlamento
Imports norbeno.Datos
Imports System.ComponentModel
Imports zendaVex

Namespace Calculos
	Partial Public Class Nominas
		Implements IVentanaProgreso

		Private Property idNomina As Integer
		Private ListaPersonas As List(Of Integer)
		''' <summary>
		''' Headers returned by GenerarNominas in IniciarTareas; stays Nothing if generation threw.
		''' </summary>
		Public ResultadoCalculo As List(Of bdParlamento.NOMINATRABAJADORCABECERA)
		Private Property bbdd As norbeno.Datos.BBDD
		' Backing field typed Object: the class then loads where WPF is absent (engine tests under Mono).
		Private _VentanaProgreso As Object
		Private Property VentanaProgreso As zendaVex.VentanaProgreso Implements IVentanaProgreso.VentanaProgreso
			Get
				Return CType(_VentanaProgreso, zendaVex.VentanaProgreso)
			End Get
			Set(value As zendaVex.VentanaProgreso)
				_VentanaProgreso = value
			End Set
		End Property
		''' <summary>
		''' Holds a non-cancellation failure from IniciarTareas so the caller can inspect it after
		''' the window closes.
		''' </summary>
		Friend Property ex As Exception Implements IVentanaProgreso.ex
		Private Property GuardarEnBD As Boolean
		''' <summary>
		''' Tipo filters which incidences apply: "T" takes all, "R" only retribution concepts, "D"
		''' only deduction concepts. Every concept referenced by an incidence must be in Conceptos,
		''' because lookups use First and throw otherwise.
		''' </summary>
		Private Shared Sub LeeAplicaIncidencia(Conceptos As List(Of CONCEPTOSGENERALES), nc As NOMINATRABAJADORCABECERA, per As PERSONAS, nomina As bdParlamento.NOMINAS, Grupo As String, Tipo As String, Tmiss As Double, Tmxss As Double, listaDePuestosTrabajo As Integer, Bd As parlamentoEntities, GrupoTarifa As String)
			Try
				' By default, only incidences starting exactly on the payroll's start date are
				' taken.
				Dim Incidencias As List(Of INCIDENCIAS) = per.INCIDENCIAS.Where(Function(x) x.FECHAINICIO = nomina.FECHAINICIO _
					And x.CONCEPTOSGENERALES.NOMBRE <> "OBSERVACIONES" _
					 ).ToList
				' For this payroll type, any incidence starting inside the payroll period is
				' taken, provided its ALTA matches the payroll's ABIERTA flag.
				If nomina.ENUMERACIONES1.CODIGO = "TIPONOM.S" Then
					Incidencias = per.INCIDENCIAS.Where(Function(x) x.FECHAINICIO >= nomina.FECHAINICIO _
						And x.FECHAINICIO <= nomina.FECHAFIN _
						And x.ALTA = nomina.ABIERTA _
						And x.CONCEPTOSGENERALES.NOMBRE <> "OBSERVACIONES" _
						 ).ToList
				End If
				For Each Incidencia In Incidencias
					If Incidencia.CONCEPTOSGENERALES.NOMBRE <> "OBSERVACIONES" Then
						If Incidencia.CONCEPTOSGENERALES.NOMBRE <> "PRORRATA PAGA EXTRA" Then
							Dim irpf As Double
							If per.SITUACIONACTUALIRPF Is Nothing Then
								irpf = 0
							Else
								' The person's current withholding rate becomes the fallback IRPF
								' when an incidence brings none of its own; with no IRPF situation
								' it is 0.
								irpf = Convert.ToDouble(per.SITUACIONACTUALIRPF.TIPODERETENCIONAAPLICAR)
							End If
							Dim TengoNomina As Integer = 1
							If nc Is Nothing Then
								TengoNomina = 0
							End If
							Dim concepto As CONCEPTOSGENERALES = Conceptos.Where(Function(x) x.IDCONCEPTOSGENERALES = Incidencia.IDCONCEPTOSGENERALES).First
							Dim lID As Integer
							If TengoNomina > 0 Then
								' Counts existing lines of the same concept; a non-zero count with
								' SUSTITUYECONCEPTO switches to replacing lines instead of adding
								' one.
								lID = nc.NOMINATRABAJADORLINEA.Where(Function(x) x.CONCEPTOSGENERALES.IDCONCEPTOSGENERALES = Incidencia.IDCONCEPTOSGENERALES).Count
							End If
							If Tipo.Trim = "T" Or (Tipo.Trim = "R" And concepto.RETRIBUCIONES) Or (Tipo.Trim = "D" And concepto.DEDUCCIONES) Then
								' Concept 1 also produces a SILTRA period, unless the incidence
								' belongs to a payroll whose description mentions "INCIDENCIA".
								If (concepto.IDCONCEPTOSGENERALES = 1 And Not Incidencia.NOMINAS.DESCRIPCION.Contains("INCIDENCIA")) Then
									Dim ide As Integer = nc.PERIODOSSILTRA.Count
									If ide <> 0 Then
										' Detaches the header's current periods and tranches from
										' the context before a new one is added.
										For Each Periodo In nc.PERIODOSSILTRA.ToList
											For Each Tramo In Periodo.TRAMOSSILTRA.ToList
												Bd.ObjectStateManager.ChangeObjectState(Tramo, Data.Entity.EntityState.Detached)
											Next
											Bd.ObjectStateManager.ChangeObjectState(Periodo, Data.Entity.EntityState.Detached)
										Next
									End If
									Dim FPaga As Date? = nomina.FECHAINICIO
									Dim fBaja As Date? = nomina.FECHAFIN
									If Incidencia.FECHAINICIO IsNot Nothing Then
										FPaga = Incidencia.FECHAINICIO
									End If
									If Incidencia.FECHAFIN IsNot Nothing Then
										fBaja = Incidencia.FECHAFIN
									End If
									' Days are inclusive: an incidence from the 1st to the 15th
									' gives 15. The amount is scaled to a 30-day base, so 600 over
									' 15 days becomes 1200.
									Dim iDia As Double = fBaja.Value.Subtract(FPaga.Value).TotalDays + 1
									AñadePeriodoTramoSiltra(per, FPaga.Value, fBaja.Value, iDia, "ACTI",
								   Convert.ToDouble(Incidencia.IMPORTE) / iDia * 30, 0, 100, nomina.FECHAINICIO.Value, nomina.FECHAFIN.Value, nc,
								   Tmiss, Tmxss, 0, 0, Bd, nomina, GrupoTarifa)
								End If
								If lID > 0 And Incidencia.SUSTITUYECONCEPTO Then
									' Matches lines by the incidence payroll's concept code first,
									' falling back to the concept's own code.
									Dim tmpCodigo = nc.NOMINATRABAJADORLINEA.Where(Function(x) x.CODIGOCONCEPTO = Incidencia.NOMINAS.CODIGOCONCEPTO).ToList
									If tmpCodigo.Count = 0 Then
										tmpCodigo = nc.NOMINATRABAJADORLINEA.Where(Function(x) x.CODIGOCONCEPTO = concepto.CODIGOCONCEPTO).ToList
									End If
									Dim pOk As Boolean = False
									For Each tmpLinea In tmpCodigo
										Dim con As CONCEPTOSGENERALES = Conceptos.Where(Function(x) x.IDCONCEPTOSGENERALES = tmpLinea.CONCEPTOSGENERALES.IDCONCEPTOSGENERALES).First
										' Only the first matching line takes the incidence values;
										' any further matching lines are zeroed so the amount is
										' not counted twice.
										If Not pOk Then
											'Esto es para añadirle a Seguridad Social el importe de la retribución/deducción que se va a sustituir
											If con.COTIZASEGURIDADSOCIAL = True Then
												' Takes the old line out of the Social Security
												' total before overwriting it. With a total of 1000
												' and an old retribution of 200, the total drops to
												' 800, and a new value of 250 brings it to 1050 at
												' the later step.
												nc.TOTALSEGURIDADSOCIAL = nc.TOTALSEGURIDADSOCIAL - tmpLinea.TOTALRETRIBUCIONES + tmpLinea.TOTALDEDUCCIONES
											End If
											If con.RETRIBUCIONES Then
												tmpLinea.TOTALRETRIBUCIONES = Math.Round(CDec(Incidencia.CANTIDAD * Incidencia.IMPORTE), 2, MidpointRounding.AwayFromZero)
											Else
												tmpLinea.TOTALDEDUCCIONES = Math.Round(CDec(Incidencia.CANTIDAD * Incidencia.IMPORTE), 2, MidpointRounding.AwayFromZero)
											End If
											If Tipo.Trim = "R" Then
												If Incidencia.IRPF.HasValue And Not Incidencia.IRPFFICHA Then
													tmpLinea.PORCENTAJEIRPF = Incidencia.IRPF
												Else
													tmpLinea.PORCENTAJEIRPF = irpf
												End If
											End If
											tmpLinea.CANTIDAD = Incidencia.CANTIDAD
											tmpLinea.IMPORTE = Incidencia.IMPORTE
											tmpLinea.VIENEDEINCIDENCIA = True
											If Incidencia.TEXTO <> "" Then
												' Description is the concept text plus the incidence
												' text, cut to at most 120 characters.
												tmpLinea.DESCRIPCIONCONCEPTO = (con.DESCRIPCION & " " & Incidencia.TEXTO).Substring(
																								0, Math.Min(Len(con.DESCRIPCION & " " & Incidencia.TEXTO), 120))
											End If
											If con.COTIZASEGURIDADSOCIAL = True Then
												nc.TOTALSEGURIDADSOCIAL = nc.TOTALSEGURIDADSOCIAL + tmpLinea.TOTALRETRIBUCIONES - tmpLinea.TOTALDEDUCCIONES
											End If
											pOk = True
										Else
											tmpLinea.CANTIDAD = 0
											tmpLinea.IMPORTE = 0
											tmpLinea.TOTALRETRIBUCIONES = 0
											tmpLinea.TOTALDEDUCCIONES = 0
											tmpLinea.DESCRIPCIONCONCEPTO = (con.DESCRIPCION & " " & Incidencia.TEXTO).Substring(
																							0, Math.Min(Len(con.DESCRIPCION & " " & Incidencia.TEXTO), 120))
										End If
									Next
								Else
									Dim Con As CONCEPTOSGENERALES = Conceptos.Where(Function(x) x.IDCONCEPTOSGENERALES = Incidencia.IDCONCEPTOSGENERALES).First
									' The budget application comes from the column named after the
									' trimmed Grupo. If Grupo names no such property, GetProperty
									' returns Nothing and the call fails. Person types 99, 100 and
									' 25 use the eventual, senior-post and labour columns instead.
									Dim APres As String = Con.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & Con.GetType.GetProperty("APLICACIONPRESUPUESTARIAFUNCIONARIO" & Trim(Grupo)).GetValue(Con, Nothing)
									Select Case Convert.ToInt32(per.IDTIPO)
										Case 99
											APres = Con.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & Con.APLICACIONPRESUPUESTARIAEVENTUAL
										Case 100
											APres = Con.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & Con.APLICACIONPRESUPUESTARIAALTOSCARGOS
										Case 25
											APres = Con.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & Con.APLICACIONPRESUPUESTARIALABORAL
									End Select
									If Incidencia.APLICACIONPRESUPUESTARIA IsNot Nothing Then APres = Incidencia.APLICACIONPRESUPUESTARIA
									' Drops the leading dot left when the concept's budget prefix
									' is empty.
									If APres.Trim.Substring(0, 1) = "." Then APres = APres.Trim.Substring(1)
									' Stores the effective rate back on the incidence itself: its
									' own IRPF unless flagged to use the personal file, otherwise
									' the person's rate.
									If Incidencia.IRPF.HasValue And Not Incidencia.IRPFFICHA Then
										Incidencia.IRPF = Incidencia.IRPF
									Else
										Incidencia.IRPF = irpf
									End If
									Dim wb As NOMINATRABAJADORLINEA = AñadeLineaNominaTrabajadorNew(
									   nc,
									   per,
									   Con.DESCRIPCION & " " & Incidencia.TEXTO,
									   APres,
									   Convert.ToDouble(Incidencia.CANTIDAD),
									   Convert.ToDouble(Incidencia.IMPORTE),
									   Con.RETRIBUCIONES,
									   Con.COTIZAIRPF,
									   Incidencia.COTIZASEGURIDADSOCIAL,
									   0,
									   0,
									   0, Con, Con.ORDEN, False, Convert.ToDouble(Incidencia.IRPF.Value), 1, 1, False, True, nomina.FECHAINICIO, nomina.FECHAFIN)
								End If
								' Links every applied incidence, whether replaced or added, to the
								' header.
								nc.INCIDENCIAS.Add(Incidencia)
							End If
						Else
							' Proration is set as quantity times amount without creating a payroll
							' line.
							nc.PRORRATAPAGAEXTRA = Incidencia.CANTIDAD * Incidencia.IMPORTE
						End If
					Else
						' Observations are kept to at most 549 characters.
						If Incidencia.TEXTO.Length < 549 Then
							nc.OBSERVACIONES = Incidencia.TEXTO
						Else
							nc.OBSERVACIONES = Incidencia.TEXTO.Substring(0, 549)
						End If
					End If
				Next
			Catch ex As Exception
				' Rewraps with the same message, keeping the original as inner exception.
				Throw New Exception(ex.Message, ex)
			End Try
		End Sub


		''' <summary>
		''' Returns True only when the user confirms cancellation in the dialog.
		''' </summary>
		Public Function Cancelar() As Boolean Implements IVentanaProgreso.Cancelar
			Return DevExpress.Xpf.Core.DXMessageBox.Show("¿Está seguro de querer cancelar la generación de nóminas?", "Atención", Windows.MessageBoxButton.YesNo) = Windows.MessageBoxResult.Yes
		End Function

		Public Sub IniciarTareas(Worker As BackgroundWorker) Implements IVentanaProgreso.IniciarTareas
			Try
				' Uses the values stored by the four-argument constructor; after the parameterless
				' one they are defaults.
				ResultadoCalculo = GenerarNominas(Worker, idNomina, ListaPersonas, bbdd, GuardarEnBD, True, False)
			Catch ex As Exception
				' A "PROCESO_CANCELADO" exception is swallowed so a user cancel is not reported as
				' an error.
				If ex.Message <> "PROCESO_CANCELADO" Then
					Me.ex = ex
				End If
			End Try
		End Sub

		Public Sub New()
		End Sub
		Public Sub New(idNomina As Integer, ListaPersonas As List(Of Integer), bd As norbeno.Datos.BBDD, GuardarEnBD As Boolean)
			Me.idNomina = idNomina
			Me.ListaPersonas = ListaPersonas
			bbdd = bd
			Me.GuardarEnBD = GuardarEnBD
		End Sub
		''' <summary>
		''' Shows the window modally, so this returns only after it closes. The result is True
		''' unless the window reports cancellation, and any error message is shown first.
		''' </summary>
		Public Function Iniciar() As Boolean Implements IVentanaProgreso.Iniciar
			VentanaProgreso = New zendaVex.VentanaProgreso
			VentanaProgreso.IVentana = Me
			VentanaProgreso.Title = "Generando nominas."
			VentanaProgreso.ShowDialog()
			If VentanaProgreso.MensajeError <> "" Then
				DevExpress.Xpf.Core.DXMessageBox.Show(VentanaProgreso.MensajeError, "Atención")
			End If
			Return Not VentanaProgreso.Cancelar
		End Function
	End Class
End Namespace
