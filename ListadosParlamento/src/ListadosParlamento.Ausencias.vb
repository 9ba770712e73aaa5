Imports System.Linq

''' <summary>The absentees of one department: the persons of the listing who belong to it.</summary>
Public Class AusenciasDepartamento
    Public Property Departamento As String
    Public Property LisPerAuse As New List(Of PersonaAusencias)
End Class

''' <summary>One person of the absentees listing and the days the person was absent.</summary>
Public Class PersonaAusencias
    Public Property Nombre As String
    Public Property NIF As String
    Public Property LisAusencias As New List(Of Ausencia)
End Class

''' <summary>One day of absence.</summary>
Public Class Ausencia
    Public Property Fecha As Date
    Public Property Motivo As String
End Class

Partial Public Class ListadosParlamento

    ''' <summary>
    ''' The absentees between FechaInicio and FechaFin (both days included), by department (in order of
    ''' name) and person (in order of name; every person of lp is listed, with or without absences). A
    ''' person is absent on a working day (not Saturday, Sunday or a FIESTAS date) within the person's
    ''' hire and leave dates that has no punch (PICADAS) and no attendance record (ASISTENCIAS) covering it: the record's
    ''' FECHAOCURRENCIA to FECHAOCURRENCIAFIN (its one day when that is empty), the dates the program gives the records.
    ''' </summary>
    Public Shared Function ObtieneAusenciasEF(bd As parlamentoEntities, lp As List(Of PERSONAS), FechaInicio As Date, FechaFin As Date) As List(Of AusenciasDepartamento)
        Dim desde = FechaInicio.Date, hasta = FechaFin.Date
        Dim fiestas = bd.FIESTAS.Where(Function(x) x.FECHA >= desde AndAlso x.FECHA <= hasta).ToList().Select(Function(x) x.FECHA.Value.Date).ToList()
        Dim resultado As New List(Of AusenciasDepartamento)
        For Each grupo In lp.GroupBy(Function(p) If(p.DEPARTAMENTO Is Nothing, "", p.DEPARTAMENTO.DESCRIPCION)).OrderBy(Function(g) g.Key)
            Dim dep As New AusenciasDepartamento With {.Departamento = grupo.Key}
            For Each p In grupo.OrderBy(Function(x) x.APELLIDOSNOMBRE)
                Dim per As New PersonaAusencias With {.Nombre = p.APELLIDOSNOMBRE, .NIF = p.NIF}
                For d = 0 To CInt((hasta - desde).TotalDays)
                    Dim dia = desde.AddDays(d)
                    If dia.DayOfWeek = DayOfWeek.Saturday OrElse dia.DayOfWeek = DayOfWeek.Sunday OrElse fiestas.Contains(dia) Then Continue For
                    If (p.FECHAALTA.HasValue AndAlso p.FECHAALTA.Value.Date > dia) OrElse (p.FECHABAJA.HasValue AndAlso p.FECHABAJA.Value.Date < dia) Then Continue For
                    If p.PICADAS.Any(Function(x) x.HORA.HasValue AndAlso x.HORA.Value.Date = dia) Then Continue For
                    If p.ASISTENCIAS.Any(Function(x) x.FECHAOCURRENCIA.HasValue AndAlso x.FECHAOCURRENCIA.Value.Date <= dia AndAlso If(x.FECHAOCURRENCIAFIN, x.FECHAOCURRENCIA).Value.Date >= dia) Then Continue For
                    per.LisAusencias.Add(New Ausencia With {.Fecha = dia, .Motivo = "AUSENTE"})
                Next
                dep.LisPerAuse.Add(per)
            Next
            resultado.Add(dep)
        Next
        Return resultado
    End Function

End Class
