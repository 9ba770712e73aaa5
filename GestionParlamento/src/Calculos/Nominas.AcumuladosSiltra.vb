' Rebuilds the accumulated tranche totals of a SILTRA period. The shared method zeroes the
' non-modifiable accumulating tranches and adds each modifiable tranche's amounts into the tranche
' of its target type. It then attaches newly created totals to the period, sets the
' non-accumulating non-modifiable tranches to per-type sums, and removes empty accumulating
' tranches that nothing feeds into. It does not save changes itself.
Imports bdParlamento
Imports GestionParlamento.Utilidades
Imports ListadosParlamento
Imports zendaVex

Namespace Calculos

Partial Public Class Nominas
    Implements IVentanaProgreso

#Region "Deshacer Cálculo Nóminas"

    Private Shared Sub RecalculaAcumuladoPeriodoSiltra(ByVal bd As parlamentoEntities, ByVal per As PERIODOSSILTRA)

        ' Obtenemos los tramos SS actuales que se acumulan
        Dim tramosSSactuales = per.TRAMOSSILTRA.Where(Function(x) x.TIPOSTRAMOS.IDCODIGOTRAMOACUMULA IsNot Nothing And Not x.TIPOSTRAMOS.MODIFICABLE).ToList
        ' Totals are rebuilt from zero so that repeated calls do not add the same amounts twice.
        For Each tramoAcuma In tramosSSactuales
            tramoAcuma.IMPORTEGLOBAL = 0
            tramoAcuma.IMPORTEEMPRESA = 0
            tramoAcuma.IMPORTETRABAJADOR = 0
        Next

        ' Los añadimos a un tramo nuevo en ese tipo

        For Each trSS In per.TRAMOSSILTRA.Where(Function(x) x.TIPOSTRAMOS.IDCODIGOTRAMOACUMULA IsNot Nothing And x.TIPOSTRAMOS.MODIFICABLE)
            Dim antTramo As TRAMOSSILTRA = Nothing
            ' A tranche whose type has RESTAENACUMULADO subtracts: 200 contributes -200 to its
            ' target.
            Dim signo = If(trSS.TIPOSTRAMOS.RESTAENACUMULADO, -1, 1)
            If tramosSSactuales.Any(Function(x) x.IDTIPOTRAMO = trSS.TIPOSTRAMOS.IDCODIGOTRAMOACUMULA) Then
                antTramo = tramosSSactuales.First(Function(x) x.IDTIPOTRAMO = trSS.TIPOSTRAMOS.IDCODIGOTRAMOACUMULA)
            Else

                ' First throws if no tranche type matches the target code.
                Dim tipoTramoAcumulado = bd.TIPOSTRAMOS.First(Function(x) x.IDTIPOTRAMOS = trSS.TIPOSTRAMOS.IDCODIGOTRAMOACUMULA)
                antTramo = New TRAMOSSILTRA
                antTramo.IDTIPOTRAMO = tipoTramoAcumulado.IDTIPOTRAMOS
                antTramo.TIPOSTRAMOS = tipoTramoAcumulado
                antTramo.PORCENTAJEEMPRESA = 0
                antTramo.PORCENTAJETRABAJADOR = 0
                tramosSSactuales.Add(antTramo)
            End If
            ' Example: modifiable tranches of 300 and 200 (the latter subtracting) into one target
            ' leave it at 100.
            antTramo.IMPORTEGLOBAL += trSS.IMPORTEGLOBAL * signo
            antTramo.IMPORTEEMPRESA += trSS.IMPORTEEMPRESA * signo
            antTramo.IMPORTETRABAJADOR += trSS.IMPORTETRABAJADOR * signo
        Next

        For Each tramoSStotalAcumula In tramosSSactuales
            Dim antTramo As TRAMOSSILTRA = Nothing
            ' A new total is attached only when the period has no tranche of that type yet;
            ' otherwise the rebuilt total is discarded.
            If per.TRAMOSSILTRA.Any(Function(x) x.IDTIPOTRAMO = tramoSStotalAcumula.IDTIPOTRAMO) Then
                antTramo = per.TRAMOSSILTRA.First(Function(x) x.IDTIPOTRAMO = tramoSStotalAcumula.IDTIPOTRAMO)
            Else
                per.TRAMOSSILTRA.Add(tramoSStotalAcumula)
            End If
        Next

        ' Acumulamos los no modificables
        Dim ssNoModif = per.TRAMOSSILTRA.Where(Function(x) x.TIPOSTRAMOS.IDCODIGOTRAMOACUMULA Is Nothing And Not x.TIPOSTRAMOS.MODIFICABLE).ToList
        For Each trSSNoModificable In ssNoModif
            ' The sum includes the tranche's own current value, so 100 plus another 50 of the same
            ' type gives 150.
            trSSNoModificable.IMPORTEGLOBAL = per.TRAMOSSILTRA.Where(Function(x) x.IDTIPOTRAMO = trSSNoModificable.IDTIPOTRAMO).Sum(Function(x) x.IMPORTEGLOBAL)
            trSSNoModificable.IMPORTEEMPRESA = per.TRAMOSSILTRA.Where(Function(x) x.IDTIPOTRAMO = trSSNoModificable.IDTIPOTRAMO).Sum(Function(x) x.IMPORTEEMPRESA)
            trSSNoModificable.IMPORTETRABAJADOR = per.TRAMOSSILTRA.Where(Function(x) x.IDTIPOTRAMO = trSSNoModificable.IDTIPOTRAMO).Sum(Function(x) x.IMPORTETRABAJADOR)
        Next


        ' And binds tighter than AndAlso, so the three zero checks apply only to non-modifiable
        ' accumulating tranches.
        Dim trVaciosNoModfif = per.TRAMOSSILTRA.Where(Function(x) x.TIPOSTRAMOS.IDCODIGOTRAMOACUMULA IsNot Nothing And Not x.TIPOSTRAMOS.MODIFICABLE AndAlso x.IMPORTEGLOBAL = 0 And x.IMPORTEEMPRESA = 0 And x.IMPORTETRABAJADOR = 0).ToList

        For x = trVaciosNoModfif.Count - 1 To 0 Step -1
            Dim tramos = trVaciosNoModfif.Item(x)
            ' A Nothing accumulation code compares as Nothing, which If turns into False, so such
            ' tranches never keep an empty one alive.
            If Not per.TRAMOSSILTRA.Any(Function(xx) If(xx.TIPOSTRAMOS.IDCODIGOTRAMOACUMULA = tramos.IDTIPOTRAMO, False)) Then per.TRAMOSSILTRA.Remove(tramos)

        Next

    End Sub

#End Region

End Class

End Namespace
