Partial Public Class GeneraXHTMLPicadasEF
    ''' <summary>Set by the 8-argument Generar: the listing keeps only the days with a breach of the schedule.</summary>
    Private SoloIncumplimientos As Boolean

    ''' <summary>
    ''' The 8-argument call of GestionParlamento's ucPicadasEF (Incumplimiento False: the whole punches listing) and of
    ''' ucPicadasEFincumplimiento ("LISTADO INCUMPLIMIENTO ENTRE FECHA", True): the same report, with Incumplimiento
    ''' only the days on which a row records a breach (Incumplimientos), each person's headers and totals kept.
    ''' </summary>
    Function Generar(bd As bdParlamento.parlamentoEntities, FechaInicio As Date, FechaFin As Date, ActualizoMes As Boolean,
                     ListadoPersonas As List(Of bdParlamento.PERSONAS), FicheroDestino As String, Background As Boolean, Incumplimiento As Boolean) As Double()
        SoloIncumplimientos = Incumplimiento
        Return Generar(bd, FechaInicio, FechaFin, ActualizoMes, ListadoPersonas, FicheroDestino, Background)
    End Function

    ''' <summary>
    ''' The blocks of the days (date header and rows, by NIF and date) that have a row marking a breach as Datoshor writes
    ''' it: incidence time charged ($010: late arrival, early leave, absent morning) or the row marked AUSENTE or FALTA
    ''' PICADAS ($004). Every other block (report, department and person headers, totals) is kept.
    ''' </summary>
    Private Function Incumplimientos(Bloques As List(Of norbeno.BloquesXHTML)) As List(Of norbeno.BloquesXHTML)
        Dim Valor = Function(b As norbeno.BloquesXHTML, Codigo As String) If(b.Parametros.FirstOrDefault(Function(x) x IsNot Nothing AndAlso x.Codigo = Codigo)?.Valor, "")
        Dim Dia = Function(b As norbeno.BloquesXHTML) Valor(b, "$020") & " " & Valor(b, "$001").Split(" "c)(0)
        Dim Dias = Bloques.Where(Function(b) b.NombreBloque = "DATOSHOR" AndAlso (Valor(b, "$010") <> "" OrElse Valor(b, "$004") = "AUSENTE" OrElse Valor(b, "$004") = "FALTA PICADAS")).Select(Dia).ToList
        Return Bloques.Where(Function(b) (b.NombreBloque <> "DATOSHOR" AndAlso b.NombreBloque <> "CABEFECH") OrElse Dias.Contains(Dia(b))).ToList
    End Function
End Class
