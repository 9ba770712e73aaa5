' Builds a DevExpress workbook of retributions per budget line for the payrolls of one year and
' payroll type whose month lies between MesIni and MesFin. Each payroll adds payslip headers to
' one pooled list, either its stored ones or ones produced by the payroll and liquidation
' generators for persons gathered here. The non-zero lines of that pool are then split by the
' header's staff type into one sheet each. Each sheet gets a row per budget line with its
' description and summed amount, and a closing total formula.
Imports bdParlamento

''' <summary>The annual RC summary of ucResumenNominaAnual's actions, moved there unchanged, WPF-free.</summary>
Public Module ResumenRC

    ''' <summary>One sheet per staff type: retributions of the payrolls of the months by budget line (accumulated payrolls read, others recalculated unsaved).</summary>
    Public Function GeneraRC(bd As parlamentoEntities, BaseDatos As norbeno.Datos.BBDD, Año As Integer, MesIni As Integer, MesFin As Integer, idTipoNomina As Integer, idTipoPersonal As Integer(), RegimenLaboral As Integer, Fecha As Date) As DevExpress.Spreadsheet.Workbook
        Dim lsidPersonas As List(Of Integer)
        Dim lsNominas = From x In bd.NOMINAS Where x.AÑO = Año And x.IDTIPO = idTipoNomina And x.MES >= MesIni And x.MES <= MesFin
        Dim lsNominasTrabajador As New List(Of NOMINATRABAJADORCABECERA)

        ' ToList reads every payroll first, so the queries inside the loop do not run while this
        ' one is still being enumerated.
        For Each nomina As NOMINAS In lsNominas.ToList
            If nomina.SITUACIONNOMINA.DESCRIPCION = "ACUMULADA" Then
                ' Stored payslips are taken as they are, but only those whose staff type is in
                ' idTipoPersonal.
                Dim lsNominasAcumuladas = (From x In bd.NOMINATRABAJADORCABECERA Where x.NOMINAS.IDNOMINAS = nomina.IDNOMINAS And idTipoPersonal.Contains(x.IDTIPOPERSONA)).ToList
                lsNominasTrabajador.AddRange(lsNominasAcumuladas)
            Else
                ' Payroll candidates are persons with no leave date or leaving on or after Fecha,
                ' plus those with non-liquidation incidences in this payroll, plus those leaving
                ' within FECHAINICIO..FECHAFIN; the three lists overlap.
                Dim lsPersonalNomina = (From p In bd.PERSONAS Select p Where Not p.FECHABAJA.HasValue Or (p.FECHABAJA.HasValue AndAlso p.FECHABAJA >= Fecha)).ToList
                lsPersonalNomina.AddRange((From x In bd.INCIDENCIAS Where x.ESDELIQUIDACION = False And x.IDNOMINA = nomina.IDNOMINAS Select x.PERSONAS).ToList)
                lsPersonalNomina.AddRange((From x In bd.PERSONAS Where x.FECHABAJA.HasValue AndAlso (x.FECHABAJA >= nomina.FECHAINICIO And x.FECHABAJA <= nomina.FECHAFIN)).ToList)
                lsidPersonas = New List(Of Integer)
                ' Keeps the chosen staff types and groups by IDPERSONA, so a person found by all
                ' three queries is passed once.
                For Each pl In lsPersonalNomina.Where(Function(p) idTipoPersonal.Contains(p.IDTIPO)).ToList.GroupBy(Function(x) x.IDPERSONA)
                    lsidPersonas.Add(pl.Key)
                Next
                Dim lsNominasGeneradas = GestionParlamento.Calculos.Nominas.GenerarNominas(Nothing, nomina.IDNOMINAS, lsidPersonas, BaseDatos, False, False, False)
                lsNominasTrabajador.AddRange(lsNominasGeneradas)
                ' Liquidation candidates are active persons of type RegimenLaboral, persons of any
                ' type with liquidation incidences in this payroll, and RegimenLaboral persons
                ' leaving within the period; the filter below still drops every type outside
                ' idTipoPersonal.
                Dim lsPersonalPaPr = (From p In bd.PERSONAS Select p Where Not p.FECHABAJA.HasValue And p.IDTIPO = RegimenLaboral).ToList
                lsPersonalPaPr.AddRange((From x In bd.INCIDENCIAS Where x.ESDELIQUIDACION = True And x.IDNOMINA = nomina.IDNOMINAS Select x.PERSONAS).ToList)
                lsPersonalPaPr.AddRange((From x In bd.PERSONAS Where x.FECHABAJA.HasValue AndAlso (x.FECHABAJA >= nomina.FECHAINICIO And x.FECHABAJA <= nomina.FECHAFIN) AndAlso x.IDTIPO = RegimenLaboral).ToList)
                lsidPersonas = New List(Of Integer)
                For Each pl In lsPersonalPaPr.Where(Function(p) idTipoPersonal.Contains(p.IDTIPO)).ToList.GroupBy(Function(x) x.IDPERSONA)
                    lsidPersonas.Add(pl.Key)
                Next
                Dim lsLiquidacionesGeneradas = GestionParlamento.Calculos.liquidaciones.GenerarLiquidaciones(Nothing, nomina.IDNOMINAS, lsidPersonas, BaseDatos, False)
                lsNominasTrabajador.AddRange(lsLiquidacionesGeneradas)
            End If
        Next
        ' Lines with zero TOTALRETRIBUCIONES are dropped, so a budget line whose amounts are all
        ' zero gets no row; grouping by the header's IDTIPOPERSONA gives one sheet per staff type.
        Dim lsLineasNomina = lsNominasTrabajador.SelectMany(Function(x) x.NOMINATRABAJADORLINEA).Where(Function(x) x.TOTALRETRIBUCIONES <> 0).ToList
        Dim lsNominasAgrupadas = lsLineasNomina.GroupBy(Function(x) x.NOMINATRABAJADORCABECERA.IDTIPOPERSONA)

        Dim idHoja = 0
        Dim wb = New DevExpress.Spreadsheet.Workbook()
        Dim nHoja = 0
        For Each nominaPersonal In lsNominasAgrupadas
            Dim IdPersonalActual = nominaPersonal.Key
            Dim nominasTrabajador = lsLineasNomina.Where(Function(xx) xx.NOMINATRABAJADORCABECERA.IDTIPOPERSONA = IdPersonalActual).ToList
            Dim nominaPagoPresupuestario = nominasTrabajador.GroupBy(Function(x) x.APLICACIONPRESUPUESTARIA)
            Dim lineaActual As Double = 0
            Dim nLinea As Integer = 2

            ' The new workbook already holds the sheet for the first group; each later group adds
            ' one, so nHoja indexes the sheet being filled.
            If nHoja > 0 Then
                wb.Worksheets.Add()
            End If

            ' PadRight then Substring(0, 30) makes the name exactly 30 characters, padding short
            ' descriptions with spaces and cutting long ones.
            wb.Worksheets(nHoja).Name = nominaPersonal(0).NOMINATRABAJADORCABECERA.PERSONAS.TIPOPERSONALDESCRIPCION.PadRight(30, " "c).Substring(0, 30)
            wb.Worksheets(nHoja).Columns("A").WidthInCharacters = 20
            wb.Worksheets(nHoja).Columns("B").WidthInCharacters = 100
            wb.Worksheets(nHoja).Columns("C").WidthInCharacters = 20
            wb.Worksheets(nHoja).Cells("A1").Alignment.Horizontal = DevExpress.Spreadsheet.SpreadsheetHorizontalAlignment.Center
            wb.Worksheets(nHoja).Cells("A1").Borders.SetAllBorders(System.Drawing.Color.Black, DevExpress.Spreadsheet.BorderLineStyle.Thin)
            wb.Worksheets(nHoja).Cells("A1").Value = "APLICACIÓN"

            wb.Worksheets(nHoja).Cells("B1").Alignment.Horizontal = DevExpress.Spreadsheet.SpreadsheetHorizontalAlignment.Center
            wb.Worksheets(nHoja).Cells("B1").Borders.SetAllBorders(System.Drawing.Color.Black, DevExpress.Spreadsheet.BorderLineStyle.Thin)
            wb.Worksheets(nHoja).Cells("B1").Value = "DESCRIPCIÓN"

            wb.Worksheets(nHoja).Cells("C1").Alignment.Horizontal = DevExpress.Spreadsheet.SpreadsheetHorizontalAlignment.Center
            wb.Worksheets(nHoja).Cells("C1").Borders.SetAllBorders(System.Drawing.Color.Black, DevExpress.Spreadsheet.BorderLineStyle.Thin)
            wb.Worksheets(nHoja).Cells("C1").Value = "RETRIBUCIONES"

            For Each Pida In (From x In nominaPagoPresupuestario Order By x.Key)
                Dim descAplicacionPresupuestaria As String = "NO EXISTE DESCRIPCION APLICACION"
                Dim CODAplicacionPresupuestaria As String = Pida.Key
                ' A 12-character key is looked up by its last six characters, while column A still
                ' shows the full key; other lengths are looked up whole, and an unmatched code
                ' keeps the default text.
                If Pida.Key.Length = 12 Then
                    CODAplicacionPresupuestaria = Pida.Key.Substring(6, 6)
                End If
                If bd.ENUMERACIONES.Any(Function(x) x.CODIGO = "DESCPAPLPRES." & CODAplicacionPresupuestaria) Then
                    descAplicacionPresupuestaria = bd.ENUMERACIONES.Where(Function(x) x.CODIGO = "DESCPAPLPRES." & CODAplicacionPresupuestaria).First.VALORALFABETICOLARGO
                End If


                Dim importe = nominasTrabajador.Where(Function(x) x.APLICACIONPRESUPUESTARIA = Pida.Key).Sum(Function(x) x.TOTALRETRIBUCIONES)

                ' For staff type 100 and key "235.00" the same amount is also written to E and F
                ' of that row, outside the range the C total adds.
                If IdPersonalActual = 100 AndAlso Pida.Key = "235.00" Then
                    lineaActual = Convert.ToDouble(nominasTrabajador.Where(Function(x) x.APLICACIONPRESUPUESTARIA = Pida.Key).Sum(Function(x) x.TOTALRETRIBUCIONES))
                    wb.Worksheets(nHoja).Cells("E" & nLinea.ToString).Value = "KILOMETROS"
                    wb.Worksheets(nHoja).Cells("F" & nLinea.ToString).Value = lineaActual
                    wb.Worksheets(nHoja).Cells("F" & nLinea.ToString).NumberFormat = "#,##0.00 ""€"""

                End If

                wb.Worksheets(nHoja).Cells("A" & nLinea.ToString).Value = Pida.Key
                wb.Worksheets(nHoja).Cells("B" & nLinea.ToString).Value = descAplicacionPresupuestaria
                wb.Worksheets(nHoja).Cells("C" & nLinea.ToString).Value = importe
                wb.Worksheets(nHoja).Cells("C" & nLinea.ToString).NumberFormat = "#,##0.00 ""€"""

                nLinea += 1
            Next
            ' The total row follows the last budget line: with rows 2 to 4 filled, nLinea is 5 and
            ' C5 sums C2:C4.
            wb.Worksheets(nHoja).Cells("C" & nLinea.ToString).Formula = "=SUMA(C2:C" & (nLinea - 1).ToString & ")"
            wb.Worksheets(nHoja).Cells("C" & nLinea.ToString).NumberFormat = "#,##0.00 ""€"""
            wb.Worksheets(nHoja).Cells("C" & nLinea.ToString).Borders.SetAllBorders(System.Drawing.Color.Black, DevExpress.Spreadsheet.BorderLineStyle.Thin)
            nHoja += 1
        Next
        Return wb
    End Function

End Module
