Imports bdParlamento

''' <summary>
''' The record of ucTramoSiltra, moved out of its ObtieneDataContext so the tests can run it under Mono; only the period's
''' id is typed (Integer, as the constructor takes it): untyped, its comparison was late-bound and LINQ to Entities
''' refused it. The screen is opened from the SILTRA period it belongs to (ucPeriodoSiltra), which passes the period's id.
''' </summary>
Public Module ReglasTramoSiltra

    ''' <summary>The tranche ValorCampoIndice, or (Nothing) a new tranche of the period idPeriodoSiltra.</summary>
    Public Function ObtieneTramo(bd As parlamentoEntities, idPeriodoSiltra As Integer, ValorCampoIndice As Object) As TRAMOSSILTRA
        Dim pstra As PERIODOSSILTRA
        Dim Tramo As TRAMOSSILTRA
        If ValorCampoIndice Is Nothing Then
            Tramo = New bdParlamento.TRAMOSSILTRA
            ' A null key means a new tranche, attached to the period given to the constructor.
            ' First() throws if that period row does not exist.
            pstra = (From ps In bd.PERIODOSSILTRA Where ps.IDPERIODOSILTRA = idPeriodoSiltra).First()
            Tramo.PERIODOSSILTRA = pstra
        Else
            ' The key must convert to Integer, or the cast throws. First() below throws if no
            ' tranche has that id.
            Dim idTramo As Integer = ValorCampoIndice
            Tramo = (From n In bd.TRAMOSSILTRA Where n.IDTRAMOSILTRA = idTramo).First
        End If
        Return Tramo
    End Function

End Module
