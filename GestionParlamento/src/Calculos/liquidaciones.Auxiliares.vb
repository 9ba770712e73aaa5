Imports System.ComponentModel
Imports bdParlamento
Imports zendaVex

Namespace Calculos
Partial Public Class liquidaciones
    Implements IVentanaProgreso

    Public Sub New()
    End Sub
    Public Sub New(idNomina As Integer, ListaPersonas As List(Of Integer), bd As norbeno.Datos.BBDD, GuardarEnBD As Boolean)
        Me.idNomina = idNomina
        Me.ListaPersonas = ListaPersonas
        bbdd = bd
        Me.GuardarEnBD = GuardarEnBD
    End Sub

    Public Function Iniciar() As Boolean Implements IVentanaProgreso.Iniciar
        VentanaProgreso = New zendaVex.VentanaProgreso
        VentanaProgreso.IVentana = Me
        VentanaProgreso.Title = "Generando liquidaciones."
        VentanaProgreso.ShowDialog()
        If VentanaProgreso.MensajeError <> "" Then
            DevExpress.Xpf.Core.DXMessageBox.Show(VentanaProgreso.MensajeError, "Atención")
        End If
        ' Returns False when the user cancelled the progress window.
        Return Not VentanaProgreso.Cancelar
    End Function

    Public Function Cancelar() As Boolean Implements IVentanaProgreso.Cancelar
        Return DevExpress.Xpf.Core.DXMessageBox.Show("¿Está seguro de querer cancelar la generación de liquidaciones?", "Atención", Windows.MessageBoxButton.YesNo) = Windows.MessageBoxResult.Yes
    End Function

    Public Sub IniciarTareas(Worker As BackgroundWorker) Implements IVentanaProgreso.IniciarTareas
        Try
            ResultadoCalculo = GenerarLiquidaciones(Worker, idNomina, ListaPersonas, bbdd, GuardarEnBD)
        Catch ex As Exception
            ' A cancellation is not stored as an error.
            If ex.Message <> "PROCESO_CANCELADO" Then
                Me.ex = ex
            End If
        End Try
    End Sub

