' Builds a severance listing from an XLS template stored in the database, with one row for each
' person in legislature 10 who has no end date. Each row holds identity data, accumulated service
' time, the last normal payroll total and spreadsheet formulas. Service time is the current term
' plus earlier terms that follow on closely; it is normalized into years, months and days and then
' turned into a month count. The workbook is saved to a fixed path and opened with the shell.
Imports bdParlamento
Imports DevExpress.Spreadsheet
Imports DevExpress.Office

Partial Public Class Informes


    Public Shared Sub ListadoCesantia()

        Try

            Using db As parlamentoEntities = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0))
            ' The template is found by the code "LISCESAN"; First throws if no such template
            ' exists.
            Dim Fichero = From x In db.PLANTILLAS Where x.CODIGO = "LISCESAN"
            Dim b() As Byte = Fichero.First.FICHEROS.FICHERO

            Dim xx As Workbook
            xx = New Workbook
            xx.LoadDocument(b, DocumentFormat.Xls)
            xx.Worksheets(0).Name = "LISTADO DE CESANTÍA"

            Dim lpl = From x In db.PERSONASLEGISLATURAS Where x.LEGISLATURAS.NUMERO = 10 And x.FECHAFIN = Nothing

            Dim x1 As Integer = 10
            ' Rows start at 10, because x2 is incremented before anything is written.
            Dim x2 As Integer = 9
            For Each l In lpl.OrderBy(Function(x) x.PERSONAS.APELLIDOS & x.PERSONAS.NOMBRE)
                x2 += 1
                Dim tiemposTramo(2) As Integer
                Dim tiempotexto(2) As Integer
                Dim fechainicioaux = l.FECHAINICIO
                Dim fechafinaux = #1/31/2019#
                ' The cutoff moves from 31 Jan to 15 Apr 2019 when PERTENECEAMESA is set or the
                ' person has the "DIPUTACIÓN PERMANENTE" session type.
                If l.PERSONAS.PERTENECEAMESA Or l.PERSONAS.TIPOSSESIONES.Any(Function(x) x.TIPOSSESIONES.DESCRIPCION = "DIPUTACIÓN PERMANENTE") Then fechafinaux = #4/15/2019#
                ' The three slots are treated as years, months and days, given how they are
                ' carried at 30 days and 12 months below.
                tiemposTramo = Calculatiempo(fechafinaux, fechainicioaux.Value)

                xx.Worksheets(0).Cells("A" & x2.ToString).Value = l.PERSONAS.NIF
                xx.Worksheets(0).Cells("B" & x2.ToString).Value = l.PERSONAS.APELLIDOSNOMBRE

                ' Column F takes TOTALHABERES from the latest normal, non-liquidation payroll,
                ' ordered by payroll start date, and stays empty if there is none.
                If l.PERSONAS.NOMINATRABAJADORCABECERA.Any(Function(x) x.ESLIQUIDACIONDIPUTADO = False And x.NOMINAS.TIPONOMINA.DESCRIPCION = "NORMAL") Then xx.Worksheets(0).Cells("F" & x2.ToString).Value = l.PERSONAS.NOMINATRABAJADORCABECERA.OrderBy(Function(x) x.NOMINAS.FECHAINICIO).Last(Function(x) x.ESLIQUIDACIONDIPUTADO = False And x.NOMINAS.TIPONOMINA.DESCRIPCION = "NORMAL").TOTALHABERES

                tiempotexto(0) += tiemposTramo(0)
                tiempotexto(1) += tiemposTramo(1)
                tiempotexto(2) += tiemposTramo(2)

                Dim legis = db.PERSONASLEGISLATURAS.Count(Function(x) x.IDPERSONA = l.IDPERSONA)
                xx.Worksheets(0).Cells("K" & x2.ToString).Value = legis
                xx.Worksheets(0).Cells("L" & x2.ToString).Value = l.PERSONAS.PERTENECEAMESA
                xx.Worksheets(0).Cells("M" & x2.ToString).Value = l.PERSONAS.TIPOSSESIONES.Any(Function(x) x.TIPOSSESIONES.DESCRIPCION = "DIPUTACIÓN PERMANENTE")
                ' Walks legislatures 9 down to 1. A term is added only if it ended at most 60 days
                ' before the chained start date, and that start date then moves back to the term's
                ' start. For example, a term ending 1 Dec chains to one starting 13 Jan, 43 days
                ' later.
                For indice = 9 To 1 Step -1
                    If db.PERSONASLEGISLATURAS.Any(Function(x) x.IDPERSONA = l.IDPERSONA And x.LEGISLATURAS.NUMERO = indice) Then
                        Dim por = db.PERSONASLEGISLATURAS.First(Function(x) x.IDPERSONA = l.IDPERSONA And x.LEGISLATURAS.NUMERO = indice)
                        Dim diasde = fechainicioaux.Value.Subtract(por.FECHAFIN.Value).TotalDays
                        If diasde <= 60 Then
                            fechainicioaux = por.FECHAINICIO
                            tiemposTramo = Calculatiempo(por.FECHAFIN.Value, por.FECHAINICIO.Value)
                            tiempotexto(0) += tiemposTramo(0)
                            tiempotexto(1) += tiemposTramo(1)
                            tiempotexto(2) += tiemposTramo(2)
                        End If
                    End If
                Next
                ' Carries days into months at 30 days per month, so 45 days becomes 1 month and 15
                ' days.
                If tiempotexto(2) > 29 Then
                    Dim div = Int32.Parse(Math.Truncate(tiempotexto(2) / 30))
                    tiempotexto(2) = tiempotexto(2) - (div * 30)
                    tiempotexto(1) += div
                End If
                ' Carries months into years, so 14 months becomes 1 year and 2 months.
                If tiempotexto(1) > 11 Then
                    Dim div = Int32.Parse(Math.Truncate(tiempotexto(1) / 12))
                    tiempotexto(1) = tiempotexto(1) - (div * 12)
                    tiempotexto(0) += div
                End If
                xx.Worksheets(0).Cells("C" & x2.ToString).Value = tiempotexto(0)
                xx.Worksheets(0).Cells("D" & x2.ToString).Value = tiempotexto(1)
                xx.Worksheets(0).Cells("E" & x2.ToString).Value = tiempotexto(2)

                ' Needs at least a year, or more than five months. More than five months rounds
                ' the years up, and the result is clamped to 3..12: 0y8m gives 3, and 2y7m also
                ' gives 3.
                If (tiempotexto(0) > 0) Or (tiempotexto(0) = 0 And tiempotexto(1) > 5) Then
                    If tiempotexto(1) > 5 Then tiempotexto(0) += 1
                    Dim meses = Math.Max(3, Math.Min(12, tiempotexto(0)))
                    xx.Worksheets(0).Cells("G" & x2.ToString).Value = meses
                End If

                xx.Worksheets(0).Cells("I" & x2.ToString).Formula = "G" & x2.ToString & " - " & " H" & x2.ToString
                xx.Worksheets(0).Cells("J" & x2.ToString).Formula = "I" & x2.ToString & " * " & " F" & x2.ToString

            Next

            ' The folder c:\tmp must already exist.
            IO.File.WriteAllBytes("c:\tmp\CESANTIA2019.xls", xx.SaveDocument(DocumentFormat.Xls))
            Process.Start("c:\tmp\CESANTIA2019.xls")
            End Using
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try




    End Sub
End Class
