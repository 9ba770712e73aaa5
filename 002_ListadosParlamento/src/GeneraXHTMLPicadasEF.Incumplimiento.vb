Partial Public Class GeneraXHTMLPicadasEF
    ''' <summary>
    ''' The 8-argument call of 005 ucPicadasEF (Incumplimiento False) and ucPicadasEFincumplimiento (True, written to
    ''' an .xls). Nothing in the first commit says what the non-compliance switch changes in the listing: the report
    ''' is the one of Generar, laid out by the template the caller passes to New (its own PLANTILLAS row).
    ''' </summary>
    Function Generar(bd As bdParlamento.parlamentoEntities, FechaInicio As Date, FechaFin As Date, ActualizoMes As Boolean,
                     ListadoPersonas As List(Of bdParlamento.PERSONAS), FicheroDestino As String, Background As Boolean, Incumplimiento As Boolean) As Double()
        Return Generar(bd, FechaInicio, FechaFin, ActualizoMes, ListadoPersonas, FicheroDestino, Background)
    End Function
End Class
