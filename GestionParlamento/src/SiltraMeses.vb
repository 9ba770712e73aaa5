''' <summary>Month codes of the SILTRA schemas (moved unchanged from ucGenerarFicheroSILTRA.Acciones so the request builders run without WPF).</summary>
Public Module SiltraMeses

    ''' <summary>
    ''' Maps a month number 1 to 12 onto the schema's month code, so 3 gives Item03. Any other
    ''' value, such as 0 or 13, throws "Mes no válido" instead of producing an out-of-range code.
    ''' </summary>
    Friend Function ObtieneMesSiltra(mes As Integer) As GestionParlamento.siltra.Mes
        ' Each Case returns at once, so a value matches exactly one branch and only values outside
        ' 1 to 12 reach the Throw.
        Select Case mes
            Case 1
                Return GestionParlamento.siltra.Mes.Item01
            Case 2
                Return GestionParlamento.siltra.Mes.Item02
            Case 3
                Return GestionParlamento.siltra.Mes.Item03
            Case 4
                Return GestionParlamento.siltra.Mes.Item04
            Case 5
                Return GestionParlamento.siltra.Mes.Item05
            Case 6
                Return GestionParlamento.siltra.Mes.Item06
            Case 7
                Return GestionParlamento.siltra.Mes.Item07
            Case 8
                Return GestionParlamento.siltra.Mes.Item08
            Case 9
                Return GestionParlamento.siltra.Mes.Item09
            Case 10
                Return GestionParlamento.siltra.Mes.Item10
            Case 11
                Return GestionParlamento.siltra.Mes.Item11
            Case 12
                Return GestionParlamento.siltra.Mes.Item12
            Case Else
                ' The exception is a plain Exception carrying only this message, so a caller can
                ' tell this failure apart only by its text, and no month code is returned.
                Throw New Exception("Mes no válido")
        End Select
    End Function


    ''' <summary>
    ''' Mes, Mes7, Mes8, Mes9 and Mes10 are separate types, so each needs its own mapping. Keep the
    ''' five in step if a month code changes.
    ''' </summary>
    Friend Function ObtieneMesSiltra7(mes As Integer) As GestionParlamento.siltra.Mes7
        ' Same rule as ObtieneMesSiltra for the Mes7 type: 7 gives Mes7.Item07, and 0 or 13 throw
        ' "Mes no válido".
        Select Case mes
            Case 1
                Return GestionParlamento.siltra.Mes7.Item01
            Case 2
                Return GestionParlamento.siltra.Mes7.Item02
            Case 3
                Return GestionParlamento.siltra.Mes7.Item03
            Case 4
                Return GestionParlamento.siltra.Mes7.Item04
            Case 5
                Return GestionParlamento.siltra.Mes7.Item05
            Case 6
                Return GestionParlamento.siltra.Mes7.Item06
            Case 7
                Return GestionParlamento.siltra.Mes7.Item07
            Case 8
                Return GestionParlamento.siltra.Mes7.Item08
            Case 9
                Return GestionParlamento.siltra.Mes7.Item09
            Case 10
                Return GestionParlamento.siltra.Mes7.Item10
            Case 11
                Return GestionParlamento.siltra.Mes7.Item11
            Case 12
                Return GestionParlamento.siltra.Mes7.Item12
            Case Else
                Throw New Exception("Mes no válido")
        End Select
    End Function

    ''' <summary>
    ''' Mapping for Mes8, with the same cases and the same failure: 8 gives Mes8.Item08, and a month
    ''' outside 1 to 12 throws "Mes no válido".
    ''' </summary>
    Friend Function ObtieneMesSiltra8(mes As Integer) As GestionParlamento.siltra.Mes8
        Select Case mes
            Case 1
                Return GestionParlamento.siltra.Mes8.Item01
            Case 2
                Return GestionParlamento.siltra.Mes8.Item02
            Case 3
                Return GestionParlamento.siltra.Mes8.Item03
            Case 4
                Return GestionParlamento.siltra.Mes8.Item04
            Case 5
                Return GestionParlamento.siltra.Mes8.Item05
            Case 6
                Return GestionParlamento.siltra.Mes8.Item06
            Case 7
                Return GestionParlamento.siltra.Mes8.Item07
            Case 8
                Return GestionParlamento.siltra.Mes8.Item08
            Case 9
                Return GestionParlamento.siltra.Mes8.Item09
            Case 10
                Return GestionParlamento.siltra.Mes8.Item10
            Case 11
                Return GestionParlamento.siltra.Mes8.Item11
            Case 12
                Return GestionParlamento.siltra.Mes8.Item12
            Case Else
                Throw New Exception("Mes no válido")
        End Select
    End Function

    ''' <summary>
    ''' Mapping for Mes9, with the same cases and the same failure: 11 gives Mes9.Item11, and
    ''' anything outside 1 to 12 throws.
    ''' </summary>
    Friend Function ObtieneMesSiltra9(mes As Integer) As GestionParlamento.siltra.Mes9
        Select Case mes
            Case 1
                Return GestionParlamento.siltra.Mes9.Item01
            Case 2
                Return GestionParlamento.siltra.Mes9.Item02
            Case 3
                Return GestionParlamento.siltra.Mes9.Item03
            Case 4
                Return GestionParlamento.siltra.Mes9.Item04
            Case 5
                Return GestionParlamento.siltra.Mes9.Item05
            Case 6
                Return GestionParlamento.siltra.Mes9.Item06
            Case 7
                Return GestionParlamento.siltra.Mes9.Item07
            Case 8
                Return GestionParlamento.siltra.Mes9.Item08
            Case 9
                Return GestionParlamento.siltra.Mes9.Item09
            Case 10
                Return GestionParlamento.siltra.Mes9.Item10
            Case 11
                Return GestionParlamento.siltra.Mes9.Item11
            Case 12
                Return GestionParlamento.siltra.Mes9.Item12
            Case Else
                Throw New Exception("Mes no válido")
        End Select
    End Function

    ''' <summary>
    ''' Mapping for Mes10, which ConstruyeSolicitudBorrador calls twice with nominaN.MES, once for
    ''' each end of the period, so a December payroll gives Item12 in both PeriodoDesde and
    ''' PeriodoHasta. A MES of 0 throws here before the Liquidacion8 is added to the request.
    ''' </summary>
    Friend Function ObtieneMesSiltra10(mes As Integer) As GestionParlamento.siltra.Mes10
        Select Case mes
            Case 1
                Return GestionParlamento.siltra.Mes10.Item01
            Case 2
                Return GestionParlamento.siltra.Mes10.Item02
            Case 3
                Return GestionParlamento.siltra.Mes10.Item03
            Case 4
                Return GestionParlamento.siltra.Mes10.Item04
            Case 5
                Return GestionParlamento.siltra.Mes10.Item05
            Case 6
                Return GestionParlamento.siltra.Mes10.Item06
            Case 7
                Return GestionParlamento.siltra.Mes10.Item07
            Case 8
                Return GestionParlamento.siltra.Mes10.Item08
            Case 9
                Return GestionParlamento.siltra.Mes10.Item09
            Case 10
                Return GestionParlamento.siltra.Mes10.Item10
            Case 11
                Return GestionParlamento.siltra.Mes10.Item11
            Case 12
                Return GestionParlamento.siltra.Mes10.Item12
            Case Else
                ' In ConstruyeSolicitudBorrador this throw ends the call before any request is
                ' returned, so no partly built SolicitudBorrador comes back.
                Throw New Exception("Mes no válido")
        End Select
    End Function

End Module
