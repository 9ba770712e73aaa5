Imports bdParlamento

Partial Public Class Comun

    ''' <summary>
    ''' The clocks' error message box (DXMessageBox). In a method of its own so that the clock routines of Comun.RelojPersonas, which
    ''' call it only when a clock fails, name no WPF type and run without WPF.
    ''' </summary>
    Friend Shared Sub MuestraAviso(Mensaje As String, Titulo As String)
        DevExpress.Xpf.Core.DXMessageBox.Show(Mensaje, Titulo)
    End Sub

    ''' <summary>
    ''' RESET of a clock (ucReloj Act 1): wipes the clock's persons, cards and incidences and reloads them from
    ''' the database. Moved here unchanged from ucReloj.apCL_EjecutarAccion so that it runs without WPF.
    ''' </summary>
    Public Shared Sub ReseteaReloj(bd As parlamentoEntities, bdr As bdReloj.controlhorarioEntities)
        ' These deletes run straight against the clock database, outside
        ' SaveChanges. They stay done even if the reload below fails partway.
        bdr.ExecuteStoreCommand("DELETE FROM tarjetas")
        bdr.ExecuteStoreCommand("DELETE FROM personas")
        bdr.ExecuteStoreCommand("DELETE FROM incidencias")

        ' The clock is rebuilt from the main database: every person, then
        ' master cards, then clock incidents only.
        Dim personas = bd.PERSONAS.ToList
        For Each p As bdParlamento.PERSONAS In personas
            Comun.AlmacenaPersonasTarjetas(bd, p, bdr)
        Next

        For Each r As bdParlamento.TARJETAS In (From x As bdParlamento.TARJETAS In bd.TARJETAS Where x.ESMAESTRA).ToList
            Comun.AlmacenaTarjetaMaestra(bd, r, bdr)
        Next

        Dim incidencias = bd.INCIDENCIASCONTROLHORARIO.Where(Function(x) x.ESINCIDENCIADERELOJ).ToList
        For Each i As bdParlamento.INCIDENCIASCONTROLHORARIO In incidencias
            Comun.AlmacenaIncidencias(bd, i, bdr)
            Next
    End Sub

    ''' <summary>
    ''' "COPIAR INCIDENCIA ENTRE FECHAS" (ucAsistencia Act 1): one copy of the attendance record Origen (every
    ''' column but the key) for each working day from FechaInicio to FechaFin (not Saturday, Sunday or a FIESTAS
    ''' day) on which the person has no record of that incidence yet, each covering that one day. Saves and returns
    ''' the number of copies.
    ''' </summary>
    Public Shared Function CopiaAsistenciaEntreFechas(bd As parlamentoEntities, Origen As ASISTENCIAS, FechaInicio As Date, FechaFin As Date) As Integer
        Dim valores = bd.ObjectStateManager.GetObjectStateEntry(Origen).CurrentValues
        Dim n As Integer = 0
        For d As Integer = 0 To (FechaFin.Date - FechaInicio.Date).Days
            Dim fecha As Date = FechaInicio.Date.AddDays(d)
            If fecha.DayOfWeek = DayOfWeek.Saturday OrElse fecha.DayOfWeek = DayOfWeek.Sunday OrElse bd.FIESTAS.Any(Function(x) x.FECHA = fecha) Then Continue For
            If bd.ASISTENCIAS.Any(Function(x) x.IDPERSONA = Origen.IDPERSONA And x.IDINCIDENCIACONTROLHORARIO = Origen.IDINCIDENCIACONTROLHORARIO And x.FECHAOCURRENCIA = fecha) Then Continue For
            Dim copia As New ASISTENCIAS
            For i As Integer = 0 To valores.FieldCount - 1
                If valores.GetName(i) <> "IDASISTENCIA" Then GetType(ASISTENCIAS).GetProperty(valores.GetName(i)).SetValue(copia, If(valores.IsDBNull(i), Nothing, valores(i)))
            Next
            copia.FECHAOCURRENCIA = fecha
            copia.FECHAOCURRENCIAFIN = fecha
            copia.NUMERODEDIAS = 1
            bd.ASISTENCIAS.AddObject(copia)
            n += 1
        Next
        bd.SaveChanges()
        Return n
    End Function

    ''' <summary>
    ''' "COPIAR HORARIO ENTRE FECHAS" (uchorariopersona Act 1): one copy of the person's schedule assignment Origen
    ''' (every column but the key) from FechaInicio to FechaFin, unless the person already has that schedule for those
    ''' dates, as CopiaAsistenciaEntreFechas copies an attendance record. Saves and returns the number of copies.
    ''' </summary>
    Public Shared Function CopiaHorarioEntreFechas(bd As parlamentoEntities, Origen As HORARIOSPERSONAS, FechaInicio As Date, FechaFin As Date) As Integer
        Dim desde As Date = FechaInicio.Date, hasta As Date? = FechaFin.Date
        If bd.HORARIOSPERSONAS.Any(Function(x) x.IDPERSONA = Origen.IDPERSONA And x.IDHORARIO = Origen.IDHORARIO And x.FECHAINICIO = desde And x.FECHAFIN = hasta) Then Return 0
        Dim valores = bd.ObjectStateManager.GetObjectStateEntry(Origen).CurrentValues
        Dim copia As New HORARIOSPERSONAS
        For i As Integer = 0 To valores.FieldCount - 1
            If valores.GetName(i) <> "IDHORARIOPERSONA" Then GetType(HORARIOSPERSONAS).GetProperty(valores.GetName(i)).SetValue(copia, If(valores.IsDBNull(i), Nothing, valores(i)))
        Next
        copia.FECHAINICIO = desde
        copia.FECHAFIN = hasta
        bd.HORARIOSPERSONAS.AddObject(copia)
        bd.SaveChanges()
        Return 1
    End Function

End Class
