' Reads the ids of the deputy and senior-official types and loads each person of any other type
' with no FECHABAJA. Each person's children are counted by their birth year against the database's
' current time. Only people with at least one such child get a row with NIF, name and that count.
Imports bdParlamento

Partial Public Class Informes

    ''' <summary>The rows of ListadoPersonalConHijosMenores25, moved there unchanged, WPF-free: active staff (not deputies or senior officials) with children under anos.</summary>
    Public Shared Function ObtienePersonalConHijosMenores(bd As parlamentoEntities, anos As Integer) As List(Of PersonasConHijosMenores25)
        Dim IDTipoDiputado = (From e In bd.ENUMERACIONES Where e.CODIGO = "TIPPER.DIPASIG").First.IDENUMERACION
        Dim IDTipoPuestoAlto = (From e In bd.ENUMERACIONES Where e.CODIGO = "TIPPER.ALTOCARGO").First.IDENUMERACION
        Dim ahora = Utilidades.AhoraOracle(bd)
        Dim perss = (From p In bd.PERSONAS Where
                                (p.IDTIPO <> IDTipoDiputado And p.IDTIPO <> IDTipoPuestoAlto) And
                                      p.FECHABAJA.HasValue = False).ToList


        Dim l As New List(Of PersonasConHijosMenores25)

        For Each p In perss
            Dim HJ = p.HIJOS.ToList

            ' Compares calendar years only. With anos = 25 and the current year 2024, a child born
            ' in December 1999 gives 25 and is left out, while one born in January 2000 gives 24
            ' and counts.
            Dim HJM25 = (From h In HJ Where ahora.Year - h.FECHANACIMIENTO.Value.Year < anos).Count
            If HJM25 > 0 Then

                Dim Fila As New PersonasConHijosMenores25
                l.Add(Fila)
                Fila.DNI = p.NIF
                Fila.Nombre = p.APELLIDOSNOMBRE
                Fila.NumeroHijos = HJM25
            End If

        Next
        Return l
    End Function

End Class
