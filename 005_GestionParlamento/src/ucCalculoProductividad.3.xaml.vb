#Region "Imports"

Imports bd = bdParlamento.NOMINASEntities
Imports datos = bdParlamento.NOMINASEntities

Imports zendaVex
Imports System.Data.Objects.SqlClient
Imports norbeno
Imports bdParlamento
Imports DevExpress.Spreadsheet
Imports System.Drawing
Imports System.Runtime.InteropServices.Marshal
Imports DevExpress.Xpf.Spreadsheet

Imports System.Windows.Forms.Application
Imports System.Windows.Forms

#End Region
Partial Public Class ucCalculoProductividad
    Inherits System.Windows.Controls.UserControl

#Region "Metodos"
#Region "Excel"

    Private Sub RellenaTramo(Lisper As List(Of NOMINATRABAJADORCABECERA), Linea As Integer, wb As Workbook, LinTotDevFun As Integer, LinTotDevLab As Integer,
                             DiasProd As Integer, LineaIniSum As Integer)

        Dim FormatoNum As String = "#,##0.00 " & Chr(34) & "€" & Chr(34)
        Dim ColorRojo As Color = Color.FromArgb(255, 255, 0, 0)
        Dim ColorVerde As Color = Color.FromArgb(255, 146, 208, 80)
        Dim ColorAmarillo As Color = Color.FromArgb(255, 255, 255, 0)
        Dim ColorVerdeClaro As Color = Color.FromArgb(255, 0, 176, 80)
        Dim ColorNaranja As Color = Color.FromArgb(255, 255, 192, 0)
        Dim ColorAzulClaro As Color = Color.FromArgb(255, 0, 176, 240)
        Dim ColorMorao As Color = Color.FromArgb(255, 112, 45, 160)
        Dim ColorCreamColumn As Color = Color.FromArgb(255, 255, 242, 204)
        Dim ColorGreenColumn As Color = Color.FromArgb(255, 198, 224, 180)
        Dim ColorRedVal As Color = Color.FromArgb(255, 255, 0, 0)
        Dim ColorAcct As Color = Color.FromArgb(255, 192, 192, 192)
        Dim ColorAntv As Color = Color.FromArgb(255, 231, 230, 230)

        ' Employees go in name order, one row each starting at Linea. Linea is passed ByVal, so
        ' the caller's row counter does not move.
        For Each per As NOMINATRABAJADORCABECERA In Lisper.OrderBy(Function(x) x.PERSONAS.APELLIDOSNOMBRE)

            ' Establece los limites
            wb.Worksheets(0).Range("A" & Linea.ToString & ":T" & Linea.ToString).Borders.SetAllBorders(Color.Black, BorderLineStyle.Thin)
            'Datos
            wb.Worksheets(0).Cells("I" & Linea.ToString).Value = per.PERSONAS.APELLIDOSNOMBRE
            wb.Worksheets(0).Cells("J" & Linea.ToString).Value = per.PERSONAS.NIF
            wb.Worksheets(0).Cells("J" & Linea.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Center
            'TOTAL DEVENGOS FUNCIONARIOS
            wb.Worksheets(0).Cells("K" & Linea.ToString).Value = per.TOTALDEVENGADO
            wb.Worksheets(0).Cells("K" & Linea.ToString).NumberFormat = FormatoNum
            'Total días prorrateados
            wb.Worksheets(0).Cells("L" & Linea.ToString).Formula = "=ROUND(K" & Linea.ToString & "/(K$" & LinTotDevFun.ToString & "+K$" & (LinTotDevLab + 1).ToString & ")*J$12;2)"
            wb.Worksheets(0).Cells("L" & Linea.ToString).NumberFormat = FormatoNum
            'Prodüuctividad
            wb.Worksheets(0).Cells("M" & Linea.ToString).Fill.BackgroundColor = ColorCreamColumn
            ' M and N are written as text. P reads M as the percentage paid on the N deducted
            ' days.
            wb.Worksheets(0).Cells("M" & Linea.ToString).Value = "100"
            wb.Worksheets(0).Cells("M" & Linea.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Center
            'Dias a deducir de productividad
            wb.Worksheets(0).Cells("N" & Linea.ToString).Value = "0"

            wb.Worksheets(0).Cells("N" & Linea.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Center
            'Dias en el mes
            wb.Worksheets(0).Cells("O" & Linea.ToString).Value = DiasProd
            wb.Worksheets(0).Cells("O" & Linea.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Center
            ' N days are paid at M percent and the rest at 100. Example: DiasProd=30, M=50, N=6
            ' gives 50/30*6 + 100/30*24 = 90.
            wb.Worksheets(0).Cells("P" & Linea.ToString).Formula = "=M" & Linea.ToString & "/" & DiasProd.ToString & "*N" & Linea.ToString &
                                                                 "+100/" & DiasProd.ToString & "*(" & DiasProd.ToString & "-N" & Linea.ToString & ")"
            wb.Worksheets(0).Cells("P" & Linea.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Center
            'Importe total del dia
            wb.Worksheets(0).Cells("Q" & Linea.ToString).Formula = "=L" & Linea.ToString & "*P" & Linea.ToString & "/100"
            wb.Worksheets(0).Cells("Q" & Linea.ToString).NumberFormat = FormatoNum
            'Total complementos
            wb.Worksheets(0).Cells("R" & Linea.ToString).Formula = "=SUM(C" & Linea.ToString & ":H" & Linea.ToString & ")"
            wb.Worksheets(0).Cells("R" & Linea.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Center
            'Funcionario productividad
            wb.Worksheets(0).Cells("S" & Linea.ToString).Formula = "=ROUND(Q" & Linea.ToString & "/" & DiasProd.ToString & "*(" & DiasProd.ToString & "-R" & Linea.ToString & ");2)"
            wb.Worksheets(0).Cells("S" & Linea.ToString).NumberFormat = FormatoNum
            'Laborales productividad
            wb.Worksheets(0).Cells("T" & Linea.ToString).Formula = "=ROUND(S" & Linea.ToString & "/(S$" & LinTotDevFun.ToString & "+S$" & (LinTotDevLab + 1).ToString & ")*J$12;2)"
            wb.Worksheets(0).Cells("T" & Linea.ToString).NumberFormat = FormatoNum
            wb.Worksheets(0).Cells("T" & Linea.ToString).Fill.BackgroundColor = ColorGreenColumn
            'Cálculo segun mes
            If per.NOMINAS.MES = 9 Then
                ' First throws if a code, the concept or the March normal payroll of the same year
                ' is missing. Every September row then fails.
                Dim Tipnom = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPONOM.N").IDENUMERACION
                Dim TipnomS = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPONOM.S").IDENUMERACION
                Dim IdCon = bd.CONCEPTOSGENERALES.First(Function(x) x.DESCRIPCION = "PRODUCTIVIDAD").IDCONCEPTOSGENERALES
                ' IdNom is the normal payroll of March of the same year. The leaver's March amount
                ' is read from it.
                Dim IdNom = bd.NOMINAS.First(Function(x) x.AÑO = per.NOMINAS.AÑO And x.MES = 3 And x.IDTIPO = Tipnom).IDNOMINAS

                'Si el trabajador causó baja durante el periodo natural, entonces, tendrá derecho a percibir la productividad en el mes de causar baja
                'el importe que corresponda a los días trabajados hasta la causa de baja ----------> ESTO A PARTIR DE LA ACTUALIZACION DE 2021-03-29
                'Miramos si pidió relación de servicios
                Dim TieneBaja As Boolean = per.PERSONAS.INCIDENCIAS.Any(Function(x) x.IDCONCEPTOSGENERALES = 60)
                Dim Importe As Decimal

                If TieneBaja Then
                    'Miramos si devengó productividad. Posible que la de baja sea en febrero
                    Importe = per.PERSONAS.INCIDENCIAS.First(Function(x) x.IDCONCEPTOSGENERALES = 60).IMPORTE
                    wb.Worksheets(0).Cells("AN" & Linea.ToString).Value = Importe
                    ' A leaver with no PRODUCTIVIDAD entry for that March payroll makes First
                    ' throw. The March branch checks with Any instead.
                    wb.Worksheets(0).Cells("AQ" & Linea.ToString).Value = per.PERSONAS.PRODUCTIVIDAD.First(Function(x) x.IDNOMINAS = IdNom).IMPORTETOTAL
                Else
                    wb.Worksheets(0).Cells("AN" & Linea.ToString).Value = 0 'Pago mensual febrero
                    wb.Worksheets(0).Cells("AQ" & Linea.ToString).Value = 0
                End If

                ' Sums PRORRATAPRODUCTIVIDAD over every supplementary header of the person,
                ' whatever its year.
                Dim TieneSuple As Boolean = per.PERSONAS.NOMINATRABAJADORCABECERA.Any(Function(x) x.IDTIPO = TipnomS)
                'Busco lo prorrateado de la nómina Suplementaria de Enero
                If TieneSuple Then
                    ' Prorrateo marzo
                    wb.Worksheets(0).Cells("AO" & Linea.ToString).Value =
                        per.PERSONAS.NOMINATRABAJADORCABECERA.Where(Function(x) x.IDTIPO = TipnomS).Sum(Function(x) x.PRORRATAPRODUCTIVIDAD)
                Else
                    wb.Worksheets(0).Cells("AO" & Linea.ToString).Value = 0
                End If
                ' Marzo
                wb.Worksheets(0).Cells("AN" & Linea.ToString).NumberFormat = FormatoNum
                wb.Worksheets(0).Cells("AP" & Linea.ToString).Formula = "=T" & Linea.ToString
                ' Example: AP=300, AN=0, AO=60, AQ=500 gives (300+0-60)/4*12-500 = 220.00.
                wb.Worksheets(0).Cells("AR" & Linea.ToString).Formula = "=ROUND((AP" & Linea.ToString & "+AN" & Linea.ToString & "-AO" & Linea.ToString & ")/4*12-AQ" & Linea.ToString & ";2)"
                wb.Worksheets(0).Cells("AO" & Linea.ToString).NumberFormat = FormatoNum
                wb.Worksheets(0).Cells("AP" & Linea.ToString).NumberFormat = FormatoNum
                wb.Worksheets(0).Cells("AQ" & Linea.ToString).NumberFormat = FormatoNum
                wb.Worksheets(0).Cells("AR" & Linea.ToString).NumberFormat = FormatoNum

            End If

            'Encima de lo anterior acumulan todas las productitvidades del mes de marzo
            'Cálculo segun mes
            If per.NOMINAS.MES = 3 Then
                ' Headers sit in row 13 and are rewritten for each March row. AR13 is emptied
                ' because the March layout stops at AQ.
                wb.Worksheets(0).Cells("AN13").Value = "A PAGAR EN MARZO"
                wb.Worksheets(0).Cells("AO13").Value = "PRORRATEADO ENERO-FEBRERO"
                wb.Worksheets(0).Cells("AP13").Value = "PAGO TEORICO SEPTIEMBRE"
                wb.Worksheets(0).Cells("AQ13").Value = "IMPORTE PRORRATEO MARZO"
                wb.Worksheets(0).Cells("AR13").Value = ""
                Dim Tipnom = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPONOM.N").IDENUMERACION
                Dim TipnomS = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPONOM.S").IDENUMERACION
                Dim IdCon = bd.CONCEPTOSGENERALES.First(Function(x) x.DESCRIPCION = "PRODUCTIVIDAD").IDCONCEPTOSGENERALES
                Dim IdNom = bd.NOMINAS.First(Function(x) x.AÑO = per.NOMINAS.AÑO And x.MES = 3 And x.IDTIPO = Tipnom).IDNOMINAS
                'Septiembre
                wb.Worksheets(0).Cells("AP" & Linea.ToString).Value = 0
                ' AP stays 0 when the person has no productivity in the March normal payroll.
                If per.PERSONAS.PRODUCTIVIDAD.Any(Function(x) x.IDNOMINAS = IdNom) Then
                    wb.Worksheets(0).Cells("AP" & Linea.ToString).Value = per.PERSONAS.PRODUCTIVIDAD.First(Function(x) x.IDNOMINAS = IdNom).IMPORTETOTAL
                End If
                'Prorrateo Enero-Febrero
                'Si el trabajador causó baja durante el periodo natural, entonces, tendrá derecho a percibir la productividad en el mes de causar baja
                'el importe que corresponda a los días trabajados hasta la causa de baja ----------> ESTO A PARTIR DE LA ACTUALIZACION DE 2021-03-29
                'Miramos si pidió relación de servicios
                Dim TieneBaja As Boolean = per.PERSONAS.INCIDENCIAS.Any(Function(x) x.IDCONCEPTOSGENERALES = 60)
                ' Only these locals hold the amounts. AO gets the prorated sum; the leaver's
                ' amount is not written to a cell here.
                Dim Bajaifp As Double = 0
                Dim Prorrata As Double = 0

                'Una vez hemos metido todas las productividades en marzo, nos vamos a la que tiene la baja
                'que la cantidad en función de los días de prdductividad que tocan para la baja
                If TieneBaja Then
                    'Miramos si devengó productividad. Posible que la de baja sea en febrero
                    Bajaifp = Convert.ToDouble(per.PERSONAS.INCIDENCIAS.First(Function(x) x.IDCONCEPTOSGENERALES = 60).IMPORTE)
                Else
                    'Siempre y cuando esté de alta NO debe tener baja, en ese caso el pago es en la última nómina de productividad
                    'Ese caso no existe en nóminas de functionarios, solo en contratados laborales
                End If
                'Me quedan los prorrateos que están en los funcionarios de Enero y Febrero. Ellos sólo
                Dim SumEne As Boolean = per.PERSONAS.NOMINATRABAJADORCABECERA.Any(Function(x) x.IDTIPO = TipnomS)
                If SumEne Then
                    Prorrata = Convert.ToDouble(per.PERSONAS.NOMINATRABAJADORCABECERA.Where(Function(x) x.IDTIPO = TipnomS).Sum(Function(x) x.PRORRATAPRODUCTIVIDAD))
                    'Pongo el importe resultante
                    wb.Worksheets(0).Cells("AO" & Linea.ToString).Value = Prorrata
                Else
                    wb.Worksheets(0).Cells("AO" & Linea.ToString).Value = 0
                End If
                'Marzo
                wb.Worksheets(0).Cells("AN" & Linea.ToString).NumberFormat = FormatoNum
                ' In March, AN takes this row's final amount from T, so any constant left from the
                ' September branch is replaced.
                wb.Worksheets(0).Cells("AN" & Linea.ToString).Formula = "=T" & Linea.ToString
                ' Example: AP=500, AN=300, AO=50 gives (500+300-50)/10*12-500 = 400.00.
                wb.Worksheets(0).Cells("AQ" & Linea.ToString).Formula = "=ROUND((AP" & Linea.ToString & "+AN" & Linea.ToString & "-AO" & Linea.ToString & ")/10*12-AP" & Linea.ToString & ";2)"

                wb.Worksheets(0).Cells("AO" & Linea.ToString).NumberFormat = FormatoNum
                wb.Worksheets(0).Cells("AP" & Linea.ToString).NumberFormat = FormatoNum
                wb.Worksheets(0).Cells("AQ" & Linea.ToString).NumberFormat = FormatoNum
                wb.Worksheets(0).Cells("AR" & Linea.ToString).NumberFormat = FormatoNum

            End If

            ' After the loop, Linea points to the row just below the last employee. The totals go
            ' there.
            Linea += 1
        Next

        'Sumas

        wb.Worksheets(0).Cells("K" & Linea.ToString).Formula = "=SUM(K" & LineaIniSum.ToString & ":K" & (Linea - 1).ToString & ")"
        ' Only K, L, S and T get bold totals. The month columns AN to AR are not summed.
        wb.Worksheets(0).Cells("K" & Linea.ToString).NumberFormat = FormatoNum
        wb.Worksheets(0).Cells("K" & Linea.ToString).Font.Bold = True
        wb.Worksheets(0).Cells("K" & Linea.ToString).Borders.SetAllBorders(Color.Black, BorderLineStyle.Thin)

        wb.Worksheets(0).Cells("L" & Linea.ToString).Formula = "=SUM(L" & LineaIniSum.ToString & ":L" & (Linea - 1).ToString & ")"
        wb.Worksheets(0).Cells("L" & Linea.ToString).NumberFormat = FormatoNum
        wb.Worksheets(0).Cells("L" & Linea.ToString).Font.Bold = True
        wb.Worksheets(0).Cells("L" & Linea.ToString).Borders.SetAllBorders(Color.Black, BorderLineStyle.Thin)

        wb.Worksheets(0).Cells("S" & Linea.ToString).Formula = "=SUM(S" & LineaIniSum.ToString & ":S" & (Linea - 1).ToString & ")"
        wb.Worksheets(0).Cells("S" & Linea.ToString).NumberFormat = FormatoNum
        wb.Worksheets(0).Cells("S" & Linea.ToString).Font.Bold = True
        wb.Worksheets(0).Cells("S" & Linea.ToString).Borders.SetAllBorders(Color.Black, BorderLineStyle.Thin)

        wb.Worksheets(0).Cells("T" & Linea.ToString).Formula = "=SUM(T" & LineaIniSum.ToString & ":T" & (Linea - 1).ToString & ")"
        wb.Worksheets(0).Cells("T" & Linea.ToString).NumberFormat = FormatoNum
        wb.Worksheets(0).Cells("T" & Linea.ToString).Font.Bold = True
        wb.Worksheets(0).Cells("T" & Linea.ToString).Borders.SetAllBorders(Color.Black, BorderLineStyle.Thin)

    End Sub
#End Region
#End Region
End Class
