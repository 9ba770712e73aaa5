Imports System.Reflection
Imports DevExpress.Xpf.Grid

''' <summary>Grid helpers of the screens.</summary>
Public Module Rejillas

    ''' <summary>
    ''' Adds to the grid a column per public property of Tipo that has none yet (ucDiputados: PERSONAS, before its
    ''' rows are loaded). The only call is AgregaTodosCampos(gc, GetType(PERSONAS), False, True); nothing names the
    ''' two flags, taken as IncluirNavegaciones (also entity and collection properties) and SoloLectura.
    ''' </summary>
    Public Sub AgregaTodosCampos(Rejilla As GridControl, Tipo As Type, IncluirNavegaciones As Boolean, SoloLectura As Boolean)
        For Each p In Tipo.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
            Dim t = If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType)
            Dim Simple = t.IsPrimitive OrElse t.IsEnum OrElse t Is GetType(String) OrElse t Is GetType(Decimal) OrElse t Is GetType(Date) OrElse t Is GetType(TimeSpan)
            If (Simple OrElse IncluirNavegaciones) AndAlso p.GetIndexParameters().Length = 0 AndAlso Rejilla.Columns(p.Name) Is Nothing Then
                Rejilla.Columns.Add(New GridColumn With {.FieldName = p.Name, .Header = p.Name, .ReadOnly = SoloLectura})
            End If
        Next
    End Sub

    ''' <summary>
    ''' Custom summary of hours (gcHorasExtras of ucPersonaControlHorario and uchorasextras): the values (TimeSpan)
    ''' are added and the total is shown as "hh:mm" (the grid has no sum of TimeSpans).
    ''' </summary>
    Public Sub SumaHoras(e As CustomSummaryEventArgs)
        Select Case e.SummaryProcess
            Case DevExpress.Xpf.Grid.CustomSummaryProcess.Start
                e.TotalValue = TimeSpan.Zero
            Case DevExpress.Xpf.Grid.CustomSummaryProcess.Calculate
                If TypeOf e.FieldValue Is TimeSpan Then e.TotalValue = CType(e.TotalValue, TimeSpan) + CType(e.FieldValue, TimeSpan)
            Case DevExpress.Xpf.Grid.CustomSummaryProcess.Finalize
                e.TotalValue = norbeno.Extensiones.TimeSpanAHoraString(CType(e.TotalValue, TimeSpan))
        End Select
    End Sub

End Module
