Imports DevExpress.Spreadsheet
Imports System.IO

''' <summary>
''' The deputies per legislature sheet of ucDiputadoLegislatura.DiputadoLegislatura_ItemClick, moved here unchanged
''' up to the file written to c:\tmp, so that it runs where WPF is absent; the screen opens the file.
''' </summary>
Public Module DiputadosLegislatura

    ''' <summary>
    ''' Builds the sheet for the legislature of id idLegislatura and saves it.
    ''' </summary>
    Public Sub GeneraFichero(bd As bdParlamento.parlamentoEntities, idLegislatura As Integer)
        Dim workbook As New Workbook()

        ' Crear un documento vacío para trabajar desde cero
        workbook.CreateNewDocument()
        workbook.SaveDocument("c:\tmp\DiputadosLegislatura.xlsx", DocumentFormat.Xlsx)

        Dim PERSONASLEGISLATURAS = (From n In bd.PERSONASLEGISLATURAS Where n.IDLEGISLATURA = idLegislatura).ToList

        Dim i As Integer

        i = 1

        ' Members are grouped by their full name, so two people with the same APELLIDOSNOMBRE
        ' share one block, and the block shows the first row's NIF and identity.
        For Each xGrupoPersona In (From n In PERSONASLEGISLATURAS Order By n.PERSONAS.APELLIDOSNOMBRE).GroupBy(Function(n) n.PERSONAS.APELLIDOSNOMBRE)
            ' Obtener la primera persona asociada al grupo actual
            workbook.Worksheets(0).Cells("A" & i.ToString).Value = xGrupoPersona(0).PERSONAS.NIF
            workbook.Worksheets(0).Cells("B" & i.ToString).Value = xGrupoPersona(0).PERSONAS.APELLIDOSNOMBRE
            Dim idPersona = xGrupoPersona(0).IDPERSONA

            ' Lists every term the person served, not only the selected legislature, oldest
            ' first. This makes one database query per member.
            For Each xLegislatura In (From n In bd.PERSONASLEGISLATURAS Where n.IDPERSONA = idPersona Order By n.LEGISLATURAS.NUMERO).ToList

                i += 1
                ' Written as text so single digits keep a leading zero: 5 becomes "05", while
                ' 12 stays "12".
                workbook.Worksheets(0).Cells("A" & i.ToString).Value = xLegislatura.LEGISLATURAS.NUMERO.ToString.PadLeft(2, "0")
                workbook.Worksheets(0).Cells("B" & i.ToString).Value = xLegislatura.FECHAINICIO.Value
                ' Column C stays empty when the term has no end date. FECHAINICIO.Value throws
                ' if the start date is missing, and the screen's catch shows that message.
                If xLegislatura.FECHAFIN.HasValue Then workbook.Worksheets(0).Cells("C" & i.ToString).Value = xLegislatura.FECHAFIN.Value

            Next

            ' Leaves one blank row between members. For example, a member with two terms gets
            ' the name on row 1, terms on rows 2 and 3, and the next member starts on row 5.
            i = i + 2

        Next

        ' Replaces whatever file is already at this path.
        File.WriteAllBytes("c:\tmp\DiputadosLegislatura.xlsx", workbook.SaveDocument(DocumentFormat.Xlsx))
    End Sub

End Module
