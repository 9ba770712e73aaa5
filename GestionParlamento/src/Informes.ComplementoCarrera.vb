' Builds the career-supplement spreadsheet for active staff. It loads a stored Excel template and
' writes one row per person. Each person's elapsed service, from Calculatiempo, decides whether
' six years have been served. Amounts come from enumerations whose code is "NOM.COCA" followed by
' a group description. The file is then saved to a fixed path and opened.
Imports System.Data.SqlClient
Imports System.Math
Imports ListadosParlamento
Imports bdParlamento
Imports bdParlamento.Utilidades
Imports System.Object
Imports GestionParlamento.Globales

Imports DevExpress.Utils
Imports System.Windows
Imports System.Data
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraSpreadsheet
Imports System.Data.Objects.SqlClient


Partial Public Class Informes

    Public Shared Sub ListadoComplementoCarrera()
        Try
            Using c = NuevaConexion(dcn.BasesDatos(0), NivelLogs.Normal, "", "")
                Dim lPlantilla = c.PLANTILLAS.First(Function(x) x.CODIGO = "LISCOCA").FICHEROS.FICHERO

                Dim m As New DevExpress.Spreadsheet.Workbook
                m.LoadDocument(lPlantilla, DevExpress.Spreadsheet.DocumentFormat.Xls)
                m.Worksheets(0).Name = "COMPLEMENTO DE CARRERA"

                Dim grupos = c.ENUMERACIONES.Where(Function(x) x.CODIGO.Substring(0, 4) = "NOM.")
                Dim roficial = c.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.FUNCIONARIO").IDENUMERACION
                Dim rlaboral = c.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.LABORAL").IDENUMERACION

                ' Keeps people with no leave date whose type is official or labour, plus two fixed
                ' NIFs that are included whatever their type.
                Dim lPersona = c.PERSONAS.Where(Function(x) x.FECHABAJA = Nothing And (x.IDTIPO = roficial Or x.IDTIPO = rlaboral Or x.NIF = "00000000T" Or x.NIF = "00000001R"))
                ' Starts at 9 and is incremented before each write, so the first data row is 10.
                Dim fila As Integer = 9
                For Each p In lPersona.OrderBy(Function(x) x.APELLIDOS & x.NOMBRE)
                    Dim meses_complemento As Double = 0
                    Dim importe_complemento As Double = 0
                    Dim importe_complemento_2 As Double = 0
                    Dim importe_complemento_3 As Double = 0
                    fila += 1
                    Dim tiempo(2) As Integer
                    ' The administration entry date, when present, replaces the hire date as the
                    ' base date.
                    Dim fecha = p.FECHAALTA
                    If p.INGRADMNAUTO IsNot Nothing Then
                        fecha = p.INGRADMNAUTO
                    End If
                    tiempo = Calculatiempo(Now, fecha)

                    m.Worksheets(0).Cells("A" & fila.ToString).Value = p.NIF
                    m.Worksheets(0).Cells("B" & fila.ToString).Value = p.APELLIDOSNOMBRE
                    m.Worksheets(0).Cells("C" & fila.ToString).Value = fecha
                    ' With fewer than six years, column D gets the first six-year date, columns E
                    ' to H stay empty and both written amounts are zero.
                    If tiempo(0) < 6 Then
                        m.Worksheets(0).Cells("D" & fila.ToString).Value = CDate(fecha).AddYears(6)
                        Dim faccm = CDate(fecha).AddYears(6)
                        meses_complemento = 0
                        importe_complemento_2 = 0
                        importe_complemento_3 = 0
                    Else
                        ' Moves to the next multiple of six years. For example, 8 years gives 8 +
                        ' (6 - 2) = 12, and exactly 12 gives 18, so the current anniversary is
                        ' never chosen.
                        Dim facc = CDate(fecha).AddYears(tiempo(0) + (6 - (tiempo(0) Mod 6)))
                        m.Worksheets(0).Cells("D" & fila.ToString).Value = facc
                        m.Worksheets(0).Cells("E" & fila.ToString).Value = p.GRUPOFUNCIONARIODESCRIPCION
                        ' First throws if the group or its "NOM.COCA" code is missing, and the
                        ' catch below rethrows it.
                        Dim tipo2012 = c.ENUMERACIONES.First(Function(x) x.IDENUMERACION = p.IDGRUPOFUNCIONARIO).DESCRIPCION
                        importe_complemento = Double.Parse(CStr(grupos.First(Function(x) x.CODIGO = "NOM.COCA" & tipo2012).VALORNUMERICO1))
                        m.Worksheets(0).Cells("F" & fila.ToString).Value = importe_complemento
                        ' Takes the job with the latest start date. Last throws if the person has
                        ' no jobs.
                        Dim p2012 = p.PUESTOSTRABAJO.OrderBy(Function(x) x.FECHAINICIO).Last
                        ' When the latest job's group differs from the current one, column G shows
                        ' "old-new", column H shows the amount difference and columns A to J are
                        ' filled red.
                        If p.IDGRUPOFUNCIONARIO <> p2012.IDGRUPOFUNCIONARIO And (p.IDTIPO = roficial Or p.IDTIPO = rlaboral) Then
                            Dim grupos2008 = c.ENUMERACIONES.First(Function(x) x.IDENUMERACION = p2012.IDGRUPOFUNCIONARIO).DESCRIPCION
                            Dim colorrojo = Drawing.Color.FromArgb(255, 255, 0, 0)
                            m.Worksheets(0).Cells("G" & fila.ToString).Value = grupos2008 & "-" & tipo2012
                            Dim imp2008 = grupos.First(Function(x) x.CODIGO = "NOM.COCA" & grupos2008).VALORNUMERICO1
                            Dim imp2012 = grupos.First(Function(x) x.CODIGO = "NOM.COCA" & tipo2012).VALORNUMERICO1
                            Dim difer = imp2008 - imp2012
                            importe_complemento_2 = Double.Parse(CStr(difer))
                            m.Worksheets(0).Cells("H" & fila.ToString).Value = importe_complemento_2
                            m.Worksheets(0).Range("A" & fila.ToString & ":J" & fila.ToString).Fill.BackgroundColor = colorrojo
                        End If
                        ' By default both totals are seven times the monthly amount.
                        meses_complemento = importe_complemento * 7
                        importe_complemento_3 = importe_complemento_2 * 7
                        ' For 2024 milestones the total is prorated instead. Whole months count up
                        ' to June, plus the fraction of the month. For example, facc 2024-03-10
                        ' gives fechaultimo 2018-03-31, so the result is amount*3 + amount/31*22,
                        ' rounded to 2 decimals away from zero.
                        If facc.Year = 2024 Then
                            Dim fechaultimo = New Date(facc.Year - 6, facc.Month, 1).AddMonths(1).AddDays(-1)
                            meses_complemento = Math.Round(importe_complemento * Math.Max(0, 6 - fechaultimo.Month) + (importe_complemento / fechaultimo.Day * (fechaultimo.Day - facc.Day + 1)), 2, MidpointRounding.AwayFromZero)
                            importe_complemento_3 = Math.Round(importe_complemento_2 * Math.Max(0, 6 - fechaultimo.Month) + (importe_complemento_2 / fechaultimo.Day * (fechaultimo.Day - facc.Day + 1)), 2, MidpointRounding.AwayFromZero)
                        End If

                    End If

                    m.Worksheets(0).Cells("I" & fila.ToString).Value = meses_complemento
                    m.Worksheets(0).Cells("J" & fila.ToString).Value = importe_complemento_3
                Next
                ' Overwrites the file at the fixed path; the folder must already exist.
                ' Process.Start then opens it with the associated program.
                System.IO.File.WriteAllBytes("c:\tmp\COMPLEMENTOCARRERA.xls", m.SaveDocument(DevExpress.Spreadsheet.DocumentFormat.Xls))
                Process.Start("c:\tmp\COMPLEMENTOCARRERA.xls")

            End Using
        Catch ex As Exception
            ' Wraps any failure, keeping its message and the original as the inner exception.
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

End Class
