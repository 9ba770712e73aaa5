' Finds the job posts of people who held at least two different post types within a date window,
' returned as a List of PUESTOSTRABAJO typed as Object. The database filters posts by staff type
' and date and loads each with its PERSONAS. A second pass in memory keeps only posts whose person
' has more than one distinct IDTIPOPUESTOTRABAJO in the same window, sorted by surname and then
' start date.
Imports System.Data.Entity

''' <summary>
''' The persons who changed job post within a date range of ucLisPerCamPues.CambioPuesto (also read by
''' ucCalculoparapagas), moved here unchanged so that it runs where WPF is absent; the screen's function calls it.
''' </summary>
Public Module CambiosPuesto

    Public Function CambioPuesto(fi As Date, ff As Date, bd As bdParlamento.parlamentoEntities, Tipo As String) As Object

        Dim FechaInicial As Date = fi
        Dim FechaFinal As Date = ff
        ' Each First throws InvalidOperationException when its enumeration code is missing, so all
        ' five codes must exist before any query runs.
        Dim tp As Integer = (From x In bd.ENUMERACIONES
                   Where x.CODIGO = "TIPPER.ALTOCARGO").First.IDENUMERACION

        Dim ev As Integer = (From x In bd.ENUMERACIONES
                   Where x.CODIGO = "TIPPER.EVENTUAL").First.IDENUMERACION

        Dim fu As Integer = (From x In bd.ENUMERACIONES
                   Where x.CODIGO = "TIPPER.FUNCIONARIO").First.IDENUMERACION

        Dim la As Integer = (From x In bd.ENUMERACIONES
                   Where x.CODIGO = "TIPPER.LABORAL").First.IDENUMERACION

        Dim ii As Integer = (From x In bd.ENUMERACIONES
                   Where x.CODIGO = "TIPPER.INTERINO").First.IDENUMERACION

        ' Tipo is compared exactly. "DIPUTADOS" keeps people whose IDTIPO is none of the four
        ' staff types below; any other value keeps only those four.
        If Tipo = "DIPUTADOS" Then


            ' And binds tighter than OrElse, so a post qualifies when it starts inside
            ' [FechaInicial, FechaFinal], has no FECHAFIN, or ends inside the window; a post that
            ' starts before and ends after the window is left out. The in-memory Where applies
            ' that rule again over all of the person's posts. A person with an open type-3 post
            ' and a type-5 post starting in the window gives two groups, so their rows are kept;
            ' one type alone gives one group and drops them.
            Return (From x In bd.PUESTOSTRABAJO
                       Where x.PERSONAS.IDTIPO <> ev And _
                           x.PERSONAS.IDTIPO <> fu And _
                           x.PERSONAS.IDTIPO <> la And _
                           x.PERSONAS.IDTIPO <> ii And _
                           ((x.FECHAINICIO.Value >= FechaInicial And _
                             x.FECHAINICIO.Value <= FechaFinal OrElse x.FECHAFIN Is Nothing) Or _
                            (x.FECHAFIN.HasValue AndAlso (x.FECHAFIN.Value >= FechaInicial And x.FECHAFIN.Value <= FechaFinal)))).Include(Function(x) x.PERSONAS).ToList _
                   .Where(Function(p) p.PERSONAS.PUESTOSTRABAJO.Where(Function(x) (x.FECHAINICIO.Value >= FechaInicial And x.FECHAINICIO.Value <= FechaFinal OrElse x.FECHAFIN Is Nothing) Or _
                                                                                 (x.FECHAFIN.HasValue AndAlso (x.FECHAFIN.Value >= FechaInicial And x.FECHAFIN.Value <= FechaFinal))) _
                                                             .GroupBy(Function(x) x.IDTIPOPUESTOTRABAJO).Count > 1) _
                   .OrderBy(Function(x) x.PERSONAS.APELLIDOS).ThenBy(Function(x) x.FECHAINICIO).ToList


        Else

            ' Same date rule and second pass as the branch above; only the staff-type condition is
            ' inverted.
            Return (From x In bd.PUESTOSTRABAJO
                           Where (x.PERSONAS.IDTIPO = ev Or _
                                  x.PERSONAS.IDTIPO = fu Or _
                                  x.PERSONAS.IDTIPO = la Or _
                                  x.PERSONAS.IDTIPO = ii) And _
                               ((x.FECHAINICIO.Value >= FechaInicial And _
                                 x.FECHAINICIO.Value <= FechaFinal OrElse x.FECHAFIN Is Nothing) Or _
                                (x.FECHAFIN.HasValue AndAlso (x.FECHAFIN.Value >= FechaInicial And x.FECHAFIN.Value <= FechaFinal)))).Include(Function(x) x.PERSONAS).ToList _
                   .Where(Function(p) p.PERSONAS.PUESTOSTRABAJO.Where(Function(x) (x.FECHAINICIO.Value >= FechaInicial And x.FECHAINICIO.Value <= FechaFinal OrElse x.FECHAFIN Is Nothing) Or _
                                                                                 (x.FECHAFIN.HasValue AndAlso (x.FECHAFIN.Value >= FechaInicial And x.FECHAFIN.Value <= FechaFinal))) _
                                                             .GroupBy(Function(x) x.IDTIPOPUESTOTRABAJO).Count > 1) _
                   .OrderBy(Function(x) x.PERSONAS.APELLIDOS).ThenBy(Function(x) x.FECHAINICIO).ToList

        End If

    End Function

End Module