#Region "Funciones auxiliares de las liquidaciones"

    ''' <summary>Serial day number of a date (days since 30/12/1899): (FFAD - 1) Mod 7 + 1 is then
    ''' the weekday counted from Sunday = 1, as the weekly grid of GenerarLiquidaciones reads it.</summary>
    Private Shared Function FFAD(Fecha As Date) As Integer
        Return CInt(Fecha.Date.ToOADate)
    End Function

    ''' <summary>Date of a serial day number (inverse of FFAD).</summary>
    Private Shared Function FDAF(Dia As Integer) As Date
        Return Date.FromOADate(Dia)
    End Function

    ''' <summary>Sundays from Inicio to Fin, both included: the weeks of stay and maintenance paid.</summary>
    Private Shared Function CantidadDomingos(Inicio As Date, Fin As Date) As Integer
        Dim n As Integer = 0
        For d As Integer = FFAD(Inicio) To FFAD(Fin)
            If FDAF(d).DayOfWeek = DayOfWeek.Sunday Then n += 1
        Next
        Return n
    End Function

    ''' <summary>A settlement line: the payroll's line builder, with no job post, person type or
    ''' concept dates.</summary>
    Private Shared Function AñadeLineaNominaTrabajadorNew(ByVal nc As NOMINATRABAJADORCABECERA, ByVal per As PERSONAS, ByVal Descripcion As String, ByVal Aplicacion As String, ByVal Cantidad As Double, ByVal Importe As Double, ByVal Debe As Boolean, ByVal Cirpf As Boolean, ByVal CotSS As Boolean,
                                          ByVal idPuesto As Integer, ByVal idConceptoPuestoTrabajo As Integer, ByVal idTipoPersona As Integer, ByVal conceptogeneral As CONCEPTOSGENERALES, ByVal orden As Integer, ByVal AplicaReduccion As Boolean, ByVal PorIrpf As Double, ByVal PorRedJor As Double, ByVal PorRedTra As Double, ByVal TieneDesglose As Boolean, ByVal VieneDeIncidencia As Boolean) As NOMINATRABAJADORLINEA
        Dim nl = Nominas.AñadeLineaNominaTrabajadorNew(nc, per, Descripcion, Aplicacion, Cantidad, Importe, Debe, Cirpf, CotSS, idPuesto, idConceptoPuestoTrabajo, idTipoPersona,
                                                       conceptogeneral, orden, AplicaReduccion, PorIrpf, PorRedJor, PorRedTra, TieneDesglose, VieneDeIncidencia, Nothing, Nothing)
        nl.FECHAINICIOCONCEPTO = Nothing
        nl.FECHAFINCONCEPTO = Nothing
        Return nl
    End Function

    ''' <summary>Merges the settlement's lines of one concept, IRPF rate and budget item into one line
    ''' (the payroll's grouping); the merged lines leave the settlement.</summary>
    Private Shared Sub AgrupaNominaTrabajadorLinea(nc As NOMINATRABAJADORCABECERA, per As PERSONAS, Conceptos As List(Of CONCEPTOSGENERALES), bd As parlamentoEntities)
        bd.DetectChanges()
        Dim antes = nc.NOMINATRABAJADORLINEA.ToList
        Nominas.AgrupaNominaTrabajadorLinea(nc, per, Conceptos, bd, Nothing, Nothing, 0, 0)
        Dim entrada As System.Data.Entity.Core.Objects.ObjectStateEntry = Nothing
        For Each nl In antes
            If Not bd.ObjectStateManager.TryGetObjectStateEntry(nl, entrada) Then nc.NOMINATRABAJADORLINEA.Remove(nl)
        Next
        For Each nl In nc.NOMINATRABAJADORLINEA.Except(antes).ToList
            nl.FECHAINICIOCONCEPTO = Nothing
            nl.FECHAFINCONCEPTO = Nothing
        Next
    End Sub

    ''' <summary>Pay in kind of the settlement (full-time person).</summary>
    Private Shared Sub AñadeNominaTrabajadorPagoEspecie(ByVal nc As NOMINATRABAJADORCABECERA, ByVal per As PERSONAS, ByVal Descripcion As String, ByVal Importe As Double, ByVal CotSS As Boolean)
        Nominas.AñadeNominaTrabajadorPagoEspecie(nc, per, Descripcion, Importe, CotSS, 1)
    End Sub

    ''' <summary>
    ''' Applies the person's settlement incidences of the payroll (ESDELIQUIDACION) of the kind Tipo:
    ''' "R" earnings, "D" deductions, "T" all. Each becomes a line of its concept (quantity and amount
    ''' as the payroll's incidences) on the concept's senior-officials budget item, or the
    ''' incidence's own, and is tied to the settlement; OBSERVACIONES gives the settlement's
    ''' observations (549 characters at most).
    ''' </summary>
    Private Shared Sub LeeAplicaIncidencia(Conceptos As List(Of CONCEPTOSGENERALES), nc As NOMINATRABAJADORCABECERA, per As PERSONAS, nomina As bdParlamento.NOMINAS, Grupo As String, Tipo As String, Enumeraciones As List(Of ENUMERACIONES))
        Dim irpf As Double = If(per.SITUACIONACTUALIRPF Is Nothing, 0, CDbl(If(per.SITUACIONACTUALIRPF.TIPODERETENCIONAAPLICAR, 0)))
        For Each Incidencia In per.INCIDENCIAS.Where(Function(x) If(x.IDNOMINA = nomina.IDNOMINAS, False) AndAlso x.ESDELIQUIDACION).ToList
            Dim con As CONCEPTOSGENERALES = Conceptos.First(Function(x) If(x.IDCONCEPTOSGENERALES = Incidencia.IDCONCEPTOSGENERALES, False))
            If con.NOMBRE = "OBSERVACIONES" Then
                If Tipo.Trim = "R" Then nc.OBSERVACIONES = Left(Incidencia.TEXTO, 549)
                Continue For
            End If
            If Not (Tipo.Trim = "T" Or (Tipo.Trim = "R" And con.RETRIBUCIONES) Or (Tipo.Trim = "D" And con.DEDUCCIONES)) Then Continue For
            Dim APres As String = con.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & con.APLICACIONPRESUPUESTARIAALTOSCARGOS
            If Incidencia.APLICACIONPRESUPUESTARIA IsNot Nothing Then APres = Incidencia.APLICACIONPRESUPUESTARIA
            If APres.Trim.StartsWith(".") Then APres = APres.Trim.Substring(1)
            Dim porIrpf As Double = If(Incidencia.IRPF.HasValue And Not Incidencia.IRPFFICHA, CDbl(Incidencia.IRPF), irpf)
            AñadeLineaNominaTrabajadorNew(nc, per, (con.DESCRIPCION & " " & Incidencia.TEXTO).Trim, APres, CDbl(Incidencia.CANTIDAD), CDbl(Incidencia.IMPORTE), con.RETRIBUCIONES,
                                          con.COTIZAIRPF, Incidencia.COTIZASEGURIDADSOCIAL, 0, 0, 0, con, CInt(If(con.ORDEN, 0)), False, porIrpf, 1, 1, False, True)
            nc.INCIDENCIAS.Add(Incidencia)
        Next
    End Sub

#End Region

End Class

''' <summary>Contribution bases of a payslip's SILTRA periods by kind (CompletaPeriodosSiltra): the
''' header's BASECCACTI, BASEDYFPACTI, BASECCENF, BASEDYFPENF, BASEMATE, BASEDPNR, IMPORTEPDENF,
''' IMPORTEPDACC.</summary>
Public Class BasesRetornoSiltra
    Public BaseCCACTI As Double
    Public BaseDyFPACTI As Double
    Public BaseCCENF As Double
    Public BaseDyFENF As Double
    Public BaseMATE As Double
    Public BaseDPNR As Double
    Public ImportePDENF As Double
    Public ImportePDACC As Double
End Class
End Namespace
