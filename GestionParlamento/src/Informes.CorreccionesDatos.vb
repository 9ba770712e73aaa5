' Runs one-off data corrections on the first configured database, each through a context from
' Utilidades.NuevaConexion. One routine copies NIFCONYUGE from current IRPF situations onto IRPF
' history. Two others read rows 7 to 116 of the first worksheet of a fixed Excel file, match
' people by the NIF in column A, and then either set legislature end dates or add
' temporary-assignment posts. Calculatiempo is a standalone helper that splits a date span into
' years, months and days.
Imports GestionParlamento.Comun
Imports GestionParlamento.ModInformes
Imports norbeno
Imports System.Data.Objects.DataClasses
Imports System.Windows
Imports System.Data.OleDb
Imports Oracle.ManagedDataAccess.Client
Imports System.Xml.Serialization
Imports Renci.SshNet
Imports System.Runtime.InteropServices.WindowsRuntime
Imports bdParlamento
Imports System.Data.Common
Imports System.Data.Objects

Partial Public Class Informes
    ''' <summary>
    ''' For each SITUACIONACTUALIRPF with the "SITFAM.2" family situation, copies NIFCONYUGE onto
    ''' the latest 2017 HISTORICOIRPF row of the first linked person. People without a 2017 row are
    ''' skipped. Everything is saved once, after the loop.
    ''' </summary>
    Public Shared Sub PonNifConyugeHistoricoIrpf()
        Dim llngidsituacionfamiliar As Integer
        Dim ldcn As parlamentoEntities = Utilidades.NuevaConexion(dcn.BasesDatos(0))
        llngidsituacionfamiliar = ldcn.ENUMERACIONES.First(Function(x) x.CODIGO = "SITFAM.2").IDENUMERACION
        Dim lSituacionacutalirpf = ldcn.SITUACIONACTUALIRPF.Where(Function(x) x.IDSITUACIONFAMILIAR = llngidsituacionfamiliar).ToList
        For Each lsituacionactualirpf In lSituacionacutalirpf
            If lsituacionactualirpf.PERSONAS.First.HISTORICOIRPF.Any(Function(x) x.ANNO = 2017) Then
                ' Ordering by FECHACALCULO and taking Last selects the most recent calculation for
                ' that year.
                Dim lHistoricoInforme = lsituacionactualirpf.PERSONAS.First.HISTORICOIRPF.Where(Function(x) x.ANNO = 2017).OrderBy(Function(x) x.FECHACALCULO).Last
                lHistoricoInforme.NIFCONYUGE = lsituacionactualirpf.NIFCONYUGE
            End If
        Next
        ldcn.SaveChanges()
    End Sub


    ''' <summary>
    ''' Returns {years, months, days} measured from ldtfecha2 to ldtfecha1. The function first
    ''' subtracts field by field, then borrows month lengths into the days and twelve months into
    ''' the years. Its declared return type is Object.
    ''' </summary>
    Public Shared Function Calculatiempo(ByVal ldtfecha1 As Date, ByVal ldtfecha2 As Date)

        Dim Meses, Dias As Integer
        ' A steps back one month per borrow, starting at the month before ldtfecha1, so each
        ' borrow uses the next earlier month's length.
        Dim A As Date = DateAdd("M", -1, ldtfecha1)
        Dim Anos As Integer = DatePart("yyyy", ldtfecha1) - DatePart("yyyy", ldtfecha2)
        Meses = DatePart("m", ldtfecha1) - DatePart("m", ldtfecha2)
        Dias = DatePart("d", ldtfecha1) - DatePart("d", ldtfecha2)
        ' Example: day 5 minus day 20 gives Dias = -15. If the month before ldtfecha1 has 28 days,
        ' one pass makes Dias 13 and reduces Meses by one.
        Do Until Dias >= 0
            If Meses = 0 Then
                ' DateSerial with day 0 gives the last day of the previous month, so this adds the
                ' length of the month before ldtfecha1's month.
                Dias = Dias + Day(DateSerial(Year(ldtfecha1), Month(ldtfecha1), 0))
            Else
                ' Day 0 of the month after A gives A's last day, which is the number of days in
                ' A's month.
                Dias = Dias + Day(DateSerial(Year(A), Month(A) + 1, 0))
            End If
            Meses = Meses - 1
            A = DateAdd("M", -1, A)
        Loop
        ' Example: month 2 minus month 11 gives -9, which becomes 3 months and one year fewer.
        If Meses < 0 Then
            Meses = Meses + 12
            Anos = Anos - 1
        End If

        Calculatiempo = {Anos, Meses, Dias}

    End Function

    ''' <summary>
    ''' Column Q gives the FECHAFIN for each person's legislature-10 PERSONASLEGISLATURAS row. The
    ''' save happens only after the loop, so any exception (for example, an NIF with no PERSONAS
    ''' match) is shown in a message box and nothing is stored.
    ''' </summary>
    Public Shared Sub PonFinLegislatura10()
        Try
            Dim lWork As New DevExpress.Spreadsheet.Workbook
            Dim dcn As parlamentoEntities = Utilidades.NuevaConexion(Comun.dcn.BasesDatos(0))
            lWork.LoadDocument("c:\tmp\solicitudes cesantias en AGYGP a 9 nov-1.xls", DevExpress.Spreadsheet.DocumentFormat.Xls)
            Dim i As Integer = 7
            Do While True

                If lWork.Worksheets.Item(0).Cells.Item("A" & i.ToString).Value.ToString <> "" Then
                    Dim lstrdni = lWork.Worksheets.Item(0).Cells.Item("A" & i.ToString).Value.ToString
                    Dim ldtfechafinlegislatura = lWork.Worksheets.Item(0).Cells.Item("q" & i.ToString).Value.DateTimeValue
                    Dim lImporte = lWork.Worksheets.Item(0).Cells.Item("F" & i.ToString).Value.NumericValue


                    Dim lPersona As PERSONAS = dcn.PERSONAS.First(Function(x) x.NIF = lstrdni)
                    ' Only this exact end date also sets FECHABAJADIETAS to the fixed month-end
                    ' date and IMPORTEULTIMANOMINA to the column F amount.
                    If ldtfechafinlegislatura = #10/09/2018# Then
                        lPersona.FECHABAJADIETAS = #10/31/2018#
                        lPersona.IMPORTEULTIMANOMINA = lImporte
                    End If
                    Dim lPersonaLegislatura As PERSONASLEGISLATURAS = lPersona.PERSONASLEGISLATURAS.First(Function(x) x.LEGISLATURAS.NUMERO = 10)
                    lPersonaLegislatura.FECHAFIN = ldtfechafinlegislatura
                End If

                i += 1
                If i > 116 Then

                    Exit Do
                End If
            Loop
            dcn.SaveChanges()
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)

        End Try
    End Sub

    ''' <summary>
    ''' Sets each listed person to the "TIPPER.DIPASIG" type, clears FECHABAJA and IDCAUSADEBAJA,
    ''' and adds a PUESTOSTRABAJO copied from the "ASIGNACION TEMPORAL" type. The post's pay concept
    ''' copies that type's first concept and replaces only IMPORTE.
    ''' </summary>
    Public Shared Sub CreaDiputadoAsig()
        Try
            Dim lWork As New DevExpress.Spreadsheet.Workbook
            Dim dcn As parlamentoEntities = Utilidades.NuevaConexion(Comun.dcn.BasesDatos(0))
            lWork.LoadDocument("c:\tmp\solicitudes cesantias tramitadas a 14 nov (acuerdo1)mlopez.xls", DevExpress.Spreadsheet.DocumentFormat.Xls)
            Dim lTipoPuesto = dcn.TIPOSPUESTOSTRABAJO.First(Function(x) x.DESCRIPCION = "ASIGNACION TEMPORAL")
            ' If the type has no concepts, First throws before any row is read.
            Dim lConceptoPuestoTrabajo = lTipoPuesto.CONCEPTOSTIPOSPUESTOSTRABAJO.First
            Dim lIdtipo As Integer = dcn.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.DIPASIG").IDENUMERACION
            Dim lidcausadeBaja As Integer = dcn.ENUMERACIONES.First(Function(x) x.CODIGO = "CAUBAJ.NOR").IDENUMERACION

            Dim i As Integer = 7
            Do While True

                If lWork.Worksheets.Item(0).Cells.Item("A" & i.ToString).Value.ToString <> "" Then
                    Dim lstrdni = lWork.Worksheets.Item(0).Cells.Item("A" & i.ToString).Value.ToString
                    Dim lFechafinasignacion As Date = #11/01/2018#
                    Dim lMesesreduccion = lWork.Worksheets.Item(0).Cells.Item("K" & i.ToString).Value.NumericValue
                    Dim lDiasreduccion = lWork.Worksheets.Item(0).Cells.Item("L" & i.ToString).Value.NumericValue

                    ' The end date is the fixed start plus the months in column K and the days in
                    ' column L, minus one day. Example: K = 2 and L = 10 give the start plus two
                    ' months and nine days.
                    lFechafinasignacion = lFechafinasignacion.AddMonths(lMesesreduccion).AddDays(lDiasreduccion - 1)
                    Dim lImporte = lWork.Worksheets.Item(0).Cells.Item("F" & i.ToString).Value.NumericValue


                    Dim lPersona As PERSONAS = dcn.PERSONAS.First(Function(x) x.NIF = lstrdni)
                    lPersona.IDTIPO = lIdtipo
                    lPersona.FECHABAJA = Nothing
                    lPersona.IDCAUSADEBAJA = Nothing
                    Dim lpuestoTrabajo As New PUESTOSTRABAJO
                    lpuestoTrabajo.FECHAINICIO = #11/01/2018#
                    lpuestoTrabajo.FECHAFIN = lFechafinasignacion
                    lpuestoTrabajo.IDTIPOPUESTOTRABAJO = lTipoPuesto.IDTIPOPUESTO
                    lpuestoTrabajo.IDTIPO = lTipoPuesto.IDTIPOPERSONA
                    lpuestoTrabajo.IDOCUPACION = lTipoPuesto.IDOCUPACION
                    lpuestoTrabajo.IDGRUPOFUNCIONARIO = lTipoPuesto.IDGRUPOFUNCIONARIO
                    lpuestoTrabajo.GRUPOTARIFA = lTipoPuesto.GRUPOTARIFA
                    lpuestoTrabajo.NIVEL = lTipoPuesto.NIVEL
                    lpuestoTrabajo.EPIGRAFE = lTipoPuesto.EPIGRAFE
                    Dim lconcepto As New CONCEPTOSPUESTOSDETRABAJO
                    lconcepto.IDCONCEPTOGENERAL = lConceptoPuestoTrabajo.IDCONCEPTOGENERAL
                    lconcepto.APLICACIONPRESUPUESTARIA = lConceptoPuestoTrabajo.APLICACIONPRESUPUESTARIA
                    lconcepto.COTIZAIRPF = lConceptoPuestoTrabajo.COTIZAIRPF
                    lconcepto.COTIZASEGURIDADSOCIAL = lConceptoPuestoTrabajo.COTIZASEGURIDADSOCIAL
                    lconcepto.DESCRIPCION = lConceptoPuestoTrabajo.DESCRIPCION
                    lconcepto.IMPORTE = lImporte
                    lconcepto.NOMBRE = lConceptoPuestoTrabajo.NOMBRE
                    lconcepto.EXTRA = lConceptoPuestoTrabajo.EXTRA
                    lconcepto.DEDUCCIONES = lConceptoPuestoTrabajo.DEDUCCIONES
                    lconcepto.RETRIBUCIONES = lConceptoPuestoTrabajo.RETRIBUCIONES
                    lconcepto.COTIZAIRPF = lConceptoPuestoTrabajo.COTIZAIRPF
                    lconcepto.COTIZASEGURIDADSOCIAL = lConceptoPuestoTrabajo.COTIZASEGURIDADSOCIAL
                    lpuestoTrabajo.CONCEPTOSPUESTOSDETRABAJO.Add(lconcepto)
                    lPersona.PUESTOSTRABAJO.Add(lpuestoTrabajo)
                    ' Each row is committed on its own, so rows saved before an exception stay
                    ' stored, and the save after the loop finds nothing pending.
                    dcn.SaveChanges()


                End If

                i += 1
                If i > 116 Then

                    Exit Do
                End If
            Loop
            dcn.SaveChanges()
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)

        End Try
    End Sub
End Class
