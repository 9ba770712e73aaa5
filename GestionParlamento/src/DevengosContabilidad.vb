Imports bdParlamento

''' <summary>The accounting accruals of a person (ucPersona action 3 and ucDevengosContabilidad), moved unchanged out
''' of the screens so that they run without WPF.</summary>
Public Module DevengosContabilidad

    ''' <summary>ucPersona action 3: the fiscal years of the person's key-A accruals not yet in a payroll.</summary>
    Public Function EjerciciosSinNomina(bd As parlamentoEntities, persona As PERSONAS) As List(Of Integer?)
        ' First throws if no enumeration has code "CLAVDEV.A". The screen's catch shows
        ' and logs that error.
        Dim idClave As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CLAVDEV.A").IDENUMERACION

        ' Lists each fiscal year once, taken from accruals with this key and this NIF
        ' that have no payroll.
        Dim ejercicios As List(Of Integer?) = (From x In bd.DEVENGOS Where x.IDCLAVE = idClave And x.PERCEPTORES.NIFPERCEPTOR = persona.NIF And x.IDNOMINA.HasValue = False Select x.EJERCICIO).Distinct.ToList
        Return ejercicios
    End Function

    ''' <summary>ucDevengosContabilidad.EstableceDataContext: the key-A accruals of NIF _NIF in year _Año not yet in a
    ''' payroll (a deferred query, as the grid gets it).</summary>
    Public Function DevengosSinNomina(bd As parlamentoEntities, _NIF As String, _Año As Integer) As IQueryable(Of DEVENGOS)
        ' If no CLAVDEV.A enumeration exists, First throws and the screen's message box
        ' shows the error.
        Dim elm = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CLAVDEV.A").IDENUMERACION
        ' IDNOMINA without a value means the accrual is not yet assigned to a payroll. The
        ' query is deferred, so it runs when the grid reads it, outside the screen's Try.
        Dim l = From d In bd.DEVENGOS Where d.IDCLAVE = elm And d.PERCEPTORES.NIFPERCEPTOR = _NIF And
            d.EJERCICIO = _Año And d.IDNOMINA.HasValue = False
        Return l
    End Function

End Module
