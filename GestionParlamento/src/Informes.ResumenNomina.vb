' Builds the payroll or liquidation summary report for one nómina and opens it through the report
' display routines of the Informes partial class. When asked, it also builds a comparison with the
' previous month's nómina of the same type. Each person's nómina header and lines become a
' ResumenNominaCabecera holding ResumenNominaLineas concepts. Alongside,
' TotalPorAplicacionPresupuestaria entries accumulate amounts per aplicación presupuestaria, both
' per person type and across all requested types. For the RESNOMESP template a separate branch
' builds the summary from DEVENGOS records instead. A DevExpress splash screen reports progress
' for the whole run and is closed on success or error.
Imports System.Windows
Imports bdParlamento
Imports Oracle.ManagedDataAccess.Client
Imports GestionParlamento.Comun
Imports DevExpress.Xpf.Grid 'Esto es obligatorio para que reconozca los datos de tipo GRID, en las tablas
Imports System.Data.Objects
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Editors

Partial Public Class Informes
#Region "Listados de Nomina"

    ''' <summary>
    ''' Builds the ResumenNomina objects for nómina n and opens them with template idPlantilla in
    ''' the given document group and dock controller. TiposPersona picks which person types get a
    ''' summary. esLiquidacion switches the ordering, the position text and the labels to the
    ''' liquidation form. A non-empty FicheroDestino skips the comparison prompt and is passed on
    ''' only to MuestraVariosImpresos. Errors are shown in a message box and rethrown wrapped in a
    ''' new Exception.
    ''' </summary>
    Friend Shared Sub ResumenNomina(ByVal bd As parlamentoEntities, ByVal n As NOMINAS, ByVal idPlantilla As Integer, ByVal TiposPersona() As Integer, ByVal GrupoDocumentos As DevExpress.Xpf.Docking.DocumentGroup, ByVal dc As DevExpress.Xpf.Docking.DockController, ByVal esLiquidacion As Boolean, ByVal FicheroDestino As String)
        ' Descr only feeds the comparison prompt, so the normal question reads "¿Desea generar
        ' comparación con nómina anterior?".
        Dim Descr As String = If(esLiquidacion, "liquidación", "nómina")
        ' First throws InvalidOperationException if no PLANTILLAS row has this id. That happens
        ' before the Try, so the failure escapes without the error box or a splash screen.
        Dim CodPlantilla As String = bd.PLANTILLAS.First(Function(x) x.IDPLANTILLA = idPlantilla).CODIGO
        ' Starts False. It becomes True when a destination file is given or the user answers Yes.
        ' It is reset to False whenever no comparison can actually be built, and that reset is
        ' what routes the report to the single-template path further down.
        Dim ComparacionProcesada As Boolean
        If FicheroDestino <> "" Then
            ComparacionProcesada = True
        Else
            ' The RESNOMESP template is never asked, and its branch below makes no use of
            ' ComparacionProcesada.
            If CodPlantilla <> "RESNOMESP" Then ComparacionProcesada = DevExpress.Xpf.Core.DXMessageBox.Show("¿Desea generar comparación con " + Descr + " anterior?", "Comparación", MessageBoxButton.YesNo) = MessageBoxResult.Yes
        End If
        ' An incidence nómina (TIPONOMINA description, trimmed, equal to INCIDENCIA) never gets a
        ' comparison, even when a destination file forced it on above.
        If n.TIPONOMINA.DESCRIPCION.Trim = "INCIDENCIA" Then ComparacionProcesada = False
        ' The splash is opened only when none is active, so an already running one is reused and
        ' relabelled. Finally closes whichever one is active when the method ends.
        If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Show(Of zendaVex.SplashScreenJalberen)()
        DevExpress.Xpf.Core.DXSplashScreen.SetState("Generando Resumen de Nómina ...")
        Try
            ' RTotales is the report data source. It holds one ResumenNomina per person type that
            ' has headers, plus a combined one when several types were requested. In the RESNOMESP
            ' branch it holds the single special summary instead.
            Dim RTotales As New List(Of ResumenNomina)
            Dim ClasesAux As List(Of TIPOSPUESTOSTRABAJO) = bd.TIPOSPUESTOSTRABAJO.ToList

            'Totales
            Dim RTotal As New ResumenNomina
            ' RTotal, created above, collects totals across all person types and is added to the
            ' report only when TiposPersona has more than one element. RR, created per type inside
            ' the loop, holds that type's rows and totals.
            If CodPlantilla <> "RESNOMESP" Then
                For Each Tp In TiposPersona
                    ' A type with no headers in this nómina produces no summary at all. For
                    ' example, two requested types where only the second has headers give one
                    ' per-type summary plus the combined one.
                    Dim Num As Integer = n.NOMINATRABAJADORCABECERA.Where(Function(cab) cab.PERSONALTIPOPERSONA = Tp).Count
                    If Num <> 0 Then
                        Dim RR As New ResumenNomina
                        ' The type label comes from the ENUMERACIONES row whose id equals the type
                        ' value; First throws if that row is missing.
                        Dim Desc As String = bd.ENUMERACIONES.First(Function(x) x.IDENUMERACION = Tp).DESCRIPCION

                        RR.Descripcion = n.DESCRIPCION + " " + Desc
                        ' In a liquidation the label ignores the type description and always reads
                        ' as the nómina description followed by " DIPUTADOS".
                        If esLiquidacion Then RR.Descripcion = n.DESCRIPCION + " DIPUTADOS"
                        RR.Mostrar = True
                        RR.MasdeUnResumen = False
                        ' With several types, each per-type summary stays in the data but is
                        ' flagged Mostrar False. The combined summary added after the loop is the
                        ' one flagged Mostrar True and MasdeUnResumen True.
                        If TiposPersona.Count > 1 Then RR.Mostrar = False

                        ' Normal order sorts by the last PUESTOSTRABAJO entry's NIVEL descending,
                        ' then its IDTIPOPUESTOTRABAJO, then surname and first name. Last throws
                        ' on a person with no positions. The query is lazy and is replaced below
                        ' for liquidations before it is enumerated, so only one ordering runs.
                        Dim CabOrd = n.NOMINATRABAJADORCABECERA.Where((Function(cab) cab.PERSONALTIPOPERSONA = Tp)).OrderByDescending(Function(NomOrd) NomOrd.PERSONAS.PUESTOSTRABAJO.Last.NIVEL).ThenBy(Function(NomOrd) NomOrd.PERSONAS.PUESTOSTRABAJO.Last.IDTIPOPUESTOTRABAJO).ThenBy(Function(NomOrd) NomOrd.PERSONAS.APELLIDOS).ThenBy(Function(NomOrd) NomOrd.PERSONAS.NOMBRE)
                        If esLiquidacion Then
                            ' Liquidations list people by surname and then first name only.
                            CabOrd = n.NOMINATRABAJADORCABECERA.Where((Function(cab) cab.PERSONALTIPOPERSONA = Tp)).OrderBy(Function(NomOrd) NomOrd.PERSONAS.APELLIDOS).ThenBy(Function(NomOrd) NomOrd.PERSONAS.NOMBRE)
                        End If
                        ' Each header becomes one ResumenNominaCabecera, and its lines feed both
                        ' this type's RR.Totales and the cross-type RTotal.Totales.
                        For Each C In CabOrd
                            Dim R As New ResumenNominaCabecera
                            Dim PartPol = C.PERSONAS.NOMBREPARTIDOPOLITICOACTUAL
                            With R
                                .NiF = C.PERSONAS.NIF
                                ' Written as APELLIDOS, a comma and NOMBRE, with no space after
                                ' the comma.
                                .Nombre = C.PERSONAS.APELLIDOS + "," + C.PERSONAS.NOMBRE
                                If Not esLiquidacion Then
                                    Dim tipoPuesto? As Integer = C.PERSONAS.PUESTOSTRABAJO.Last.IDTIPOPUESTOTRABAJO
                                    ' Position text is the current position name, three tab
                                    ' characters and "Nivel:" with that position's level. The next
                                    ' two lines may replace it.
                                    .Puesto = C.PERSONAS.PUESTODETRABAJOACTUAL + Microsoft.VisualBasic.vbTab + Microsoft.VisualBasic.vbTab + Microsoft.VisualBasic.vbTab + "Nivel:" + C.PERSONAS.NIVELPUESTODETRABAJOACTUAL
                                    ' When the person's own NIVEL is higher than the level of
                                    ' their current position, the person's level is shown instead.
                                    If C.PERSONAS.NIVEL > C.PERSONAS.NIVELPUESTODETRABAJOACTUAL Then .Puesto = C.PERSONAS.PUESTODETRABAJOACTUAL + Microsoft.VisualBasic.vbTab + Microsoft.VisualBasic.vbTab + Microsoft.VisualBasic.vbTab + "Nivel:" + C.PERSONAS.NIVEL
                                    ' Staff whose TIPOPERSONAL code is TIPPER.ALTOCARGO get only
                                    ' the position name with no level, which overrides both lines
                                    ' above.
                                    If C.PERSONAS.TIPOPERSONAL.CODIGO = "TIPPER.ALTOCARGO" Then .Puesto = C.PERSONAS.PUESTODETRABAJOACTUAL
                                    .Total = C.TOTALDEVENGADO

                                    Dim Trienios As String = ""
                                    ' The TRIENIOS text is written only when the combined count
                                    ' over all administration and parliament groups is non-zero;
                                    ' otherwise .Trienios keeps its previous value.
                                    If (C.PERSONAS.TRIENIOSADMINISTRACIONA1 + C.PERSONAS.TRIENIOSADMINISTRACIONA2 + C.PERSONAS.TRIENIOSADMINISTRACIONB + C.PERSONAS.TRIENIOSADMINISTRACIONC1 + C.PERSONAS.TRIENIOSADMINISTRACIONC2 + C.PERSONAS.TRIENIOSADMINISTRACIONE + C.PERSONAS.TRIENIOSPARLAMENTOA1 + C.PERSONAS.TRIENIOSPARLAMENTOA2 + C.PERSONAS.TRIENIOSPARLAMENTOB + C.PERSONAS.TRIENIOSPARLAMENTOC1 + C.PERSONAS.TRIENIOSPARLAMENTOC2 + C.PERSONAS.TRIENIOSPARLAMENTOC2 + C.PERSONAS.TRIENIOSPARLAMENTOE) <> 0 Then
                                        ' Each group shows administration plus parliament triennia
                                        ' together and is skipped when that sum is zero. For
                                        ' example, A1 administration 2 and parliament 1, with
                                        ' every other group 0, gives "TRIENIOS:  A1:3 ".
                                        If (C.PERSONAS.TRIENIOSADMINISTRACIONA1 + C.PERSONAS.TRIENIOSPARLAMENTOA1) <> 0 Then Trienios = Trienios + " A1:" + (C.PERSONAS.TRIENIOSADMINISTRACIONA1 + C.PERSONAS.TRIENIOSPARLAMENTOA1).ToString + " "
                                        If (C.PERSONAS.TRIENIOSADMINISTRACIONA2 + C.PERSONAS.TRIENIOSPARLAMENTOA2) <> 0 Then Trienios = Trienios + " A2:" + (C.PERSONAS.TRIENIOSADMINISTRACIONA2 + C.PERSONAS.TRIENIOSPARLAMENTOA2).ToString + " "
                                        If (C.PERSONAS.TRIENIOSADMINISTRACIONB + C.PERSONAS.TRIENIOSPARLAMENTOB) <> 0 Then Trienios = Trienios + " B:" + (C.PERSONAS.TRIENIOSADMINISTRACIONB + C.PERSONAS.TRIENIOSPARLAMENTOB).ToString + " "
                                        If (C.PERSONAS.TRIENIOSADMINISTRACIONC1 + C.PERSONAS.TRIENIOSPARLAMENTOC1) <> 0 Then Trienios = Trienios + " C1:" + (C.PERSONAS.TRIENIOSADMINISTRACIONC1 + C.PERSONAS.TRIENIOSPARLAMENTOC1).ToString + " "
                                        If (C.PERSONAS.TRIENIOSADMINISTRACIONC2 + C.PERSONAS.TRIENIOSPARLAMENTOC2) <> 0 Then Trienios = Trienios + " C2:" + (C.PERSONAS.TRIENIOSADMINISTRACIONC2 + C.PERSONAS.TRIENIOSPARLAMENTOC2).ToString + " "
                                        If (C.PERSONAS.TRIENIOSADMINISTRACIONE + C.PERSONAS.TRIENIOSPARLAMENTOE) <> 0 Then Trienios = Trienios + " E:" + (C.PERSONAS.TRIENIOSADMINISTRACIONE + C.PERSONAS.TRIENIOSPARLAMENTOE).ToString + " "
                                        .Trienios = "TRIENIOS: " + Trienios
                                    End If
                                    ' Quinquennia and sexennia are appended whether or not
                                    ' triennia were written.
                                    If C.PERSONAS.QUINQUENIO Then .Trienios = .Trienios + " QUINQUENIOS: " + CStr(C.PERSONAS.NUMEROQUINQUENIO)
                                    If C.PERSONAS.SEXENIOS Then .Trienios = .Trienios + " SEXENIOS: " + CStr(C.PERSONAS.NUMEROSEXENIO)
                                    ' NumIrpf marks whether a rate has been written yet, so the
                                    ' first rate replaces .PorIrpf and later rates are appended.
                                    Dim NumIrpf As Integer = 0
                                    ' Lines with a non-zero PORCENTAJEIRPF are grouped by that
                                    ' rate and visited in ascending order, so each distinct rate
                                    ' appears once. Lines whose rates print as 15, 15 and 18 give
                                    ' "15%18%", with no separator between rates.
                                    For Each Lin In C.NOMINATRABAJADORLINEA.Where(Function(x) x.PORCENTAJEIRPF <> 0).OrderBy(Function(l) l.PORCENTAJEIRPF).GroupBy(Function(l) l.PORCENTAJEIRPF, Function(pi, a) New With {.pi = pi, .lineasagrupadas = a, .Count = a.Count}).OrderBy(Function(a) a.pi)
                                        If NumIrpf = 0 Then
                                            .PorIrpf = Lin.lineasagrupadas.First.PORCENTAJEIRPF.ToString + "%"
                                            NumIrpf = 1
                                        Else
                                            .PorIrpf = .PorIrpf + Lin.lineasagrupadas.First.PORCENTAJEIRPF.ToString + "%"
                                        End If
                                    Next
                                    .ImpIrpf = C.TOTALIRPF
                                Else
                                    ' Liquidation rows reuse Puesto for the current party name and
                                    ' Trienios for the session count.
                                    .Puesto = C.PERSONAS.NOMBREPARTIDOPOLITICOACTUAL
                                    ' The deputy count comes from the party of the person's last
                                    ' PERSONASLEGISLATURAS entry. It is left unset when that party
                                    ' has no value, and Last throws if the person has no
                                    ' legislature entries.
                                    If C.PERSONAS.PERSONASLEGISLATURAS.Last.PARTIDOSPOLITICOS.NUMERODIPUTADOS.HasValue Then .NumeroDiputados = C.PERSONAS.PERSONASLEGISLATURAS.Last.PARTIDOSPOLITICOS.NUMERODIPUTADOS.Value
                                    .PerteneceAMesa = C.PERSONAS.PERTENECEAMESA
                                    .Trienios = "SESIONES: " + C.SESIONES
                                    If .PerteneceAMesa Then .Puesto = .Puesto + " : Miembro de la Mesa"
                                End If
                                .OtrasDeducciones = C.OTRASDEDUCCIONES
                                .TotalDeducciones = C.TOTALDEDUCCIONES
                                .TotalLiquido = C.TOTALLIQUIDO
                                ' Ok and MutDesc record the first non-"." line with a non-zero
                                ' IMPORTE, in ORDEN order. That line's concept carries the mutual
                                ' description. Its aplicación is where this person's other
                                ' deductions, total deductions and net pay are added after the
                                ' loop.
                                Dim Ok As Integer = 0
                                Dim MutDesc As String = ""
                                ' Only lines with a non-zero IMPORTE are visited, in ORDEN order.
                                ' A line whose trimmed APLICACIONPRESUPUESTARIA is "." is skipped
                                ' entirely and adds neither a concept nor totals.
                                For Each Lin In C.NOMINATRABAJADORLINEA.Where(Function(x) x.IMPORTE <> 0).OrderBy(Function(li) li.ORDEN)
                                    If Lin.APLICACIONPRESUPUESTARIA.Trim <> "." Then
                                        Dim T As New ResumenNominaLineas
                                        Dim Descp As String = "NO EXISTE DESCRIPCION APLICACION"
                                        Dim ParteApl As String
                                        ParteApl = Lin.APLICACIONPRESUPUESTARIA
                                        ' A twelve-character aplicación is looked up by its last
                                        ' six characters, and any other length is looked up whole.
                                        ' For example, "ABCDEFGHIJKL" is searched as code
                                        ' "DESCPAPLPRES.GHIJKL".
                                        If Lin.APLICACIONPRESUPUESTARIA.Length = 12 Then ParteApl = Lin.APLICACIONPRESUPUESTARIA.Substring(6, 6)
                                        ' The description comes from VALORALFABETICOLARGO of the
                                        ' matching ENUMERACIONES row; otherwise it stays "NO
                                        ' EXISTE DESCRIPCION APLICACION". It is used only when a
                                        ' totals entry is created, so the first line that creates
                                        ' an aplicación's entry names it.
                                        If bd.ENUMERACIONES.Any(Function(x) x.CODIGO = "DESCPAPLPRES." + ParteApl) Then
                                            Descp = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "DESCPAPLPRES." + ParteApl).VALORALFABETICOLARGO
                                        End If
                                        ' A non-zero TOTALRETRIBUCIONES makes the line a
                                        ' retribution, shown in Importe and summed into Integros.
                                        ' Otherwise the line is a deduction, shown in
                                        ' ImporteDeduccion and summed into IntegrosDeducciones.
                                        If Lin.TOTALRETRIBUCIONES <> 0 Then
                                            T.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA
                                            T.NombreConcepto = Lin.DESCRIPCIONCONCEPTO
                                            T.Importe = CDouble(Lin.TOTALRETRIBUCIONES)
                                            If Ok = 0 Then
                                                ' The mutual description is fetched only when the
                                                ' person has IDMUTUA, and First throws if that id
                                                ' has no ENUMERACIONES row.
                                                If C.PERSONAS.IDMUTUA IsNot Nothing Then T.Mutua = bd.ENUMERACIONES.First(Function(x) x.IDENUMERACION = C.PERSONAS.IDMUTUA).DESCRIPCION
                                                Ok = 1
                                                MutDesc = Lin.APLICACIONPRESUPUESTARIA
                                            End If
                                            ' Retribution concepts are added to the person's row
                                            ' whether the amount is positive or negative.
                                            R.Conceptos.Add(T)
                                            ' Positive and negative retributions run through
                                            ' parallel blocks. Both add TOTALRETRIBUCIONES to
                                            ' Integros for the aplicación, first in this type's
                                            ' RR.Totales and then in the cross-type
                                            ' RTotal.Totales.
                                            If Lin.TOTALRETRIBUCIONES > 0 Then
                                                Dim RTA1 As TotalPorAplicacionPresupuestaria
                                                ' Find-or-create by aplicación: an existing entry is
                                                ' incremented, otherwise a new entry starts at this
                                                ' line's amount. Each aplicación therefore appears
                                                ' at most once per totals list.
                                                If RR.Totales.Any(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA) Then
                                                    RTA1 = RR.Totales.First(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA)
                                                    RTA1.Integros += CDouble(Lin.TOTALRETRIBUCIONES)
                                                Else
                                                    RTA1 = New TotalPorAplicacionPresupuestaria
                                                    With RTA1
                                                        .AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA
                                                        .Nombre = Descp
                                                        .Integros = CDouble(Lin.TOTALRETRIBUCIONES)
                                                    End With
                                                    RR.Totales.Add(RTA1)
                                                End If
                                                Dim RTAT1 As TotalPorAplicacionPresupuestaria
                                                If RTotal.Totales.Any(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA) Then
                                                    RTAT1 = RTotal.Totales.First(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA)
                                                    RTAT1.Integros += CDouble(Lin.TOTALRETRIBUCIONES)
                                                Else
                                                    RTAT1 = New TotalPorAplicacionPresupuestaria
                                                    With RTAT1
                                                        .AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA
                                                        .Nombre = Descp
                                                        .Integros = CDouble(Lin.TOTALRETRIBUCIONES)
                                                    End With
                                                    RTotal.Totales.Add(RTAT1)
                                                End If
                                                ' For a line with a breakdown, DeduccionesACuenta
                                                ' sums the breakdown rows with negative
                                                ' TOTALRETRIBUCIONES. The Any check guarantees at
                                                ' least one such row, so the sum is below zero
                                                ' whenever this block runs.
                                                If Lin.TIENEDESGLOSE Then
                                                    If Lin.NOMINATRABAJADORLINEADESGLOSE.Any(Function(x) x.TOTALRETRIBUCIONES < 0) Then
                                                        Dim DeduccionesACuenta As Double = Lin.NOMINATRABAJADORLINEADESGLOSE.Where(Function(x) x.TOTALRETRIBUCIONES < 0).Sum(Function(x) x.TOTALRETRIBUCIONES)
                                                        If RR.Totales.Any(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA) Then
                                                            Dim RTA As TotalPorAplicacionPresupuestaria
                                                            RTA = RR.Totales.First(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA)
                                                            RTA.Integros += DeduccionesACuenta
                                                            RTA1.Integros -= DeduccionesACuenta
                                                        Else
                                                            Dim RTA As TotalPorAplicacionPresupuestaria
                                                            RTA = New TotalPorAplicacionPresupuestaria
                                                            With RTA
                                                                .AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA
                                                                .Nombre = Descp
                                                                .Integros = DeduccionesACuenta
                                                            End With
                                                            RR.Totales.Add(RTA)
                                                            RTA1.Integros -= DeduccionesACuenta
                                                        End If '################# Puede que haya que separar las dos operaciones porque si hay un concepto de descuento a cuenta con ambas operaciones positivas y negativas te cancelaria
                                                        If RTotal.Totales.Any(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA) Then
                                                            Dim RTA As TotalPorAplicacionPresupuestaria
                                                            RTA = RTotal.Totales.First(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA)
                                                            RTA.Integros += DeduccionesACuenta
                                                            RTAT1.Integros -= DeduccionesACuenta
                                                        Else
                                                            Dim RTA As TotalPorAplicacionPresupuestaria
                                                            RTA = New TotalPorAplicacionPresupuestaria
                                                            With RTA
                                                                .AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA
                                                                .Nombre = Descp
                                                                .Integros = DeduccionesACuenta
                                                            End With
                                                            RTotal.Totales.Add(RTA)
                                                            RTAT1.Integros -= DeduccionesACuenta
                                                        End If '################# Puede que haya que separar las dos operaciones porque si hay un concepto de descuento a cuenta con ambas operaciones positivas y negativas te cancelaria
                                                    End If
                                                End If
                                            Else
                                                ' Negative retributions are accumulated the same
                                                ' way. For example, a line of -50 lowers its
                                                ' aplicación's Integros by 50 in both RR.Totales and
                                                ' RTotal.Totales.
                                                Dim RTA2 As TotalPorAplicacionPresupuestaria
                                                If RR.Totales.Any(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA) Then
                                                    RTA2 = RR.Totales.First(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA)
                                                    RTA2.Integros += CDouble(Lin.TOTALRETRIBUCIONES)
                                                Else
                                                    RTA2 = New TotalPorAplicacionPresupuestaria
                                                    With RTA2
                                                        .AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA
                                                        .Nombre = Descp
                                                        .Integros = CDouble(Lin.TOTALRETRIBUCIONES)
                                                    End With
                                                    RR.Totales.Add(RTA2)
                                                End If
                                                Dim RTAT2 As TotalPorAplicacionPresupuestaria
                                                If RTotal.Totales.Any(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA) Then
                                                    RTAT2 = RTotal.Totales.First(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA)
                                                    RTAT2.Integros += CDouble(Lin.TOTALRETRIBUCIONES)
                                                Else
                                                    RTAT2 = New TotalPorAplicacionPresupuestaria
                                                    With RTAT2
                                                        .AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA
                                                        .Nombre = Descp
                                                        .Integros = CDouble(Lin.TOTALRETRIBUCIONES)
                                                    End With
                                                    RTotal.Totales.Add(RTAT2)
                                                End If
                                                If Lin.TIENEDESGLOSE Then
                                                    If Lin.NOMINATRABAJADORLINEADESGLOSE.Any(Function(x) x.TOTALRETRIBUCIONES < 0) Then
                                                        Dim DeduccionesACuenta As Double = Lin.NOMINATRABAJADORLINEADESGLOSE.Where(Function(x) x.TOTALRETRIBUCIONES < 0).Sum(Function(x) x.TOTALRETRIBUCIONES)
                                                        If RR.Totales.Any(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA) Then
                                                            Dim RTA As TotalPorAplicacionPresupuestaria
                                                            RTA = RR.Totales.First(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA)
                                                            RTA.Integros += DeduccionesACuenta
                                                            RTA2.Integros -= DeduccionesACuenta
                                                        Else
                                                            Dim RTA As TotalPorAplicacionPresupuestaria
                                                            RTA = New TotalPorAplicacionPresupuestaria
                                                            With RTA
                                                                .AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA
                                                                .Nombre = Descp
                                                                .Integros = DeduccionesACuenta
                                                            End With
                                                            RR.Totales.Add(RTA)
                                                            RTA2.Integros -= DeduccionesACuenta
                                                        End If '################# Puede que haya que separar las dos operaciones porque si hay un concepto de descuento a cuenta con ambas operaciones positivas y negativas te cancelaria
                                                        If RTotal.Totales.Any(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA) Then
                                                            Dim RTA As TotalPorAplicacionPresupuestaria
                                                            RTA = RTotal.Totales.First(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA)
                                                            RTA.Integros += DeduccionesACuenta
                                                            RTAT2.Integros -= DeduccionesACuenta
                                                        Else
                                                            Dim RTA As TotalPorAplicacionPresupuestaria
                                                            RTA = New TotalPorAplicacionPresupuestaria
                                                            With RTA
                                                                .AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA
                                                                .Nombre = Descp
                                                                .Integros = DeduccionesACuenta
                                                            End With
                                                            RTotal.Totales.Add(RTA)
                                                            RTAT2.Integros -= DeduccionesACuenta
                                                        End If '################# Puede que haya que separar las dos operaciones porque si hay un concepto de descuento a cuenta con ambas operaciones positivas y negativas te cancelaria
                                                    End If
                                                End If
                                            End If
                                        Else
                                            ' A deduction line can also be the first qualifying
                                            ' line. In that case the mutual description lands on
                                            ' this deduction concept and MutDesc takes its
                                            ' aplicación.
                                            If Ok = 0 Then
                                                If C.PERSONAS.IDMUTUA IsNot Nothing Then T.Mutua = bd.ENUMERACIONES.First(Function(x) x.IDENUMERACION = C.PERSONAS.IDMUTUA).DESCRIPCION
                                                Ok = 1
                                                MutDesc = Lin.APLICACIONPRESUPUESTARIA
                                            End If
                                            T.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA
                                            T.NombreConcepto = Lin.DESCRIPCIONCONCEPTO
                                            ' Contribution concepts (containing COTIZACION but not
                                            ' SOLIDARIDAD) and any concept containing EQUIDAD get
                                            ' the line's IMPORTE appended. If IMPORTE prints as
                                            ' 2000, the name ends in " BASE (2000)".
                                            If (T.NombreConcepto.Contains("COTIZACION") AndAlso Not T.NombreConcepto.Contains("SOLIDARIDAD")) OrElse T.NombreConcepto.Contains("EQUIDAD") Then T.NombreConcepto = Trim(T.NombreConcepto) + " BASE (" + Lin.IMPORTE.ToString + ")"
                                            ' Solidarity concepts list up to three bands from the
                                            ' header's 497, 498 and 499 sums. A band is added only
                                            ' when the worker's share is positive, written as base
                                            ' x percentage = share. Base and share are rounded to
                                            ' two decimals away from zero, so 1234.565 prints as
                                            ' 1234.57.
                                            If T.NombreConcepto.Contains("SOLIDARIDAD") Then
                                                If C.SUMACONCEPTO497IMPORTETRABAJADOR > 0 Then T.NombreConcepto = Trim(T.NombreConcepto) + " BASE 1er Tramo " + Math.Round(C.SUMACONCEPTO497IMPORTE, 2, MidpointRounding.AwayFromZero).ToString + " x " + C.CONCEPTO497PORCENTAJETRABAJADOR.ToString + "=" + Math.Round(C.SUMACONCEPTO497IMPORTETRABAJADOR, 2, MidpointRounding.AwayFromZero).ToString
                                                If C.SUMACONCEPTO498IMPORTETRABAJADOR > 0 Then T.NombreConcepto = Trim(T.NombreConcepto) + ", BASE 2º Tramo " + Math.Round(C.SUMACONCEPTO498IMPORTE, 2, MidpointRounding.AwayFromZero).ToString + " x " + C.CONCEPTO498PORCENTAJETRABAJADOR.ToString + "=" + Math.Round(C.SUMACONCEPTO498IMPORTETRABAJADOR, 2, MidpointRounding.AwayFromZero).ToString
                                                If C.SUMACONCEPTO499IMPORTETRABAJADOR > 0 Then T.NombreConcepto = Trim(T.NombreConcepto) + ", BASE 3er Tramo " + Math.Round(C.SUMACONCEPTO499IMPORTE, 2, MidpointRounding.AwayFromZero).ToString + " x " + C.CONCEPTO499PORCENTAJETRABAJADOR.ToString + "=" + Math.Round(C.SUMACONCEPTO499IMPORTETRABAJADOR, 2, MidpointRounding.AwayFromZero).ToString
                                            End If
                                            T.ImporteDeduccion = CDouble(Lin.TOTALDEDUCCIONES)
                                            R.Conceptos.Add(T)
                                            ' Or and And do not short-circuit, so
                                            ' CONCEPTOSGENERALES.DESCRIPCION is read for every
                                            ' deduction line. Positive deductions, and zero lines
                                            ' whose general concept is exactly IRPF, take this
                                            ' block. Negative deductions and other zero deductions
                                            ' take the Else block, which also adds
                                            ' TOTALDEDUCCIONES into IntegrosDeducciones by
                                            ' aplicación.
                                            If Lin.TOTALDEDUCCIONES > 0 Or (Lin.TOTALDEDUCCIONES = 0 And Lin.CONCEPTOSGENERALES.DESCRIPCION = "IRPF") Then
                                                Dim RTA1 As TotalPorAplicacionPresupuestaria
                                                If RR.Totales.Any(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA) Then
                                                    RTA1 = RR.Totales.First(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA)
                                                    RTA1.IntegrosDeducciones += CDouble(Lin.TOTALDEDUCCIONES)
                                                Else
                                                    RTA1 = New TotalPorAplicacionPresupuestaria
                                                    With RTA1
                                                        .AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA
                                                        .Nombre = Descp
                                                        .IntegrosDeducciones += CDouble(Lin.TOTALDEDUCCIONES)
                                                    End With
                                                    RR.Totales.Add(RTA1)
                                                End If
                                                Dim RTAT1 As TotalPorAplicacionPresupuestaria
                                                If RTotal.Totales.Any(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA) Then
                                                    RTAT1 = RTotal.Totales.First(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA)
                                                    RTAT1.IntegrosDeducciones += CDouble(Lin.TOTALDEDUCCIONES)
                                                Else
                                                    RTAT1 = New TotalPorAplicacionPresupuestaria
                                                    With RTAT1
                                                        .AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA
                                                        .Nombre = Descp
                                                        .IntegrosDeducciones += CDouble(Lin.TOTALDEDUCCIONES)
                                                    End With
                                                    RTotal.Totales.Add(RTAT1)
                                                End If
                                                If Lin.TIENEDESGLOSE Then
                                                    If Lin.NOMINATRABAJADORLINEADESGLOSE.Any(Function(x) x.TOTALDEDUCCIONES < 0) Then
                                                        Dim DeduccionesACuenta As Double = Lin.NOMINATRABAJADORLINEADESGLOSE.Where(Function(x) x.TOTALDEDUCCIONES < 0).Sum(Function(x) x.TOTALDEDUCCIONES)
                                                        If RR.Totales.Any(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA) Then
                                                            Dim RTA As TotalPorAplicacionPresupuestaria
                                                            RTA = RR.Totales.First(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA)
                                                            RTA.IntegrosDeducciones += CDouble(DeduccionesACuenta)
                                                            RTA1.Integros -= CDouble(DeduccionesACuenta)
                                                        Else
                                                            Dim RTA As TotalPorAplicacionPresupuestaria
                                                            RTA = New TotalPorAplicacionPresupuestaria
                                                            With RTA
                                                                .AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA
                                                                .Nombre = Descp
                                                                .Integros = CDouble(DeduccionesACuenta)
                                                            End With
                                                            RR.Totales.Add(RTA)
                                                            RTA1.Integros -= CDouble(DeduccionesACuenta)
                                                        End If '################# Puede que haya que separar las dos operaciones porque si hay un concepto de descuento a cuenta con ambas operaciones positivas y negativas te cancelaria
                                                        If RTotal.Totales.Any(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA) Then
                                                            Dim RTA As TotalPorAplicacionPresupuestaria
                                                            RTA = RTotal.Totales.First(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA)
                                                            RTA.IntegrosDeducciones += CDouble(DeduccionesACuenta)
                                                            RTAT1.Integros -= CDouble(DeduccionesACuenta)
                                                        Else
                                                            Dim RTA As TotalPorAplicacionPresupuestaria
                                                            RTA = New TotalPorAplicacionPresupuestaria
                                                            With RTA
                                                                .AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA
                                                                .Nombre = Descp
                                                                .Integros = CDouble(DeduccionesACuenta)
                                                            End With
                                                            RTotal.Totales.Add(RTA)
                                                            RTAT1.Integros -= CDouble(DeduccionesACuenta)
                                                        End If '################# Puede que haya que separar las dos operaciones porque si hay un concepto de descuento a cuenta con ambas operaciones positivas y negativas te cancelaria
                                                    End If
                                                End If
                                            Else
                                                Dim RTA2 As TotalPorAplicacionPresupuestaria
                                                If RR.Totales.Any(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA) Then
                                                    RTA2 = RR.Totales.First(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA)
                                                    RTA2.IntegrosDeducciones += CDouble(Lin.TOTALDEDUCCIONES)
                                                Else
                                                    RTA2 = New TotalPorAplicacionPresupuestaria
                                                    With RTA2
                                                        .AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA
                                                        .Nombre = Descp
                                                        .IntegrosDeducciones += CDouble(Lin.TOTALDEDUCCIONES)
                                                    End With
                                                    RR.Totales.Add(RTA2)
                                                End If

                                                Dim RTAT2 As TotalPorAplicacionPresupuestaria
                                                If RTotal.Totales.Any(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA) Then
                                                    RTAT2 = RTotal.Totales.First(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA)
                                                    RTAT2.IntegrosDeducciones += CDouble(Lin.TOTALDEDUCCIONES)
                                                Else
                                                    RTAT2 = New TotalPorAplicacionPresupuestaria
                                                    With RTAT2
                                                        .AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA
                                                        .Nombre = Descp
                                                        .IntegrosDeducciones += CDouble(Lin.TOTALDEDUCCIONES)
                                                    End With
                                                    RTotal.Totales.Add(RTAT2)
                                                End If
                                                If Lin.TIENEDESGLOSE Then
                                                    If Lin.NOMINATRABAJADORLINEADESGLOSE.Any(Function(x) x.TOTALDEDUCCIONES < 0) Then
                                                        Dim DeduccionesACuenta As Double = Lin.NOMINATRABAJADORLINEADESGLOSE.Where(Function(x) x.TOTALDEDUCCIONES < 0).Sum(Function(x) x.TOTALDEDUCCIONES)
                                                        If RR.Totales.Any(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA) Then
                                                            Dim RTA As TotalPorAplicacionPresupuestaria
                                                            RTA = RR.Totales.First(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA)
                                                            RTA.IntegrosDeducciones += CDouble(DeduccionesACuenta)
                                                            RTA2.Integros -= CDouble(DeduccionesACuenta)
                                                        Else
                                                            Dim RTA As TotalPorAplicacionPresupuestaria
                                                            RTA = New TotalPorAplicacionPresupuestaria
                                                            With RTA
                                                                .AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA
                                                                .Nombre = Descp
                                                                .Integros = CDouble(DeduccionesACuenta)
                                                            End With
                                                            RR.Totales.Add(RTA)
                                                            RTA2.Integros -= CDouble(DeduccionesACuenta)
                                                        End If '################# Puede que haya que separar las dos operaciones porque si hay un concepto de descuento a cuenta con ambas operaciones positivas y negativas te cancelaria
                                                        If RTotal.Totales.Any(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA) Then
                                                            Dim RTA As TotalPorAplicacionPresupuestaria
                                                            RTA = RTotal.Totales.First(Function(x) x.AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA)
                                                            RTA.IntegrosDeducciones += CDouble(DeduccionesACuenta)
                                                            RTAT2.Integros -= CDouble(DeduccionesACuenta)
                                                        Else
                                                            Dim RTA As TotalPorAplicacionPresupuestaria
                                                            RTA = New TotalPorAplicacionPresupuestaria
                                                            With RTA
                                                                .AplicacionPresupuestaria = Lin.APLICACIONPRESUPUESTARIA
                                                                .Nombre = Descp
                                                                .Integros = CDouble(DeduccionesACuenta)
                                                            End With
                                                            RTotal.Totales.Add(RTA)
                                                            RTAT2.Integros -= CDouble(DeduccionesACuenta)
                                                        End If '################# Puede que haya que separar las dos operaciones porque si hay un concepto de descuento a cuenta con ambas operaciones positivas y negativas te cancelaria
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                                ' MutDesc stays empty only when the person had no qualifying line,
                                ' and then nothing is added. Otherwise its entry was created in
                                ' the loop, and the person's other deductions, total deductions
                                ' and net pay are added to it.
                                If RR.Totales.Any(Function(x) x.AplicacionPresupuestaria = MutDesc) Then
                                    Dim DedMut As TotalPorAplicacionPresupuestaria = RR.Totales.First(Function(x) x.AplicacionPresupuestaria = MutDesc)
                                    DedMut.ODeducciones += CDouble(C.OTRASDEDUCCIONES)
                                    DedMut.Deducciones += CDouble(C.TOTALDEDUCCIONES)
                                    DedMut.Liquido += CDouble(C.TOTALLIQUIDO)
                                End If
                                ' The same three amounts go into the cross-type totals, so every
                                ' amount added to RR is also added to RTotal.
                                If RTotal.Totales.Any(Function(x) x.AplicacionPresupuestaria = MutDesc) Then
                                    Dim DedMut As TotalPorAplicacionPresupuestaria = RTotal.Totales.First(Function(x) x.AplicacionPresupuestaria = MutDesc)
                                    DedMut.ODeducciones += CDouble(C.OTRASDEDUCCIONES)
                                    DedMut.Deducciones += CDouble(C.TOTALDEDUCCIONES)
                                    DedMut.Liquido += CDouble(C.TOTALLIQUIDO)
                                End If
                            End With
                            ' Concepts sort by a text key of "True" or "False" followed by the
                            ' aplicación. A retribution on X gets "FalseX" and a deduction with
                            ' ImporteDeduccion > 0 gets "TrueX", so retributions come first and
                            ' each group is ordered by aplicación text. Zero or negative
                            ' deductions sort with the retributions.
                            R.Conceptos = R.Conceptos.OrderBy(Function(x) If(x.ImporteDeduccion > 0, CStr(True).ToString, CStr(False).ToString) + x.AplicacionPresupuestaria).ToList
                            RR.Cabeceras.Add(R)
                        Next
                        ' Totals use the same key on IntegrosDeducciones, so entries with a
                        ' positive deduction sum sort after the rest.
                        RR.Totales = RR.Totales.OrderBy(Function(x) If(x.IntegrosDeducciones > 0, CStr(True).ToString, CStr(False).ToString) + x.AplicacionPresupuestaria).ToList
                        RTotales.Add(RR)
                    End If
                Next
                'Total
                If TiposPersona.Count > 1 Then
                    ' The combined summary is appended last, after every per-type summary, under
                    ' its own "RESUMEN DE" heading.
                    RTotal.Descripcion = "RESUMEN DE " + n.DESCRIPCION
                    RTotal.Mostrar = True
                    RTotal.MasdeUnResumen = True
                    RTotal.Totales = RTotal.Totales.OrderBy(Function(x) If(x.IntegrosDeducciones > 0, CStr(True).ToString, CStr(False).ToString) + x.AplicacionPresupuestaria).ToList
                    RTotales.Add(RTotal)
                End If
                'Comparador
                Dim P(1) As PLANTILLAS
                ' P(0) is the chosen template and P(1) the COMNOM comparison template. First
                ' throws if COMNOM is missing, even when no comparison will be made.
                P(0) = bd.PLANTILLAS.First(Function(x) x.IDPLANTILLA = idPlantilla)
                P(1) = bd.PLANTILLAS.First(Function(x) x.CODIGO = "COMNOM")
                ' OO(0) is the summary list. OO(1) is filled only when a comparison with
                ' differences exists.
                Dim OO(1) As Object
                OO(0) = RTotales
                If ComparacionProcesada Then
                    Dim NPrev As Integer
                    Dim Aux As ComparadorNomina
                    Dim Salida(1) As Hashtable
                    DevExpress.Xpf.Core.DXSplashScreen.SetState("Generando Comparación de Nómina ...")
                    ' NPrev holds the current nómina's id and is passed to ObtieneDiferencias
                    ' first, with the earlier nómina's id second.
                    NPrev = n.IDNOMINAS
                    ' The earlier period is the previous calendar month; for example, MES 5 of
                    ' year Y compares with MES 4 of Y.
                    Dim MCompara As Integer = If(n.MES = 1, 12, n.MES - 1)
                    Dim ACompara As Integer = If(n.MES = 1, n.AÑO - 1, n.AÑO) '################# Si es el primer mes compara con la ultima nómina del año anterior 
                    ' Only a nómina with the same IDTIPO qualifies. With no ordering, First takes
                    ' whichever matching row the query returns if several exist. No match means no
                    ' comparison.
                    If bd.NOMINAS.Any(Function(x) x.AÑO = ACompara And x.MES = MCompara And x.IDTIPO = n.IDTIPO) Then
                        Dim Ord As Integer = bd.NOMINAS.First(Function(x) x.AÑO = ACompara And x.MES = MCompara And x.IDTIPO = n.IDTIPO).IDNOMINAS
                        Aux = AccionesNominas.ObtieneDiferencias(NPrev, Ord, TiposPersona, bd, esLiquidacion)
                        ' A comparison with no header differences falls back to the single report
                        ' below rather than showing an empty comparison.
                        If Aux.Cabeceras.Count > 0 Then
                            Dim ComparadorAux As New List(Of ComparadorNomina)
                            ComparadorAux.Add(Aux)
                            OO(1) = ComparadorAux
                            Salida(0) = Nothing
                            Salida(1) = Nothing
                            DevExpress.Xpf.Core.DXSplashScreen.SetState("Preparando Informe ...")
                            ' Both templates are shown together, with both Salida entries left
                            ' Nothing and FicheroDestino passed through.
                            MuestraVariosImpresos(bd, P, OO, GrupoDocumentos, dc, Salida, False, "RESUMEN DE " + n.DESCRIPCION, FicheroDestino)
                        Else
                            ComparacionProcesada = False
                        End If 'Si no ha habido diferencias
                    Else
                        ComparacionProcesada = False
                    End If
                End If
                ' Reached when the user declined, the nómina is an incidence, no earlier nómina
                ' exists, or no differences were found. Only the summary template is shown.
                If Not ComparacionProcesada Then
                    DevExpress.Xpf.Core.DXSplashScreen.SetState("Preparando Informe ...")
                    MuestraImpresos(bd, P(0).IDPLANTILLA, OO(0), GrupoDocumentos, dc, "", Nothing, False)
                End If
            Else 'Resumen de nómina especial
                ' The special summary is built from DEVENGOS rows of the nómina's year and month
                ' with a non-zero VALORACION, one row per record.
                Dim Trabajadores As New List(Of DEVENGOS)
                Dim R1 As New ResumenNomina
                R1.Mostrar = True
                R1.MasdeUnResumen = False
                ' With several types every such record is taken, and R1 gets neither a description
                ' nor a special aplicación.
                If TiposPersona.Count > 1 Then
                    Trabajadores = bd.DEVENGOS.Where(Function(x) x.EJERCICIO = n.AÑO And x.MES = n.MES And x.VALORACION <> 0).ToList
                Else
                    ' A single type filters on concept text. Case "1" keeps records whose concept
                    ' contains neither DIPUTADO nor DIETA, and case "2" keeps those containing
                    ' either. Any other single value leaves Trabajadores empty, so the summary has
                    ' no rows.
                    Select Case TiposPersona(0)
                        Case "1"
                            Trabajadores = bd.DEVENGOS.Where(Function(x) x.EJERCICIO = n.AÑO And x.MES = n.MES And x.VALORACION <> 0 And (x.CONCEPTO.Contains("DIPUTADO") = 0 And x.CONCEPTO.Contains("DIETA") = 0)).ToList
                            R1.Descripcion = n.DESCRIPCION + " PERSONAL"
                            R1.AplicacionPresupuestariaPagEsp = "122.09"
                        Case "2"
                            Trabajadores = bd.DEVENGOS.Where(Function(x) x.EJERCICIO = n.AÑO And x.MES = n.MES And x.VALORACION <> 0 And (x.CONCEPTO.Contains("DIPUTADO") <> 0 Or x.CONCEPTO.Contains("DIETA") <> 0)).ToList
                            R1.Descripcion = n.DESCRIPCION + " DIPUTADOS"
                            R1.AplicacionPresupuestariaPagEsp = "100.01"
                    End Select
                End If
                ' Each record is matched to nómina lines and in-kind payments by its IDNOMINA and
                ' by the header person's NIF equal to NIFPERCEPTOR.
                For Each T In Trabajadores
                    Dim RT As New ResumenNominaCabecera
                    With RT
                        ' NIF and name come from the PERCEPTORES record, not from PERSONAS.
                        .NiF = T.PERCEPTORES.NIFPERCEPTOR
                        .Nombre = T.PERCEPTORES.APELLIDOSNOMBREDENOMINACION
                        Dim ResWork As ResumenNominaLineas
                        ResWork = New ResumenNominaLineas
                        Dim TotalDietas As Double = 0
                        Dim TotalDispendios As Double = 0
                        Dim TotalIrpf As Double = 0
                        ' TotalIrpf is CANTIDAD times 100 from the first matching line whose
                        ' concept contains IRPF, so 0.15 gives 15. It stays 0 when no such line
                        ' exists.
                        If bd.NOMINATRABAJADORLINEA.Any(Function(x) x.NOMINATRABAJADORCABECERA.IDNOMINA = T.IDNOMINA And x.NOMINATRABAJADORCABECERA.PERSONAS.NIF = T.PERCEPTORES.NIFPERCEPTOR And x.DESCRIPCIONCONCEPTO.Contains("IRPF")) Then
                            TotalIrpf = bd.NOMINATRABAJADORLINEA.First(Function(x) x.NOMINATRABAJADORCABECERA.IDNOMINA = T.IDNOMINA And x.NOMINATRABAJADORCABECERA.PERSONAS.NIF = T.PERCEPTORES.NIFPERCEPTOR And x.DESCRIPCIONCONCEPTO.Contains("IRPF")).CANTIDAD * 100
                        End If
                        ' PRESTAMO, SEGURO and SEGURIDAD SOCIAL amounts are each the sum of
                        ' in-kind payments whose description contains that text. Each field stays
                        ' unset when nothing matches. SEGURO does not occur inside SEGURIDAD
                        ' SOCIAL.
                        If bd.NOMINATRABAJADORPAGOESPECIE.Any(Function(x) x.NOMINATRABAJADORCABECERA.IDNOMINA = T.IDNOMINA And x.NOMINATRABAJADORCABECERA.PERSONAS.NIF = T.PERCEPTORES.NIFPERCEPTOR And x.DESCRIPCION.Contains("PRESTAMO")) Then .Prestamo = bd.NOMINATRABAJADORPAGOESPECIE.Where(Function(x) x.NOMINATRABAJADORCABECERA.IDNOMINA = T.IDNOMINA And x.NOMINATRABAJADORCABECERA.PERSONAS.NIF = T.PERCEPTORES.NIFPERCEPTOR And x.DESCRIPCION.Contains("PRESTAMO")).Sum(Function(x) x.IMPORTE)
                        If bd.NOMINATRABAJADORPAGOESPECIE.Any(Function(x) x.NOMINATRABAJADORCABECERA.IDNOMINA = T.IDNOMINA And x.NOMINATRABAJADORCABECERA.PERSONAS.NIF = T.PERCEPTORES.NIFPERCEPTOR And x.DESCRIPCION.Contains("SEGURO")) Then .SegVidPagEsp = bd.NOMINATRABAJADORPAGOESPECIE.Where(Function(x) x.NOMINATRABAJADORCABECERA.IDNOMINA = T.IDNOMINA And x.NOMINATRABAJADORCABECERA.PERSONAS.NIF = T.PERCEPTORES.NIFPERCEPTOR And x.DESCRIPCION.Contains("SEGURO")).Sum(Function(x) x.IMPORTE)
                        If bd.NOMINATRABAJADORPAGOESPECIE.Any(Function(x) x.NOMINATRABAJADORCABECERA.IDNOMINA = T.IDNOMINA And x.NOMINATRABAJADORCABECERA.PERSONAS.NIF = T.PERCEPTORES.NIFPERCEPTOR And x.DESCRIPCION.Contains("SEGURIDAD SOCIAL")) Then .SegSoc = bd.NOMINATRABAJADORPAGOESPECIE.Where(Function(x) x.NOMINATRABAJADORCABECERA.IDNOMINA = T.IDNOMINA And x.NOMINATRABAJADORCABECERA.PERSONAS.NIF = T.PERCEPTORES.NIFPERCEPTOR And x.DESCRIPCION.Contains("SEGURIDAD SOCIAL")).Sum(Function(x) x.IMPORTE)
                        .TipoPagEsp = TotalIrpf
                        .BasePagEsp = T.VALORACION
                        .ICPagEsp = T.INGRESOSACUENTAEFECTUADOS
                        .GasICPagEsp = T.INGRESOSACUENTAEFECTUADOS
                        .LiqPagEsp = .GasICPagEsp - .ICPagEsp
                        ' The ingreso-a-cuenta concept goes under 122.09 by default, or under
                        ' 100.01 when the record's concept contains DIPUTADO or DIETA, the same
                        ' text test the type filter uses.
                        ResWork.AplicacionPresupuestaria = "122.09"
                        ResWork.NombreConcepto = "PAGO EN ESPECIE INGRESO A CUENTA"
                        If T.CONCEPTO.Contains("DIPUTADO") Or T.CONCEPTO.Contains("DIETA") Then ResWork.AplicacionPresupuestaria = "100.01"
                        ResWork.ImporteDeduccion = T.INGRESOSACUENTAEFECTUADOS
                        .Conceptos.Add(ResWork)
                        ' Totals in this branch are named after the concept text rather than an
                        ' ENUMERACIONES description. They collect INGRESOSACUENTAEFECTUADOS into
                        ' IntegrosDeducciones per aplicación.
                        If R1.Totales.Any(Function(x) x.AplicacionPresupuestaria = ResWork.AplicacionPresupuestaria) Then
                            Dim TRP = R1.Totales.First(Function(x) x.AplicacionPresupuestaria = ResWork.AplicacionPresupuestaria)
                            TRP.IntegrosDeducciones += ResWork.ImporteDeduccion
                        Else
                            Dim TRP As New TotalPorAplicacionPresupuestaria
                            With TRP
                                .AplicacionPresupuestaria = ResWork.AplicacionPresupuestaria
                                .Nombre = ResWork.NombreConcepto
                                .IntegrosDeducciones = ResWork.ImporteDeduccion
                            End With
                            R1.Totales.Add(TRP)
                        End If
                        ' A new line object is needed because the previous one is already in
                        ' Conceptos. The base line always goes under 20001 and adds VALORACION to
                        ' that entry's Integros.
                        ResWork = New ResumenNominaLineas
                        ResWork.AplicacionPresupuestaria = "20001"
                        ResWork.Importe = CDouble(T.VALORACION)
                        ResWork.NombreConcepto = "PAGO EN ESPECIE BASE"
                        .Conceptos.Add(ResWork)
                        If R1.Totales.Any(Function(x) x.AplicacionPresupuestaria = ResWork.AplicacionPresupuestaria) Then
                            Dim TRP = R1.Totales.First(Function(x) x.AplicacionPresupuestaria = ResWork.AplicacionPresupuestaria)
                            TRP.Integros += ResWork.Importe
                        Else
                            Dim TRP As New TotalPorAplicacionPresupuestaria
                            With TRP
                                .AplicacionPresupuestaria = ResWork.AplicacionPresupuestaria
                                .Nombre = ResWork.NombreConcepto
                                .Integros = ResWork.Importe
                            End With
                            R1.Totales.Add(TRP)
                        End If
                    End With
                    ' Uses the same True/False key as the main branch, so the base line comes
                    ' before the ingreso-a-cuenta line whenever that amount is positive.
                    RT.Conceptos = RT.Conceptos.OrderBy(Function(x) If(x.ImporteDeduccion > 0, CStr(True).ToString, CStr(False).ToString) + x.AplicacionPresupuestaria).ToList
                    R1.Cabeceras.Add(RT)
                Next
                R1.Totales = R1.Totales.OrderBy(Function(x) If(x.IntegrosDeducciones > 0, CStr(True).ToString, CStr(False).ToString) + x.AplicacionPresupuestaria).ToList
                RTotales.Add(R1)
                ' This branch always shows only the summary template and never a comparison.
                Dim P(1) As PLANTILLAS
                P(0) = bd.PLANTILLAS.First(Function(x) x.IDPLANTILLA = idPlantilla)
                P(1) = bd.PLANTILLAS.First(Function(x) x.CODIGO = "COMNOM")
                Dim OO(1) As Object
                OO(0) = RTotales
                DevExpress.Xpf.Core.DXSplashScreen.SetState("Preparando Informe ...")
                MuestraImpresos(bd, P(0).IDPLANTILLA, OO(0), GrupoDocumentos, dc, "", Nothing, False)
            End If
        Catch ex As Exception
            ' The splash is closed before the error box appears. The message includes the stack
            ' trace, and the exception is rethrown wrapped with the same message for the caller to
            ' handle.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message + ex.StackTrace, "Error")
            Throw New Exception(ex.Message, ex)
        Finally
            ' Runs after success and after the Catch. The IsActive check avoids closing a splash
            ' that the Catch already closed.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
        End Try
    End Sub
#End Region
End Class
