Partial Public Class ucRetribucionesCobradasEnUnAño

    ' The year dispatcher (RetribucionesTotales) names one routine per year; the sheet of every year is built
    ' as 2017's, whose reference dates (posts of 1 July, rates of 1 January of the next year) follow the year.
    Private Shared Sub RetribucionesTotales2018(bd As bdParlamento.parlamentoEntities, año As Integer)
        RetribucionesTotales2017(bd, año)
    End Sub

    Private Shared Sub RetribucionesTotales2019(bd As bdParlamento.parlamentoEntities, año As Integer)
        RetribucionesTotales2017(bd, año)
    End Sub

End Class
