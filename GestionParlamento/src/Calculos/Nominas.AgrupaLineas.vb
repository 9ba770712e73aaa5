' Merges a worker's payroll lines that share the same general concept, IRPF percentage and budget
' application into one combined line carrying the rounded sum. Groups with a single line, or with
' any description containing "COTIZACION", are left untouched. For each merged group, one combined
' line is added through AñadeLineaNominaTrabajadorNew, and breakdown lines may be linked to it.
' The header's IRPF and Social Security bases are reduced by each original line's amounts, and
' those lines are then detached from the context.
Imports System.Data.Entity
Imports System.Data.SqlClient
Imports System.Data.Objects.SqlClient
Imports System.Data.Objects
Imports zendaVex
Imports bdParlamento

Namespace Calculos
Partial Public Class Nominas
    Implements IVentanaProgreso

    ''' <summary>
    ''' The two dates are only passed on to the combined line. Unpaid-leave days or strike days
    ''' above zero force a breakdown line for every merged line.
    ''' </summary>
    Friend Shared Sub AgrupaNominaTrabajadorLinea(nc As NOMINATRABAJADORCABECERA, per As PERSONAS, Todoslosconceptosgenerales As List(Of CONCEPTOSGENERALES), bd As bdParlamento.parlamentoEntities, FechaInicioPuestoAgrupado As Date, FechaFinPuestoAgrupado As Date, DiasTotalesPermisosSinRetribuir As Integer, DiasHuelga As Integer)
        Try
            Dim nimpncfila As NOMINATRABAJADORLINEA = Nothing
            ' Distinct concepts versus distinct (concept, post) pairs; they are equal only when no
            ' concept spans two posts. For example, A on posts 1 and 2 plus B on post 1 gives 2
            ' versus 3.
            Dim numlineas As Integer = nc.NOMINATRABAJADORLINEA.GroupBy(Function(x) x.IDCONCEPTOGENERAL).Count
            Dim numlineaspuestos As Integer = nc.NOMINATRABAJADORLINEA.GroupBy(Function(x) New With {Key x.IDCONCEPTOGENERAL, Key x.IDPUESTOTRABAJO}).Count
            Dim grupos = From nf In nc.NOMINATRABAJADORLINEA
                         Group By idcg = nf.IDCONCEPTOGENERAL, irpf = nf.PORCENTAJEIRPF, apli = nf.APLICACIONPRESUPUESTARIA Into concagr = Group, Count
            For Each Grp In grupos
                ' Summed before rounding to cents, away from zero; 1×10.004 plus 1×5.001 gives
                ' 15.005, which becomes 15.01.
                Dim totalcon As Decimal = Math.Round(CDec(Grp.concagr.Sum(Function(x) x.CANTIDAD * x.IMPORTE)), 2, MidpointRounding.AwayFromZero)

                Dim add As Boolean = 0
                If Grp.concagr.Count > 1 And Not Grp.concagr.Any(Function(x) x.DESCRIPCIONCONCEPTO.Contains("COTIZACION")) Then
                    add = True
                    ' When any line came from an incidence, no detail text is extracted and the
                    ' flag travels to the combined line.
                    Dim aplistatuto As Boolean = Grp.concagr.Any(Function(x) x.VIENEDEINCIDENCIA)
                    For Each ln In Grp.concagr
                        ' Every concept id in the lines must be present in the list, or First
                        ' throws InvalidOperationException.
                        Dim cg As CONCEPTOSGENERALES = Todoslosconceptosgenerales.Where(Function(x) x.IDCONCEPTOGENERAL = ln.IDCONCEPTOGENERAL).First
                        Dim detalletrabajador As String = ""
                        If Not aplistatuto Then
                            ' The three checks run in order and each can overwrite the last, so a
                            ' comma in the first description wins. With "PLUS (A)" and "PLUS (B)"
                            ' the detail becomes "(A)"; with identical descriptions it is the
                            ' whole description.
                            If Grp.concagr.First.DESCRIPCIONCONCEPTO.Contains("(") Then

                                If Grp.concagr.GroupBy(Function(x) x.DESCRIPCIONCONCEPTO).Count > 1 Then

                                    Dim inicio As Integer = Grp.concagr.First().DESCRIPCIONCONCEPTO.IndexOf("(")
                                    detalletrabajador = Grp.concagr.First().DESCRIPCIONCONCEPTO.Substring(inicio)
                                Else
                                    detalletrabajador = Grp.concagr.First.DESCRIPCIONCONCEPTO
                                End If
                            End If
                            If Grp.concagr.Any(Function(x) x.DESCRIPCIONCONCEPTO.Contains("(")) Then
                                If Grp.concagr.GroupBy(Function(x) x.DESCRIPCIONCONCEPTO).Count > 1 Then

                                    Dim trabajador As NOMINATRABAJADORLINEA = Grp.concagr.First(Function(x) x.DESCRIPCIONCONCEPTO.Contains("("))
                                    Dim inicio As Integer = trabajador.DESCRIPCIONCONCEPTO.IndexOf("(")
                                    detalletrabajador = trabajador.DESCRIPCIONCONCEPTO.Substring(inicio)
                                Else
                                    detalletrabajador = Grp.concagr.First.DESCRIPCIONCONCEPTO
                                End If
                            End If
                            If Grp.concagr.First.DESCRIPCIONCONCEPTO.Contains(",") Then

                                If Grp.concagr.GroupBy(Function(x) x.DESCRIPCIONCONCEPTO).Count > 1 Then

                                    Dim inicio As Integer = Grp.concagr.First().DESCRIPCIONCONCEPTO.IndexOf(",")
                                    detalletrabajador = Grp.concagr.First().DESCRIPCIONCONCEPTO.Substring(inicio)
                                Else
                                    detalletrabajador = Grp.concagr.First.DESCRIPCIONCONCEPTO
                                End If
                            End If
                        End If
                        ' Clearing add after the first line means each group yields one combined
                        ' line, and a zero total yields none. nimpncfila keeps that line for the
                        ' breakdown calls that follow.
                        If add And totalcon <> 0 Then
                            ' Uses this group's own total.
                            Dim suma = CDbl(totalcon)
                            suma = Math.Round(suma, 2, MidpointRounding.AwayFromZero)
                            ' A detail that already holds the concept name is used alone. A line
                            ' tied to a post gets only the concept name, and any other line gets
                            ' the name plus the detail.
                            If detalletrabajador.Contains(cg.DESCRIPCION) Then
                                nimpncfila = AñadeLineaNominaTrabajadorNew(nc, per, detalletrabajador, ln.APLICACIONPRESUPUESTARIA, 1, suma, cg.RETRIBUCIONES, cg.COTIZAIRPF, cg.COTIZASEGURIDADSOCIAL, 0, 0, 0, cg, ln.ORDEN, True, CDbl(ln.PORCENTAJEIRPF), 1, 1, True, aplistatuto, FechaInicioPuestoAgrupado, FechaFinPuestoAgrupado)
                            Else
                                If ln.IDPUESTOTRABAJO <> 0 Then
                                    nimpncfila = AñadeLineaNominaTrabajadorNew(nc, per, cg.DESCRIPCION.Trim, ln.APLICACIONPRESUPUESTARIA, 1, suma, cg.RETRIBUCIONES, cg.COTIZAIRPF, cg.COTIZASEGURIDADSOCIAL, 0, 0, 0, cg, ln.ORDEN, True, CDbl(ln.PORCENTAJEIRPF), 1, 1, True, aplistatuto, FechaInicioPuestoAgrupado, FechaFinPuestoAgrupado)
                                Else
                                    nimpncfila = AñadeLineaNominaTrabajadorNew(nc, per, cg.DESCRIPCION.Trim & " " & detalletrabajador, ln.APLICACIONPRESUPUESTARIA, 1, suma, cg.RETRIBUCIONES, cg.COTIZAIRPF, cg.COTIZASEGURIDADSOCIAL, 0, 0, 0, cg, ln.ORDEN, True, CDbl(ln.PORCENTAJEIRPF), 1, 1, True, aplistatuto, FechaInicioPuestoAgrupado, FechaFinPuestoAgrupado)
                                End If
                            End If
                            add = False


                        End If
                        ' Each original line is kept as a breakdown entry, linked to the combined
                        ' line, whenever the total is non-zero and any of these conditions holds.
                        If ((numlineas = numlineaspuestos) Or ln.IDPUESTOTRABAJO <> 0 Or aplistatuto Or DiasTotalesPermisosSinRetribuir > 0 Or DiasHuelga > 0) And totalcon <> 0 Then
                            AñadeLineaNominaTrabajadordesglose(nc, per, ln, " ", nimpncfila)
                        End If
                        ' The merged line's retributions leave the base and its deductions return
                        ' to it, because the line itself is about to be dropped.
                        If cg.COTIZAIRPF Then nc.TOTALIRPF = nc.TOTALIRPF - ln.TOTALRETRIBUCIONES + ln.TOTALDEDUCCIONES
                        If cg.COTIZASEGURIDADSOCIAL Then nc.TOTALSEGURIDADSOCIAL = nc.TOTALSEGURIDADSOCIAL - ln.TOTALRETRIBUCIONES + ln.TOTALDEDUCCIONES
                        ' Detaching stops the context tracking the line, so saving changes will
                        ' not persist it.
                        bd.ObjectStateManager.ChangeObjectState(ln, System.Data.Entity.EntityState.Detached)
                    Next
                End If
            Next
            ' The query is deferred, so it reads the line collection as it stands after the merge
            ' loop.
            Dim nl = From ln In nc.NOMINATRABAJADORLINEA
                     Where ln.TOTALDEDUCCIONES = 0 And ln.TOTALRETRIBUCIONES = 0
                     Select ln
            For Each lineaElim As NOMINATRABAJADORLINEA In nl
            Next
        Catch ex As Exception
            ' The new exception keeps the original message and carries the original as
            ' InnerException.
            Throw New Exception(ex.Message, ex)

        End Try
        Return
    End Sub


End Class
End Namespace
