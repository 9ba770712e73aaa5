Imports bdParlamento

''' <summary>
''' The steps of ucDeclaracionDevengos (Model 111), moved here unchanged so that they run without WPF.
''' </summary>
Public Module DeclaracionModelo111

    ''' <summary>Marks the declaration as declared today and links the printed accruals to it.</summary>
    Public Sub MarcaDeclarados(bd As parlamentoEntities, d As DECLARACIONESDEVENGOS, listaDevengos As List(Of DEVENGOS))
        ' Once FECHADECLARACION is set, actions 2 and 3 refuse to run and
        ' the grid shows only the linked payments.
        d.FECHADECLARACION = Now.Date
        For Each dv As DEVENGOS In listaDevengos
            dv.IDDECLARACION = d.IDDECLARACION
        Next
        bd.SaveChanges()
    End Sub

    ''' <summary>Action 4: unlinks the given accruals from their declaration; returns how many.</summary>
    Public Function QuitaDeLaDeclaracion(bd As parlamentoEntities, filas As IEnumerable) As Integer
        Dim lin As Integer = 0
        For Each fila In filas
            ' Clearing the link returns the payment to the pool of undeclared
            ' payments. The declaration's FECHADECLARACION is left unchanged.
            fila.IDDECLARACION = Nothing
            lin += 1
        Next
        bd.SaveChanges()
        Return lin
    End Function

End Module
