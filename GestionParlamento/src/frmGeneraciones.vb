''' <summary>
''' The types ucAmpliacionJubilaciones names and no part holds, with what its code asks of them.
''' frmGeneraciones is the type of its ucDatosGeneracion property, which nothing sets or reads.
''' </summary>
Public Class frmGeneraciones
End Class

''' <summary>The values the screens hand on by field name (ucAmpliacionJubilaciones: the selected payrolls as "Asistentes").</summary>
Public Module DatosClase
    Public ReadOnly Valores As New Dictionary(Of String, Object)

    Public Sub SetEditValue(Campo As String, Valor As Object, Origen As Object)
        Valores(Campo) = Valor
    End Sub
End Module

''' <summary>ucAmpliacionJubilaciones' "Carga grupo" button.</summary>
Public Module Section
    ''' <summary>
    ''' Inferred from the grid that the button then reloads (AccionesNominas.NominasAmpliacionICO): the officials
    ''' (CONTRATO.FUNCIONARIO) in a period of extended service (PERIODOS.ESAMPLIACIONICO) get the extension active, and are saved.
    ''' </summary>
    Public Sub CargarPersonasHastaJubilacion(bd As bdParlamento.parlamentoEntities)
        For Each p In bd.PERSONAS.Where(Function(x) x.PERIODOS.ESAMPLIACIONICO AndAlso Not x.AMPLIACIONICOACTIVA AndAlso x.ENUMERACIONES.CODIGO = "CONTRATO.FUNCIONARIO").ToList
            p.AMPLIACIONICOACTIVA = True
        Next
        bd.SaveChanges()
    End Sub
End Module
