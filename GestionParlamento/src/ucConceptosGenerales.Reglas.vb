Imports bdParlamento

''' <summary>
''' The "Copiar Concepto General" rule of ucConceptosGenerales after its input box, moved unchanged out of its WPF
''' handler (CopiarConcepto) so the tests can run it under Mono.
''' </summary>
Public Module ReglasConceptosGenerales

    ''' <summary>Saves concepCopia as a new concept named Valor, unless a concept of listaConceptosGenerales has that name.</summary>
    Public Sub CopiaConcepto(bd As parlamentoEntities, listaConceptosGenerales As List(Of CONCEPTOSGENERALES), concepCopia As CONCEPTOSGENERALES, Valor As String)
        ' Duplicates are checked only against the list loaded last, not against the
        ' database.
        If listaConceptosGenerales.Any(Function(x) x.DESCRIPCION = Valor) Then
            Throw New Exception("La descripción " & Valor & " propuesta ya existe")
        Else
            ' Marking the tracked entity as Added makes SaveChanges insert it as a new row
            ' carrying the new description. No update is sent for the row it was loaded
            ' from.
            bd.ObjectStateManager.ChangeObjectState(concepCopia, EntityState.Added)
            concepCopia.DESCRIPCION = Valor
            bd.SaveChanges()
        End If
    End Sub

End Module
