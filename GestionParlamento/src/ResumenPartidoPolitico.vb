Imports System.Data.Entity
Imports bdParlamento

''' <summary>
''' The payslips that the summary of payrolls per political group reports: ucGenerarResumenNominaPartidoPolitico's
''' query (ObtieneNominaTrabajadorCabecera), moved here unchanged so that it runs where WPF is absent; the screen
''' shows the list and hands it to Informes.ResumenNominasPartidoPolitico (template RESNOMPAPO).
''' </summary>
Public Module ResumenPartidoPolitico

    Public Function NominasDelPartido(bd As parlamentoEntities, idNomina As Integer, PartidoSeleccionado As Integer?) As List(Of NOMINATRABAJADORCABECERA)
        Return (From x In bd.NOMINATRABAJADORCABECERA Where x.IDNOMINA = idNomina).Include("PERSONAS.PERSONASLEGISLATURAS").ToList.Where(Function(x) x.ENUMERACIONES3.CODIGO = "TIPPER.ALTOCARGO" And x.ESLIQUIDACIONDIPUTADO = False And x.PERSONAS.IDPARTIDOPOLITICO(x.FECHA) = PartidoSeleccionado).ToList
    End Function

End Module
