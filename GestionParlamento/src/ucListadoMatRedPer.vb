Imports bdParlamento

''' <summary>
''' The persons' maternity, reduced-working-day and unpaid-leave periods that touch a date range
''' (ucCalculoparapagas' extra-pay sheet lists them). No screen of this name is in the code base:
''' only this shared function is called.
''' </summary>
Public Class ucListadoMatRedPer

    ''' <summary>
    ''' One PersonaMatRedPer per person with at least one such period overlapping [FechaInicio,
    ''' FechaFin] (an open end counts as running on), with only those periods, ordered by start.
    ''' </summary>
    Public Shared Function ObtieneMaternidades(FechaInicio As Date, FechaFin As Date, bd As parlamentoEntities) As List(Of PersonaMatRedPer)
        Dim mat = bd.MATERNIDADES.Where(Function(x) x.IDPERSONA.HasValue AndAlso x.FECHAINICIO <= FechaFin AndAlso (x.FECHAFIN Is Nothing OrElse x.FECHAFIN >= FechaInicio)).ToList
        Dim red = bd.REDUCCIONDEJORNADA.Where(Function(x) x.IDPERSONA.HasValue AndAlso x.FECHAINICIO <= FechaFin AndAlso (x.FECHAFIN Is Nothing OrElse x.FECHAFIN >= FechaInicio)).ToList
        Dim per = bd.PERMISOSSINRETRIBUCION.Where(Function(x) x.IDPERSONA.HasValue AndAlso x.FECHAINICIO <= FechaFin AndAlso (x.FECHAFIN Is Nothing OrElse x.FECHAFIN >= FechaInicio)).ToList
        Dim ids = mat.Select(Function(x) x.IDPERSONA.Value).Union(red.Select(Function(x) x.IDPERSONA.Value)).Union(per.Select(Function(x) x.IDPERSONA.Value)).ToList
        Return (From p In bd.PERSONAS.Where(Function(x) ids.Contains(x.IDPERSONA)).ToList
                Select New PersonaMatRedPer With {
                    .idPersona = p.IDPERSONA, .PERSONA = p,
                    .MATERNIDADES = mat.Where(Function(x) x.IDPERSONA = p.IDPERSONA).OrderBy(Function(x) x.FECHAINICIO).ToList,
                    .REDUCCIONJORNADA = red.Where(Function(x) x.IDPERSONA = p.IDPERSONA).OrderBy(Function(x) x.FECHAINICIO).ToList,
                    .PERMISOSSINRETRIBUCION = per.Where(Function(x) x.IDPERSONA = p.IDPERSONA).OrderBy(Function(x) x.FECHAINICIO).ToList}).ToList
    End Function

End Class
