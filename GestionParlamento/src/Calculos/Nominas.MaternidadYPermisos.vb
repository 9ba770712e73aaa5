' Builds, for one person and one payroll period, the monthly segments for maternity or reduced
' working hours, direct-payment differences and unpaid leave. Each shared function picks the
' person's records that overlap the payroll and trims each one to the payroll and grouped-post
' dates. It counts the inclusive days and turns them into social-security days on a 30-day month.
' It prorates a base from those days and adds an entry to the collection it returns. It also
' passes the segment to AñadePeriodoTramoSiltra with a type code. The functions share no state, so
' they can be called in any order.
Imports bdParlamento
Imports norbeno
Imports norbeno.Extensiones
Imports zendaVex

Namespace Calculos
Partial Public Class Nominas
    Implements IVentanaProgreso

    '‘=========================================================================================
    '‘ Nombre: MaternidadMes
    '‘ Creación: 29/03/2017
    '‘ Que hace: crear los periodos de maternidad que se dan.    
    Public Shared Function MaternidadMes(per As PERSONAS, nomina As bdParlamento.NOMINAS, basemes As Double, FechaInicioPuestoAgrupado As Date?, FechaFinPuestoAgrupado As Date?, nc As NOMINATRABAJADORCABECERA, Tmiss As Double, Tmxss As Double, Bd As parlamentoEntities, GrupoTarifa As String)
        Dim dias As Integer = 0
        Dim diasSS As Integer = 0
        Dim basefinal As Double = 0
        Dim baseRJOM As Double = 0
        Dim basePagada As Double = 0
        Dim periodos As New MaternidadesPeriodos
        ' A record overlaps when it starts on or before the payroll end and ends on or after the
        ' payroll start, and an open record counts as running to the payroll end.
        For Each maternidad As bdParlamento.MATERNIDADES In per.MATERNIDADES.Where(Function(x) x.FECHAINICIO <= nomina.FECHAFIN And If(x.FECHAFIN, nomina.FECHAFIN) >= nomina.FECHAINICIO).ToList
            Dim FechaIniTram As Date?
            Dim FechaFinTram As Date? = maternidad.FECHAFIN
            Dim diasSinAjuste As Integer
            Dim Trma As Double
            If maternidad.FECHAFIN Is Nothing Then FechaFinTram = nomina.FECHAFIN
            'Recorto la fecha por si coincide con el cambio de puesto
            FechaIniTram = FechaInicioPuestoAgrupado.Maximo(nomina.FECHAINICIO.Maximo(maternidad.FECHAINICIO))
            ' Maximo and Minimo narrow the segment to the latest of the post, payroll and record
            ' starts and the earliest of their ends.
            FechaFinTram = FechaFinPuestoAgrupado.Minimo(nomina.FECHAFIN.Minimo(FechaFinTram))

            ' Inclusive count, clamped at zero when the trimmed end falls before the start; for
            ' example 10 to 31 March gives 22.
            dias = Math.Max(0, (FechaFinTram.Value - FechaIniTram.Value).TotalDays + 1)
            ' In a 31-day payroll, a segment starting after day one loses a day so it fits a
            ' 30-day month: starting 10 March gives 22 - 1 = 21 = 30 - 9.
            If FechaIniTram > nomina.FECHAINICIO AndAlso (nomina.FECHAFIN.Value - nomina.FECHAINICIO.Value).TotalDays + 1 = 31 Then dias -= 1
            ' This value already includes the 31-day correction above, but not the corrections
            ' that follow.
            diasSinAjuste = dias
            ' A segment from day one that ends early in a 31-day month also loses a day: 1 to 20
            ' March gives 19.
            If FechaIniTram = nomina.FECHAINICIO AndAlso
                FechaFinTram < nomina.FECHAFIN AndAlso
                (nomina.FECHAFIN.Value - nomina.FECHAINICIO.Value).TotalDays + 1 = 31 Then dias -= 1
            ' A February segment starting mid-month is padded to a 30-day month: 15 to 28 February
            ' is 14 days, plus 2 gives 16 = 30 - 14.
            If FechaIniTram > nomina.FECHAINICIO AndAlso (nomina.FECHAFIN.Value - nomina.FECHAINICIO.Value).TotalDays + 1 = 28 AndAlso nomina.MES = 2 Then dias += 2
            ' The same padding for a 29-day February, adding one day.
            If FechaIniTram > nomina.FECHAINICIO AndAlso (nomina.FECHAFIN.Value - nomina.FECHAINICIO.Value).TotalDays + 1 = 29 AndAlso nomina.MES = 2 Then dias += 1
            basefinal = 0
            ' The maternity record's own base takes precedence over the person's base before the
            ' leave, and basemes is used when neither gives a non-zero value.
            If per.BASEANTERIORALABAJA IsNot Nothing Then basefinal = Convert.ToDouble(per.BASEANTERIORALABAJA.Value)
            If maternidad.BASECOTIZACIONSEGURIDADSOCIAL IsNot Nothing Then basefinal = Convert.ToDouble(maternidad.BASECOTIZACIONSEGURIDADSOCIAL.Value)
            If basefinal = 0 Then basefinal = basemes
            diasSS = Math.Min(30, dias)
            ' Turns the percentage into a fraction (100 gives 1), and the percentage must be set
            ' because .Value is read.
            Trma = Convert.ToDouble((maternidad.PORCENTAJEREDUCCIONJORNADA / 100).Value)
            ' A full 28-day February counts as 30 social-security days.
            If nomina.MES = 2 And dias = 28 Then diasSS = 30
            ' Paid share of the base: basefinal 1500 with 30 days and Trma 0.5 gives 750.
            basePagada = Math.Round(basefinal / 30 * diasSS * Trma, 2, MidpointRounding.AwayFromZero)
            ' The worked share comes from basemes: 2000 with 30 days and Trma 0.5 gives 1000.
            baseRJOM = Math.Round(basemes / 30 * diasSS * (1 - Trma), 2, MidpointRounding.AwayFromZero)

            ' The stored day counts are scaled by the same fraction, for example 30 days at 0.5
            ' gives 15.
            periodos.maternidad.Add(New Maternidades(maternidad.IDMATERNIDADES, Math.Round(dias * Trma, 2, MidpointRounding.AwayFromZero), Math.Round(diasSS * Trma, 2, MidpointRounding.AwayFromZero), diasSinAjuste, basePagada))
            ' A fraction of 1 is full maternity with no worked base, and anything lower is sent as
            ' RJOM with both bases and the percentage.
            If Trma = 1 Then
                AñadePeriodoTramoSiltra(per, FechaIniTram, FechaFinTram, diasSS, "MAT", basePagada, 0, 0, nomina.FECHAINICIO, nomina.FECHAFIN, nc, Tmiss, Tmxss, 0, 0, Bd, nomina, GrupoTarifa)
            Else
                AñadePeriodoTramoSiltra(per, FechaIniTram, FechaFinTram, diasSS, "RJOM", basePagada, baseRJOM, Trma * 100, nomina.FECHAINICIO, nomina.FECHAFIN, nc, Tmiss, Tmxss, 0, 0, Bd, nomina, GrupoTarifa)
            End If

        Next
        ' The collection is empty when no maternity record overlaps the payroll.
        Return periodos
    End Function

    '‘=========================================================================================
    '‘ Nombre: PagoDirectoMes
    '‘ Creación: 18/04/2017
    '‘ Que hace: crear los periodos de pago directo que se dan.    
    Public Shared Function PagoDirectoMes(per As PERSONAS, nomina As bdParlamento.NOMINAS, basemes As Double, FechaInicioPuestoAgrupado As Date?, FechaFinPuestoAgrupado As Date?, nc As NOMINATRABAJADORCABECERA, Tmiss As Double, Tmxss As Double, Bd As parlamentoEntities, GrupoTarifa As String)
        Dim dias As Integer = 0
        Dim diasSS As Integer = 0
        Dim BaseBonificada As Double = 0
        Dim basefinal As Double = 0
        Dim basePagar As Double = 0

        Dim PagoDirecto As New PagoDirectoSeguridadSocial
        For Each pagoDelegado As DIFERENCIAPAGODELEGADO In per.DIFERENCIAPAGODELEGADO.Where(Function(x) x.FECHAINICIO <= nomina.FECHAFIN And If(x.FECHAFIN, nomina.FECHAFIN) >= nomina.FECHAINICIO).ToList
            Dim FechaIniTram As Date?
            Dim FechaFinTram As Date? = pagoDelegado.FECHAFIN
            If pagoDelegado.FECHAFIN Is Nothing Then FechaFinTram = nomina.FECHAFIN
            'Recorto la fecha por si coincide con el cambio de puesto
            FechaIniTram = FechaInicioPuestoAgrupado.Maximo(nomina.FECHAINICIO.Maximo(pagoDelegado.FECHAINICIO))
            FechaFinTram = FechaFinPuestoAgrupado.Minimo(nomina.FECHAFIN.Minimo(FechaFinTram))
            'Compruebo si fue dado de baja, si se dio de baja se pondra que el periodo finalizo ese dia
            If per.FECHABAJA >= nomina.FECHAINICIO And per.FECHABAJA <= nomina.FECHAFIN Then FechaFinTram = FechaFinTram.Minimo(per.FECHABAJA)

            ' By this point the end has also been cut at FECHABAJA when the person left inside the
            ' payroll. Unlike maternity, no month-length correction is made, so a full 31-day
            ' month gives 31 days, capped to 30 below.
            dias = Math.Max(0, (FechaFinTram.Value - FechaIniTram.Value).TotalDays + 1)
            ' BASEPAGODIRECTO is prorated as a monthly amount, while BASEDIARIASEGURIDADSOCIAL is
            ' treated as a daily amount.
            BaseBonificada = pagoDelegado.BASEPAGODIRECTO
            basefinal = pagoDelegado.BASEDIARIASEGURIDADSOCIAL
            diasSS = Math.Min(dias, 30)
            ' For example, 1200 over 15 days gives 600.
            basePagar = Math.Round(BaseBonificada / 30 * diasSS, 2, MidpointRounding.AwayFromZero)
            Dim BaseNoBonificadaFinal As Double = Math.Round(basefinal * diasSS, 2, MidpointRounding.AwayFromZero)

            ' The entry keeps both day counts, the prorated base, 75 percent of the daily base (40
            ' gives 30) and the trimmed dates.
            PagoDirecto.PagoDirecto.Add(New PagosDirectos(pagoDelegado.IDDIFERENCIAPAGODELEGADO, dias, diasSS, basePagar, basefinal * 0.75, FechaIniTram, FechaFinTram))

            ' The segment is sent as PDI with all bases at zero.
            AñadePeriodoTramoSiltra(per, FechaIniTram, FechaFinTram, diasSS, "PDI", 0, 0, 0, nomina.FECHAINICIO, nomina.FECHAFIN, nc, Tmiss, Tmxss, 0, 0, Bd, nomina, GrupoTarifa)

        Next
        Return PagoDirecto
    End Function

    '‘=========================================================================================
    '‘ Nombre: PermisosSinRetribuir
    '‘ Creación: 03/05/2017
    '‘ Que hace: crear los periodos de Permisos sin retribuir que se dan.
    Public Shared Function PermisosSinRetribuirMes(bd As parlamentoEntities, per As bdParlamento.PERSONAS, nomina As bdParlamento.NOMINAS, basemes As Double, FechaInicioPuestoAgrupado As Date?, FechaFinPuestoAgrupado As Date?, nc As bdParlamento.NOMINATRABAJADORCABECERA, Tmiss As Double, Tmxss As Double, GrupoTarifa As String)
        ' Any failure is rethrown with the same message and the original exception attached.
        Try
            Dim dias As Integer = 0
            Dim diasSS As Integer = 0
            Dim basefinal As Double = 0
            Dim basesdpeliminadas As Double = 0
            Dim IdNominaAplicacion As Integer = 0

            Dim permisosinretribuir As New PermisosSinRetribuirPeriodos

            '‘Si tiene permisos sin retribuir los tiene que añadir para luego imprimirlos en el documento
            For Each PermisosSinRetribucion As bdParlamento.PERMISOSSINRETRIBUCION In per.PERMISOSSINRETRIBUCION.Where(Function(x) x.FECHAINICIO <= nomina.FECHAFIN And If(x.FECHAFIN, nomina.FECHAFIN) >= nomina.FECHAINICIO).OrderBy(Function(x) x.FECHAINICIO)
                Dim FechaIniTram As Date?
                Dim FechaFinTram As Date? = PermisosSinRetribucion.FECHAFIN
                Dim IdnominaOriginacion As NOMINATRABAJADORCABECERA
                Dim DiasImputados As Integer

                ' Leave is dated against the payroll it originated in, which may not be the
                ' payroll being calculated, and that payroll must exist because First throws
                ' otherwise.
                IdNominaAplicacion = PermisosSinRetribucion.IDNOMINAAPLICACION.Value
                Dim NominaOriginacion As bdParlamento.NOMINAS = bd.NOMINAS.Where(Function(x) x.IDNOMINAS = PermisosSinRetribucion.IDNOMINAORIGENDEDATOS).First
                IdnominaOriginacion = Nothing
                ' Calendar length of the originating payroll, for example 31 for March.
                DiasImputados = (NominaOriginacion.FECHAFIN.Value - NominaOriginacion.FECHAINICIO.Value).TotalDays + 1
                If nomina.IDNOMINAS <> NominaOriginacion.IDNOMINAS Then
                    ' The person's header for the originating payroll supplies the base when the
                    ' leave is carried over, and First throws if the header is absent.
                    IdnominaOriginacion = per.NOMINATRABAJADORCABECERA.First(Function(x) x.IDNOMINAS = NominaOriginacion.IDNOMINAS)
                End If
                ' Open leave ends at the originating payroll's end, not the current one.
                If PermisosSinRetribucion.FECHAFIN Is Nothing Then FechaFinTram = NominaOriginacion.FECHAFIN

                'Recorto la fecha por si coincide con el cambio de puesto
                FechaIniTram = FechaInicioPuestoAgrupado.Maximo(NominaOriginacion.FECHAINICIO.Maximo(PermisosSinRetribucion.FECHAINICIO))
                If nomina.IDNOMINAS <> NominaOriginacion.IDNOMINAS Then
                    ' For carried-over leave the grouped post start is ignored, though the post
                    ' end is still applied below.
                    FechaIniTram = NominaOriginacion.FECHAINICIO.Maximo(PermisosSinRetribucion.FECHAINICIO)
                End If
                FechaFinTram = FechaFinPuestoAgrupado.Minimo(NominaOriginacion.FECHAFIN.Minimo(FechaFinTram))
                basefinal = 0
                dias = Math.Max(0, (FechaFinTram.Value - FechaIniTram.Value).TotalDays + 1)
                ' VB's And binds tighter than Or, so basemes is used for the same payroll, or for
                ' the same month and year when the leave is flagged NOMINASEGURIDADSOCIAL.
                If (nomina.IDNOMINAS = NominaOriginacion.IDNOMINAS Or
                        NominaOriginacion.MES = nomina.MES And NominaOriginacion.AÑO = nomina.AÑO And PermisosSinRetribucion.NOMINASEGURIDADSOCIAL) And basefinal = 0 Then basefinal = basemes
                ' In every other case the base comes from the originating header's social-security
                ' total.
                If nomina.IDNOMINAS <> NominaOriginacion.IDNOMINAS And
                        Not (NominaOriginacion.MES = nomina.MES And
                            NominaOriginacion.AÑO = nomina.AÑO And
                            PermisosSinRetribucion.NOMINASEGURIDADSOCIAL) Then basefinal = IdnominaOriginacion.TOTALSEGURIDADSOCIALCONCEPTO

                ' Days are scaled to a 31-day month and rounded half away from zero, with no cap:
                ' 10 gives 10, 15 gives 16 and 30 gives 31.
                diasSS = Math.Round(dias * 31 / 30, 0, MidpointRounding.AwayFromZero)
                ' For example, a base of 3000 with 16 days gives 1600.
                basesdpeliminadas = Math.Round(basefinal / 30 * diasSS, 2, MidpointRounding.AwayFromZero)

                permisosinretribuir.permisosinretribuir.Add(
                New PermisosSinRetribuir(
                    PermisosSinRetribucion.IDPERMISOSDERETRIBUCION,
                    dias, diasSS, basesdpeliminadas, IdNominaAplicacion,
                    NominaOriginacion.IDNOMINAS, DiasImputados,
                    FechaIniTram.Value, FechaFinTram.Value,
                    PermisosSinRetribucion.OBSERVACIONES))

                ' The segment is registered only when the applying payroll is the originating
                ' payroll, and it is passed the raw days rather than the scaled ones.
                If PermisosSinRetribucion.IDNOMINAAPLICACION = PermisosSinRetribucion.IDNOMINAORIGENDEDATOS Then
                    AñadePeriodoTramoSiltra(per, FechaIniTram, FechaFinTram, dias, "DPNR", basesdpeliminadas, 0, 0, nomina.FECHAINICIO, nomina.FECHAFIN, nc, Tmiss, Tmxss, 0, 0, bd, nomina, GrupoTarifa)
                End If
            Next
            Return permisosinretribuir
        Catch ex As Exception
            ' Wrapping keeps the message unchanged and keeps the original exception as the inner
            ' one.
            Throw New Exception(ex.Message, ex)
        End Try

    End Function

End Class
End Namespace
