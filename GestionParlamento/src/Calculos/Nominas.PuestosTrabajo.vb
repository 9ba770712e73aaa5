' Splits each of a person's positions within one payroll period into dated segments, each with day
' counts and percentages, for the Nominas payroll calculations. PuestosTrabajoMes narrows every
' position to the period and cuts out the stretches covered by working-hour reductions, then those
' covered by part-time records. It adds one PuestoDeTrabajo per cut stretch and one for whatever
' remains of the position. Reductions and part-time records are read from the person, not the
' position, so every position of the month is cut by the same records. ValorNumericoEnumeracion is
' a separate lookup of a numeric value by code.
Imports bdParlamento
Imports System.Data.Entity
Imports zendaVex
Imports norbeno.Extensiones

Namespace Calculos
Partial Public Class Nominas
    Implements IVentanaProgreso

    ''' <summary>
    ''' The stored CODIGO is trimmed but Codigo is compared as given, so padding in Codigo prevents
    ''' a match, and First throws when no entry matches.
    ''' </summary>
    Public Shared Function ValorNumericoEnumeracion(ByVal Enumeraciones As List(Of ENUMERACIONES), ByVal Codigo As String) As Double
        Return CDbl(Enumeraciones.Where(Function(x) x.CODIGO.Trim() = Codigo).First().VALORNUMERICO1)
    End Function

    Public Shared Function PuestosTrabajoMes(ByVal Puestos As List(Of PUESTOSTRABAJO), ByVal numnominas As bdParlamento.NOMINAS, ByVal per As PERSONAS) As PuestosDeTrabajoEnUnMes
        Try
            Dim diasSegunSS As Integer = 0
            Dim diasRealesnumnominasS As Integer = 0
            Dim diasSegunSSrea As Integer = 0
            Dim diasRealesnumnominas As Integer = 0
            ' Inclusive length of the payroll period: a period from the 1st to the 30th has 29
            ' days of difference plus one, so 30. Every segment receives this unchanged.
            Dim diastotales As Integer = CInt(numnominas.FECHAFIN.Value.Subtract(numnominas.FECHAINICIO.Value).TotalDays + 1)
            Dim PorcentajeJornada As Double = 1
            Dim PorcentajeParcialidad As Double = 1
            Dim puestosMes As New PuestosDeTrabajoEnUnMes

            Dim fechadesdeReal As Date? = numnominas.FECHAINICIO
            Dim fechahastaReal As Date? = numnominas.FECHAFIN
            If fechadesdeReal <= per.FECHAALTA Then
                fechadesdeReal = per.FECHAALTA
            End If
            If fechahastaReal >= per.FECHABAJA Then
                fechahastaReal = per.FECHABAJA
            End If

            ' Only this person's positions whose cost centre has IMPUTACION S or N are taken, in
            ' start-date order, and each yields zero or more segments.
            For Each puesto In (From x In Puestos
                                Where ((x.CENTROCOSTES.IMPUTACION = "S" OrElse x.CENTROCOSTES.IMPUTACION = "N") AndAlso x.IDPERSONA = per.IDPERSONA)
                                Order By x.FECHAINICIO).ToList()
                Dim fechahasta As Date? = puesto.FECHAFIN
                If puesto.FECHAFIN Is Nothing Then
                    fechahasta = numnominas.FECHAFIN
                End If
                ' fechadesde is the later of the period start and the position start, and an
                ' open-ended position runs to the period end.
                Dim fechadesde As Date? = CType(IIf(numnominas.FECHAINICIO.Value > puesto.FECHAINICIO.Value, numnominas.FECHAINICIO, puesto.FECHAINICIO), Date?)
                fechahasta = numnominas.FECHAFIN.Minimo(fechahasta)
                ' Inclusive days from fechadesde to fechahasta, floored at 0. This is computed
                ' before the extension below, so it keeps the position's own end.
                diasSegunSSrea = CInt(Math.Max(0, fechahasta.Value.Subtract(fechadesde.Value).TotalDays + 1))

                If per.FECHABAJA.HasValue Then
                    If puesto.FECHAFIN.HasValue Then
                        ' For a person leaving by retirement or at the end of the legislature, a
                        ' position ending inside the period is stretched to the period end. Only
                        ' diasSegunSS sees the stretch: a position running from the 1st of a
                        ' 1-to-30 period counts 30 days there.
                        If puesto.FECHAFIN <= numnominas.FECHAFIN And puesto.FECHAFIN >= numnominas.FECHAINICIO And (per.CAUSABAJA.DESCRIPCION.Trim = "JUBILACIÓN" Or per.CAUSABAJA.DESCRIPCION.Trim = "ULTIMO MES LEGISLATURA") Then
                            fechahasta = numnominas.FECHAFIN.Value
                        End If
                    End If
                End If

                diasSegunSS = CInt(fechahasta.Value.Subtract(fechadesde.Value).TotalDays + 1)
                PorcentajeJornada = 1
                PorcentajeParcialidad = 1

                ' These lists are filtered like the positions but come from the person, so the
                ' same reductions and part-time records are applied again for every position.
                Dim reducciones As List(Of REDUCCIONDEJORNADA) = (From x In per.REDUCCIONDEJORNADA
                                                                  Where ((x.CENTROCOSTES.IMPUTACION = "S" OrElse x.CENTROCOSTES.IMPUTACION = "N") AndAlso x.IDPERSONA = per.IDPERSONA)
                                                                  Order By x.FECHAINICIO).ToList()

                Dim parcialidades As List(Of TRABAJADORTIEMPOPARCIAL) = (From x In per.TRABAJADORTIEMPOPARCIAL
                                                                         Where ((x.CENTROCOSTES.IMPUTACION = "S" OrElse x.CENTROCOSTES.IMPUTACION = "N") AndAlso x.IDPERSONA = per.IDPERSONA)
                                                                         Order By x.FECHAINICIO).ToList()

                If reducciones.Count > 0 Then
                    For Each reduccion In reducciones

                        PorcentajeJornada = 1
                        PorcentajeParcialidad = 1

                        Dim fechdesdeRed As Date? = reduccion.FECHAINICIO
                        ' Each reduction is clipped to the current window. A missing FECHAINICIO
                        ' or FECHAFIN makes the nullable comparison false, so the window edge is
                        ' used instead.
                        If reduccion.FECHAINICIO >= fechadesde Then
                            fechdesdeRed = reduccion.FECHAINICIO
                        Else
                            fechdesdeRed = fechadesde
                        End If

                        Dim fechahastaRed As Date?
                        If reduccion.FECHAFIN <= fechahasta Then
                            fechahastaRed = reduccion.FECHAFIN
                        Else
                            fechahastaRed = fechahasta
                        End If

                        If fechahastaRed > fechahasta Then
                            fechahastaRed = fechahasta
                        End If

                        ' A reduction that does not overlap the window adds no segment.
                        If fechdesdeRed > fechahastaRed Then
                            Continue For
                        End If

                        diasRealesnumnominas = CInt(Math.Max(0, fechahastaRed.Value.Subtract(fechdesdeRed.Value).TotalDays + 1))
                        ' Reduction days are taken out of both counters, while part-time days
                        ' below reduce only diasSegunSS.
                        diasSegunSS = diasSegunSS - diasRealesnumnominas
                        diasSegunSSrea = diasSegunSSrea - diasRealesnumnominas

                        PorcentajeJornada = CDbl(reduccion.PORCENTAJEDEREDUCCION)

                        ' The window shrinks only when the reduction touches one of its edges.
                        ' With a window from the 1st to the 30th and a reduction from the 1st to
                        ' the 10th, fechadesde moves to the 11th and diasSegunSS drops from 30 to
                        ' 20. A reduction strictly inside the window moves neither edge.
                        If fechdesdeRed = fechadesde And fechahastaRed <> fechahasta Then
                            fechadesde = fechahastaRed.Value.AddDays(1)
                        End If

                        If fechahastaRed = fechahasta And fechadesde <> fechdesdeRed Then
                            fechahasta = fechdesdeRed.Value.AddDays(-1)
                        End If

                        ' Each reduced stretch becomes its own segment, carrying the reduction's
                        ' percentage and its day count in both day fields.
                        puestosMes.puestos.Add(New PuestoDeTrabajo(puesto.IDPUESTOSTRABAJO, CInt(puesto.IDTIPOPUESTOTRABAJO), fechdesdeRed.Value, fechahastaRed.Value, diasRealesnumnominas, diasRealesnumnominas, diastotales, PorcentajeJornada, PorcentajeParcialidad, 0, CInt(puesto.IDTIPO), puesto.GRUPOTARIFA))
                    Next
                End If

                If parcialidades.Count > 0 Then
                    PorcentajeJornada = 1
                    PorcentajeParcialidad = 1

                    For Each parcialidad In parcialidades

                        Dim fechdesdePar As Date? = parcialidad.FECHAINICIO
                        ' Part-time records are clipped to the window already narrowed by the
                        ' reductions, and an open FECHAFIN runs to the window end.
                        If parcialidad.FECHAINICIO >= fechadesde Then
                            fechdesdePar = parcialidad.FECHAINICIO
                        Else
                            fechdesdePar = fechadesde
                        End If

                        Dim fechahastaPar As Date?

                        If parcialidad.FECHAFIN Is Nothing OrElse parcialidad.FECHAFIN >= fechahasta Then
                            fechahastaPar = fechahasta
                        Else
                            fechahastaPar = parcialidad.FECHAFIN
                        End If

                        If fechdesdePar > fechahastaPar Then
                            Continue For
                        End If

                        diasRealesnumnominas = CInt(Math.Max(0, fechahastaPar.Value.Subtract(fechdesdePar.Value).TotalDays + 1))
                        diasSegunSS = diasSegunSS - diasRealesnumnominas

                        PorcentajeJornada = CDbl(parcialidad.PORCENTAJEPARCIALIDAD)

                        ' Uses the same edge trimming as for reductions, so a part-time record at
                        ' either end of the window leaves a shorter remainder for the final
                        ' segment.
                        If fechdesdePar = fechadesde And fechahastaPar <> fechahasta Then
                            fechadesde = fechahastaPar.Value.AddDays(1)
                        End If

                        If fechahastaPar = fechahasta And fechadesde <> fechdesdePar Then
                            fechahasta = fechdesdePar.Value.AddDays(-1)
                        End If

                        puestosMes.puestos.Add(New PuestoDeTrabajo(puesto.IDPUESTOSTRABAJO, CInt(puesto.IDTIPOPUESTOTRABAJO), fechdesdePar.Value, fechahastaPar.Value, diasRealesnumnominas, diasRealesnumnominas, diastotales, PorcentajeJornada, PorcentajeParcialidad, 0, CInt(puesto.IDTIPO), puesto.GRUPOTARIFA))
                    Next
                End If

                PorcentajeJornada = 1
                PorcentajeParcialidad = 1

                ' With percentages reset to 1, the remainder is added when days are left. It is
                ' also added when the person left on the day before the period start for the end
                ' of the legislature, in which case the segment may carry zero or fewer days.
                If diasSegunSS > 0 Or (per.FECHABAJA IsNot Nothing AndAlso numnominas.FECHAINICIO.Value.AddDays(-1).Date = per.FECHABAJA AndAlso per.CAUSABAJA.DESCRIPCION.Trim = "ULTIMO MES LEGISLATURA") Then
                    puestosMes.puestos.Add(New PuestoDeTrabajo(puesto.IDPUESTOSTRABAJO, CInt(puesto.IDTIPOPUESTOTRABAJO), fechadesde.Value, fechahasta.Value, diasSegunSS, diasSegunSSrea, diastotales, PorcentajeJornada, PorcentajeParcialidad, 0, CInt(puesto.IDTIPO), puesto.GRUPOTARIFA))
                End If
            Next

            Return puestosMes
        Catch ex As Exception
            ' Callers receive a plain Exception with the original message, and the original
            ' exception is kept as InnerException.
            Throw New Exception(ex.Message, ex)
        End Try
    End Function
End Class
End Namespace
