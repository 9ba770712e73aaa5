Imports System.Linq

''' <summary>Look-ups of the work schedules (HORARIOS) shared by the time-and-attendance screens and listings.</summary>
Public Module ControlHorario

    ''' <summary>
    ''' The times of schedule IdHorario that apply on Fecha for shift IdTurno: its EXCEPCIONESHORARIOS
    ''' row (the first by id). The model holds no per-date or per-shift columns for these rows, so
    ''' IdTurno and Fecha select nothing further. Fails when the schedule has no row.
    ''' </summary>
    Public Function CargaHorario(ByVal bd As parlamentoEntities, ByVal IdHorario As Integer?, ByVal IdTurno As Integer?, ByVal Fecha As Date) As EXCEPCIONESHORARIOS
        Dim h = bd.EXCEPCIONESHORARIOS.Where(Function(x) x.IDHORARIO = IdHorario).OrderBy(Function(x) x.IDEXCEPCIONHORARIO).FirstOrDefault()
        If h Is Nothing Then Throw New InvalidOperationException("El horario " & IdHorario.ToString & " no tiene horas definidas")
        Return h
    End Function

End Module
