Imports System.IO

''' <summary>
''' The list of persons whose post ends on a day of ucLisConFinDePues' action 1, moved here unchanged up to the
''' file written to c:\tmp, so that it runs where WPF is absent. The posts' end dates are cleared in bd, not saved:
''' the screen opens the file and then saves.
''' </summary>
Public Module FinPuesto

    Public Sub GeneraListadoFinPuesto(bd As bdParlamento.parlamentoEntities, exu As Date?)
        Dim wb As New DevExpress.Spreadsheet.Workbook
        ' First throws if no template has code FINPUESTO. The catch shows that error
        ' as a message.
        Dim pl As bdParlamento.PLANTILLAS = (From x In bd.PLANTILLAS Where x.CODIGO = "FINPUESTO").First
        Dim bytesPlantilla As Byte() = pl.FICHEROS.FICHERO
        wb.LoadDocument(bytesPlantilla, DevExpress.Spreadsheet.DocumentFormat.Xls)
        If exu Is Nothing Then Throw New Exception("La fecha es obligatoria")
        Dim idenumeraciontipper As Integer = (From x In bd.ENUMERACIONES Where x.CODIGO = "TIPPER.ALTOCARGO").First.IDENUMERACION

        ' Active people, or those whose leave date is on or after the chosen date, are
        ' candidates. The post end date then narrows the list.
        Dim lp As List(Of bdParlamento.PERSONAS) = (From x In bd.PERSONAS Where x.FECHABAJA.HasValue = False Or (x.FECHABAJA.HasValue AndAlso x.FECHABAJA >= exu)).ToList
        Dim conta As Integer = 1
        For Each p As bdParlamento.PERSONAS In lp
            ' FECHAFIN must equal the chosen day at midnight, because the time part of
            ' the picked date is dropped.
            If p.PUESTOSTRABAJO.Any(Function(x) x.FECHAFIN.HasValue AndAlso x.FECHAFIN = exu.Value.Date) Then
                ' Only the first post ending on that day is listed and cleared. Any
                ' other post of the same person with the same end date stays set.
                Dim pt As bdParlamento.PUESTOSTRABAJO = p.PUESTOSTRABAJO.First(Function(x) x.FECHAFIN.HasValue AndAlso x.FECHAFIN = exu.Value.Date)
                ' conta starts at 1 and is raised before writing, so the first person
                ' lands on row 2 (A2) and the template's row 1 is kept.
                conta += 1
                wb.Worksheets(0).Cells("A" & conta.ToString).Value = p.NIF
                wb.Worksheets(0).Cells("B" & conta.ToString).Value = p.APELLIDOSNOMBRE
                wb.Worksheets(0).Cells("C" & conta.ToString).Value = p.FECHAALTA
                ' Column D stays empty for people without a leave date.
                If p.FECHABAJA.HasValue Then
                    wb.Worksheets(0).Cells("D" & conta.ToString).Value = p.FECHABAJA
                End If
                wb.Worksheets(0).Cells("E" & conta.ToString).Value = pt.FECHAINICIO.Value.Date
                wb.Worksheets(0).Cells("F" & conta.ToString).Value = pt.FECHAFIN.Value.Date
                wb.Worksheets(0).Cells("G" & conta.ToString).Value = p.TIPOPERSONAL.DESCRIPCION
                ' Clearing the end date only changes the loaded entity. It reaches the
                ' database at SaveChanges, after the file has been written and opened,
                ' so any earlier exception leaves every end date untouched.
                pt.FECHAFIN = Nothing
            End If
        Next
        ' Each run overwrites the same file.
        File.WriteAllBytes("c:\tmp\LISTADOFINPUESTO.xls", wb.SaveDocument(DevExpress.Spreadsheet.DocumentFormat.Xls))
    End Sub

End Module
