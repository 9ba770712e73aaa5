Imports System.Data
Imports zendaVex
Imports bdParlamento
Imports zendaVex.ts
Imports System.Data.Objects
Imports DevExpress.XtraRichEdit
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf.Docking.Base
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Office.Utils
Imports DevExpress.Xpf.Spreadsheet
Imports DevExpress.Xpf.RichEdit
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media

''' <summary>
''' Compares two payroll runs for the chosen staff types and shows every differing, new or missing
''' concept per person. It also prints the result through the selected template.
''' </summary>
Public Class ucComparaNominas
    Implements IApCabLin
    Dim bd As parlamentoEntities
    Private WithEvents apCL As ApCabLin
    Friend _idNomina As Integer
    Private ObtieneDataContextEstablecido As Boolean
    Friend _NominaLiquidacion As String
    Private comparacion As ComparadorNomina

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Compara Nóminas"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return ""
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' The context is built on the first database of the connection data and is the one every
        ' query here uses.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.InfoBasica, "", "")
        Return bd
    End Function

    Function ObtienePermisos() As zendaVex.Permisos Implements IApCabLin.ObtienePermisos
        ' Permissions are read under the "AP.ADMINISTRATIVOS" key for the current user.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Return ""
    End Function

    ''' <summary>
    ''' The screen is read-only, so save, delete, new and state are hidden, and a compare button is
    ''' added instead.
    ''' </summary>
    Private Sub apCL_Cargado() Handles apCL.Cargado
        apCL.ContenedorCL.btGuardar.IsVisible = False
        apCL.ContenedorCL.btEliminar.IsVisible = False
        apCL.ContenedorCL.btNuevo.IsVisible = False
        apCL.ContenedorCL.siEstado.IsVisible = False

        Dim btCompararImportesHead As BarButtonItem
        btCompararImportesHead = New BarButtonItem
        btCompararImportesHead.Name = "btComparar"
        ' The pack URI loads the icon from the DevExpress.Images assembly named in it, which must
        ' be available at run time.
        btCompararImportesHead.Glyph = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v23.2;component/GrayScaleImages/Arrows/Next_16x16.png"))
        btCompararImportesHead.Hint = "ComparaNominas"
        btCompararImportesHead.IsEnabled = True
        apCL.ContenedorCL.BarraBotones.Items.Add(btCompararImportesHead)

        Dim ilComparar As New BarButtonItemLink
        ilComparar.Name = "ilComparar"
        ilComparar.BarItemName = btCompararImportesHead.Name
        ' The button shows in the first bar only through this link, which refers to it by Name.
        apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Add(ilComparar)
        AddHandler btCompararImportesHead.ItemClick, AddressOf Comparar_ItemClick
    End Sub

    Private Sub Comparar_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        Try
            ' All three selections are required. A missing one is reported through the message box
            ' in the Catch below.
            If cbNominaOrigen.EditValue Is Nothing Or cbNominaDestino.EditValue Is Nothing Or cbTipoPersona.EditValue Is Nothing Then
                Throw New Exception("La nómina de origen, destino y tipo de personal son obligatorias")
            End If

            ' The checked combo returns its checked IDENUMERACION values as a list of objects,
            ' which are copied into an Integer array for the query.
            Dim ls As List(Of Object) = cbTipoPersona.EditValue
            Dim TiposPersonas() As Integer

            ReDim TiposPersonas(ls.Count - 1)

            For indice = 0 To ls.Count - 1
                TiposPersonas(indice) = ls.Item(indice)
            Next

            ' EditValue holds IDNOMINAS because ValueMember is set on both combos.
            Dim idNominaOrigen As Integer = cbNominaOrigen.EditValue
            Dim idNominaDestino As Integer = cbNominaDestino.EditValue
            comparacion = ObtieneDiferencias(idNominaOrigen, idNominaDestino, TiposPersonas, bd, False)

            Dim lineas As List(Of DiferenciaConceptos)
            ' The grid gets every person's concept rows flattened and ordered by name. The
            ' budget-line totals are not shown in the grid.
            lineas = (From cab In comparacion.Cabeceras
                      From con In cab.Conceptos
                      Order By con.ApellidosNombre
                      Select con).ToList

            gcDiferencias.ItemsSource = lineas

            ' This tests Cabeceras, not the flattened rows. A header is only kept when it has
            ' concepts, so both are empty together.
            If comparacion.Cabeceras.Count = 0 Then
                Dim msg As String = "No existen diferencias entre las nominas "
                DXMessageBox.Show(msg, " RESULTADO DE LA COMPARACION")
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        Dim lstNominas As List(Of NOMINAS)
        ' Both combos share one list, ordered by newest year first, then month, then payroll type
        ' description.
        lstNominas = (From n In bd.NOMINAS Order By n.AÑO Descending, n.MES, n.ENUMERACIONES.DESCRIPCION).ToList
        cbNominaOrigen.ItemsSource = lstNominas
        cbNominaDestino.ItemsSource = lstNominas
        cbTipoPersona.ItemsSource = (From n In bd.ENUMERACIONES Where n.GRUPOSENUMERACIONES.GRUPO = "TIPPER").ToList
        ' This preselects the origin payroll passed to the constructor.
        cbNominaOrigen.EditValue = _idNomina
        ' The printing template is looked up by its description, and First throws when no template
        ' has it.
        Dim idPlantilla As Integer = (From p In bd.PLANTILLAS Where p.DESCRIPCION = "COMPARADOR DE NOMINAS").First.IDPLANTILLA
        Dim ls As New List(Of Plantilla)

        ls.Add(New Plantilla() With {.Descripcion = "IMPRIME LISTADO DIFERENCIAS", .idPlantilla = idPlantilla})

        apCL.ContenedorCL.cbPlantillaAImprimir.ItemsSource = ls

        ' The template combo offers the single comparison template, preselected.
        apCL.ContenedorCL.bePlantilla.EditValue = (From p In ls).First.idPlantilla

    End Sub

    Public Function ObtieneDataContext(ByVal ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        ' The grid is filled by the comparison itself, so the container's refresh is disabled and
        ' Nothing is returned.
        apCL.DeshabilitarRefresco = True

        ' Staff types are not checked here, and Comparar_ItemClick reports the error when they are
        ' missing.
        If cbNominaOrigen.EditValue IsNot Nothing AndAlso cbNominaDestino.EditValue IsNot Nothing Then
            Comparar_ItemClick(Nothing, Nothing)
        End If

        Return Nothing
    End Function

    Private Sub cbNominaOrigen_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs)
        If ObtieneDataContextEstablecido Then
            _idNomina = cbNominaOrigen.EditValue
        End If

    End Sub

    Public Sub New(idNomina As Integer, Tipo As String)
        _idNomina = idNomina
        _NominaLiquidacion = Tipo
        ' Esta llamada es exigida por el diseñador.
        InitializeComponent()

        ' Haga cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    Private Sub apCL_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer) Handles apCL.ImprimirPlantilla
        ' Printing runs the comparison first when none exists yet. If it fails, comparacion stays
        ' Nothing and nothing is printed.
        If comparacion Is Nothing Then
            Comparar_ItemClick(Nothing, Nothing)
        End If
        If Not comparacion Is Nothing Then
            Dim elsRep As New List(Of ComparadorNomina)
            elsRep.Add(comparacion)
            ' The template receives a list holding the single comparison result.
            Comun.MuestraImpresos(bd, idPlantilla, elsRep, apCL.GrupoDocumentos, zendaVex.Comun.dm.DockController, "", Nothing, False)
        End If

    End Sub
    ''' <summary>
    ''' Obtiene un objeto ComparadorNomina, con todas las diferencias existentes entre las dos nominas pasadas como parámetro
    ''' </summary>
    ''' <param name="TiposPersonas">Tipos de persona a comparar</param>
    ''' <param name="esliquidacion">Flag que indica si las nominas son de Liquidación de Altos cargos</param>
    Friend Shared Function ObtieneDiferencias(idNominaOrigen As Integer, idNominaDestino As Integer, TiposPersonas As Integer(), bd As parlamentoEntities, esliquidacion As Boolean) As ComparadorNomina
        Try
            Dim lineaCabecera As Cabecera
            lineaCabecera = Nothing

            'declaro el objeto con el resultado de la comparación
            '-----------------------------------------------------
            Dim resultado As ComparadorNomina
            resultado = New ComparadorNomina

            'Declaro la linea resumen
            '-----------------------------------------------------
            Dim LineasDiferenciaConceptos As List(Of DiferenciaConceptos)
            LineasDiferenciaConceptos = New List(Of DiferenciaConceptos)

            'Guardo en variables los tipos de personal de altos cargos y diputados asignados
            Dim TipPerLiqDip As Integer
            TipPerLiqDip = (From te In bd.ENUMERACIONES Where te.CODIGO = "TIPPER.ALTOCARGO").First.IDENUMERACION

            Dim idTipoPersonal As Integer
            idTipoPersonal = (From te In bd.ENUMERACIONES Where te.CODIGO = "TIPPER.DIPASIG").First.IDENUMERACION

            Dim NominaOrigen As List(Of NOMINATRABAJADORCABECERA)
            ' Headers are filtered by staff type, payroll and settlement flag.
            ' TiposPersonas.Contains becomes an IN list in the query, and an empty array matches
            ' nothing.
            NominaOrigen = (From cab In bd.NOMINATRABAJADORCABECERA Where TiposPersonas.Contains(cab.IDTIPOPERSONA) And cab.IDNOMINA = idNominaOrigen And cab.ESLIQUIDACIONDIPUTADO = esliquidacion).ToList

            Dim NominaDestino As List(Of NOMINATRABAJADORCABECERA)
            NominaDestino = (From cab In bd.NOMINATRABAJADORCABECERA Where TiposPersonas.Contains(cab.IDTIPOPERSONA) And cab.IDNOMINA = idNominaDestino And cab.ESLIQUIDACIONDIPUTADO = esliquidacion).ToList

            ' This indexes the first origin header. With no origin headers for the chosen types,
            ' it throws, and the message reaches the user through the Catch in Comparar_ItemClick.
            resultado.NominaOringen = NominaOrigen(0).NOMINAS.DESCRIPCION
            resultado.NominaDestino = (From cab In bd.NOMINAS Where cab.IDNOMINAS = idNominaDestino).First.DESCRIPCION

            'Recorro la nomina de origen buscando las diferencias con la DESTINO
            If Not NominaOrigen(0).ESLIQUIDACIONDIPUTADO Then

                resultado.TipoDeListado = "DIFERENCIAS ENTRE"

                'miro si existe la cabecera en la nomina destino
                For Each CabNomOri In NominaOrigen

                    ' A new header is made for each origin person and is kept only if concepts are
                    ' added.
                    lineaCabecera = New Cabecera

                    lineaCabecera.Nif = CabNomOri.PERSONAS.NIF
                    lineaCabecera.Nombre = CabNomOri.PERSONAS.APELLIDOSNOMBRE

                    Dim ExisteCabecera As Integer
                    ' The existence check and the fetch below use the same filter, so First is
                    ' reached only when a destination header exists.
                    ExisteCabecera = (From cab In bd.NOMINATRABAJADORCABECERA Where cab.IDNOMINA = idNominaDestino And cab.IDPERSONA = CabNomOri.IDPERSONA And cab.ESLIQUIDACIONDIPUTADO = esliquidacion).Count

                    If ExisteCabecera <> 0 Then

                        Dim CabNomDes As NOMINATRABAJADORCABECERA

                        CabNomDes = (From cab In bd.NOMINATRABAJADORCABECERA Where cab.IDNOMINA = idNominaDestino And cab.IDPERSONA = CabNomOri.IDPERSONA And cab.ESLIQUIDACIONDIPUTADO = esliquidacion).First
                        'las dos cabeceras existen - compararlas
                        Dim difTotales As Boolean
                        ' The subtraction converts to Boolean, so any nonzero gap in
                        ' TOTALDEVENGADO counts as True and zero as False. When both totals match,
                        ' no concept of this person is inspected.
                        difTotales = CabNomDes.TOTALDEVENGADO - CabNomOri.TOTALDEVENGADO

                        'compruebo las retribuciones
                        If difTotales Then
                            'recorro las líneas de la nómina de origen 
                            Dim ConceptosMirarOrigen = (From li In CabNomOri.NOMINATRABAJADORLINEA Where li.TOTALRETRIBUCIONES <> 0).ToList.GroupBy(Function(x) x.IDCONCEPTOGENERAL).ToList

                            For Each ConceptoOrigen In ConceptosMirarOrigen

                                'recupero la linea para obtener la aplicación presupuestaria

                                Dim LineaConConcepto As NOMINATRABAJADORLINEA
                                ' The budget line is taken from the first origin line of the
                                ' concept, even if the concept spreads over lines with different
                                ' budget lines.
                                LineaConConcepto = CabNomOri.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = ConceptoOrigen.First.IDCONCEPTOGENERAL)

                                'buscar el saldo original
                                Dim existe As Boolean
                                existe = (From x In CabNomDes.NOMINATRABAJADORLINEA Where x.IDCONCEPTOGENERAL = ConceptoOrigen.First.IDCONCEPTOGENERAL).Any

                                ' Each line is rounded to 2 decimals, away from zero, before
                                ' summing. For example, 10.005 and 5.005 give 10.01 + 5.01 =
                                ' 15.02, where summing first and rounding would give 15.01. Origin
                                ' and destination use the same rule, so they can be compared.
                                Dim SaldoOri = (From x In CabNomOri.NOMINATRABAJADORLINEA Where x.IDCONCEPTOGENERAL = ConceptoOrigen.First.IDCONCEPTOGENERAL Select Math.Round(x.TOTALRETRIBUCIONES, 2, MidpointRounding.AwayFromZero)).Sum

                                Dim SaldoDes = (From x In CabNomDes.NOMINATRABAJADORLINEA Where x.IDCONCEPTOGENERAL = ConceptoOrigen.First.IDCONCEPTOGENERAL Select Math.Round(x.TOTALRETRIBUCIONES, 2, MidpointRounding.AwayFromZero)).Sum

                                Dim difConCab As Boolean
                                ' A difference is reported here only when the concept exists in
                                ' destination and the rounded sums differ. A concept missing from
                                ' destination falls to the Else branch and is reported as new.
                                difConCab = existe And (SaldoOri <> SaldoDes)

                                'busco que no esté ya la diferencia para esta persona
                                If difConCab And (From x In lineaCabecera.Conceptos Where x.idconceptogeneral = LineaConConcepto.IDCONCEPTOGENERAL).Any = False Then

                                    'mete las líneas de desglose para ver cual es la causa de las diferencias
                                    Dim LineaEnElsDesglose As NOMINATRABAJADORLINEA
                                    LineaEnElsDesglose = ((From l In CabNomDes.NOMINATRABAJADORLINEA Where l.IDCONCEPTOGENERAL = ConceptoOrigen.First.IDCONCEPTOGENERAL)).First

                                    ' These repeat the rounded sums above with the same rule, so
                                    ' they equal SaldoOri and SaldoDes.
                                    Dim SaldoOriFinal = (From x In CabNomOri.NOMINATRABAJADORLINEA Where x.IDCONCEPTOGENERAL = ConceptoOrigen.First.IDCONCEPTOGENERAL Select Math.Round(x.TOTALRETRIBUCIONES, 2, MidpointRounding.AwayFromZero)).Sum

                                    Dim SaldoDesFinal = (From x In CabNomDes.NOMINATRABAJADORLINEA Where x.IDCONCEPTOGENERAL = ConceptoOrigen.First.IDCONCEPTOGENERAL Select Math.Round(x.TOTALRETRIBUCIONES, 2, MidpointRounding.AwayFromZero)).Sum

                                    Dim diferencia As New DiferenciaConceptos
                                    diferencia.ApellidosNombre = CabNomOri.PERSONAS.APELLIDOSNOMBRE
                                    diferencia.AplicacionPresupuestaria = LineaConConcepto.APLICACIONPRESUPUESTARIA.Trim
                                    diferencia.NombreConcepto = ConceptoOrigen.First.CONCEPTOSGENERALES.DESCRIPCION.Trim
                                    diferencia.ImporteOrigen = Convert.ToDouble(SaldoOriFinal)
                                    diferencia.ImporteDestino = Convert.ToDouble(SaldoDesFinal)
                                    ' The sign is origin minus destination. For example, origin
                                    ' 1200.00 and destination 1150.00 give 50.00, while a rise to
                                    ' 1250.00 gives -50.00.
                                    diferencia.DiferenciaConcepto = Convert.ToDouble(SaldoOriFinal - SaldoDesFinal)
                                    diferencia.idconceptogeneral = ConceptoOrigen.First.IDCONCEPTOGENERAL

                                    'miro si el origen tiene desglose
                                    If LineaConConcepto.TIENEDESGLOSE Then

                                        diferencia.Causa = diferencia.Causa & " Desglose :"
                                        For Each LineaDesgloseTrabajadorOrigen In LineaConConcepto.NOMINATRABAJADORLINEADESGLOSE.ToList
                                            If LineaDesgloseTrabajadorOrigen.TOTALRETRIBUCIONES <> 0 Then
                                                Dim desg As New DesgloseConceptos
                                                desg.NombreNomina = CabNomOri.NOMINAS.DESCRIPCION
                                                desg.CausaDesglose = LineaDesgloseTrabajadorOrigen.DESCRIPCIONCONCEPTO & "(" & LineaDesgloseTrabajadorOrigen.CANTIDAD.ToString & " x " &
                                            Math.Round(CDec(LineaDesgloseTrabajadorOrigen.IMPORTE), 2, MidpointRounding.AwayFromZero).ToString & "=" & LineaDesgloseTrabajadorOrigen.TOTALRETRIBUCIONES.ToString & ")"
                                                diferencia.CausasDesglose.Add(desg)
                                            End If
                                            If LineaDesgloseTrabajadorOrigen.TOTALDEDUCCIONES <> 0 Then
                                                Dim desg As New DesgloseConceptos
                                                desg.NombreNomina = CabNomOri.NOMINAS.DESCRIPCION
                                                desg.CausaDesglose = LineaDesgloseTrabajadorOrigen.DESCRIPCIONCONCEPTO & "(" & LineaDesgloseTrabajadorOrigen.CANTIDAD.ToString & " x " &
                                                       Math.Round(CDec(LineaDesgloseTrabajadorOrigen.IMPORTE), 2, MidpointRounding.AwayFromZero).ToString & "=" & LineaDesgloseTrabajadorOrigen.TOTALDEDUCCIONES.ToString & ")" & vbCrLf
                                                diferencia.CausasDesglose.Add(desg)
                                            End If
                                        Next
                                    End If

                                    'miro si el concepto en origen viene de dos líneas
                                    If (From l In CabNomOri.NOMINATRABAJADORLINEA Where l.IDCONCEPTOGENERAL = ConceptoOrigen.First.IDCONCEPTOGENERAL And l.TOTALRETRIBUCIONES <> 0).Count > 1 Then
                                        diferencia.Causa = diferencia.Causa & " Desglose :"
                                        For Each LineaDesgloseTrabajadorOrigen In (From l In CabNomOri.NOMINATRABAJADORLINEA Where l.IDCONCEPTOGENERAL = ConceptoOrigen.First.IDCONCEPTOGENERAL And l.TOTALRETRIBUCIONES <> 0).ToList
                                            If LineaDesgloseTrabajadorOrigen.TOTALRETRIBUCIONES <> 0 Then
                                                Dim desg As New DesgloseConceptos
                                                desg.NombreNomina = CabNomOri.NOMINAS.DESCRIPCION
                                                desg.CausaDesglose = LineaDesgloseTrabajadorOrigen.DESCRIPCIONCONCEPTO & "(" & LineaDesgloseTrabajadorOrigen.CANTIDAD.ToString & " x " &
                                                    Math.Round(CDec(LineaDesgloseTrabajadorOrigen.IMPORTE), 2, MidpointRounding.AwayFromZero).ToString & "=" & LineaDesgloseTrabajadorOrigen.TOTALRETRIBUCIONES.ToString & ")"
                                                diferencia.CausasDesglose.Add(desg)
                                            End If
                                            If LineaDesgloseTrabajadorOrigen.TOTALDEDUCCIONES <> 0 Then
                                                Dim desg As New DesgloseConceptos
                                                desg.NombreNomina = CabNomOri.NOMINAS.DESCRIPCION
                                                desg.CausaDesglose = LineaDesgloseTrabajadorOrigen.DESCRIPCIONCONCEPTO & "(" & LineaDesgloseTrabajadorOrigen.CANTIDAD.ToString & " x " &
                                                       Math.Round(CDec(LineaDesgloseTrabajadorOrigen.IMPORTE), 2, MidpointRounding.AwayFromZero).ToString & "=" & LineaDesgloseTrabajadorOrigen.TOTALDEDUCCIONES.ToString & ")" & vbCrLf
                                                diferencia.CausasDesglose.Add(desg)
                                            End If
                                        Next
                                    End If

                                    'miro si el destino tiene desglose
                                    If LineaEnElsDesglose.TIENEDESGLOSE Then
                                        For Each LineaDesgloseTrabajadorDestino In LineaEnElsDesglose.NOMINATRABAJADORLINEADESGLOSE.ToList
                                            If LineaDesgloseTrabajadorDestino.TOTALRETRIBUCIONES <> 0 Then
                                                Dim desg As New DesgloseConceptos
                                                desg.NombreNomina = CabNomDes.NOMINAS.DESCRIPCION
                                                desg.CausaDesglose = LineaDesgloseTrabajadorDestino.DESCRIPCIONCONCEPTO & "(" & LineaDesgloseTrabajadorDestino.CANTIDAD.ToString & " x " &
                                                    LineaDesgloseTrabajadorDestino.IMPORTE.ToString & "=" & LineaDesgloseTrabajadorDestino.TOTALRETRIBUCIONES.ToString & ")"
                                                diferencia.CausasDesglose.Add(desg)
                                            End If
                                            If LineaDesgloseTrabajadorDestino.TOTALDEDUCCIONES <> 0 Then
                                                Dim desg As New DesgloseConceptos
                                                desg.NombreNomina = CabNomDes.NOMINAS.DESCRIPCION
                                                desg.CausaDesglose = LineaDesgloseTrabajadorDestino.DESCRIPCIONCONCEPTO & "(" & LineaDesgloseTrabajadorDestino.CANTIDAD.ToString & " x " &
                                                    LineaDesgloseTrabajadorDestino.IMPORTE.ToString & "=" & LineaDesgloseTrabajadorDestino.TOTALDEDUCCIONES.ToString & ")" & vbCrLf
                                                diferencia.CausasDesglose.Add(desg)
                                            End If
                                        Next
                                    End If

                                    'miro si el concepto en destino viene de dos líneas
                                    If (From l In CabNomDes.NOMINATRABAJADORLINEA Where l.IDCONCEPTOGENERAL = ConceptoOrigen.First.IDCONCEPTOGENERAL And l.TOTALRETRIBUCIONES <> 0).Count > 1 Then
                                        diferencia.Causa = diferencia.Causa & " Desglose :"
                                        For Each LineaDesgloseTrabajadorDestino In (From l In CabNomDes.NOMINATRABAJADORLINEA Where l.IDCONCEPTOGENERAL = ConceptoOrigen.First.IDCONCEPTOGENERAL And l.TOTALRETRIBUCIONES <> 0).ToList
                                            If LineaDesgloseTrabajadorDestino.TOTALRETRIBUCIONES <> 0 Then
                                                Dim desg As New DesgloseConceptos
                                                desg.NombreNomina = CabNomDes.NOMINAS.DESCRIPCION
                                                desg.CausaDesglose = LineaDesgloseTrabajadorDestino.DESCRIPCIONCONCEPTO & "(" & LineaDesgloseTrabajadorDestino.CANTIDAD.ToString & " x " &
                                                    Math.Round(CDec(LineaDesgloseTrabajadorDestino.IMPORTE), 2, MidpointRounding.AwayFromZero).ToString & "=" & LineaDesgloseTrabajadorDestino.TOTALRETRIBUCIONES.ToString & ")"
                                                diferencia.CausasDesglose.Add(desg)
                                            End If
                                            If LineaDesgloseTrabajadorDestino.TOTALDEDUCCIONES <> 0 Then
                                                Dim desg As New DesgloseConceptos
                                                desg.NombreNomina = CabNomDes.NOMINAS.DESCRIPCION
                                                desg.CausaDesglose = LineaDesgloseTrabajadorDestino.DESCRIPCIONCONCEPTO & "(" & LineaDesgloseTrabajadorDestino.CANTIDAD.ToString & " x " &
                                                       Math.Round(CDec(LineaDesgloseTrabajadorDestino.IMPORTE), 2, MidpointRounding.AwayFromZero).ToString & "=" & LineaDesgloseTrabajadorDestino.TOTALDEDUCCIONES.ToString & ")" & vbCrLf
                                                diferencia.CausasDesglose.Add(desg)
                                            End If
                                        Next
                                    End If

                                    ' añado
                                    lineaCabecera.Conceptos.Add(diferencia)

                                    ' The flat copy carries person and header ids and feeds only
                                    ' the budget-line totals built at the end.
                                    AñadeDiferenciaConcepto(LineasDiferenciaConceptos, CabNomOri.PERSONAS.APELLIDOSNOMBRE, CabNomOri.IDPERSONA, CabNomOri.IDNOMINATRABAJADOR, CabNomDes.IDNOMINATRABAJADOR, diferencia.AplicacionPresupuestaria, diferencia.NombreConcepto, diferencia.ImporteOrigen, diferencia.ImporteDestino, diferencia.DiferenciaConcepto)

                                Else
                                    'Miro si el concepto existe en la nómina destino
                                    Dim ExisteEnDestino As Boolean
                                    ' Count converts to Boolean, so any matching line, even one
                                    ' with zero remuneration, counts as existing in destination.
                                    ExisteEnDestino =
                                    (From tl In CabNomDes.NOMINATRABAJADORLINEA Where tl.IDCONCEPTOGENERAL = LineaConConcepto.IDCONCEPTOGENERAL).Count
                                    ' The concept has nonzero remuneration in origin and no line
                                    ' at all in destination. The destination amount is 0 and the
                                    ' difference equals the origin amount.
                                    If Not ExisteEnDestino Then
                                        'si el concepto no existe en destino
                                        Dim difLinea As New DiferenciaConceptos
                                        Dim SaldoOriFinal = (From x In (CabNomOri.NOMINATRABAJADORLINEA.Where(Function(x) x.IDCONCEPTOGENERAL = ConceptoOrigen.First.IDCONCEPTOGENERAL)) Select Math.Round(x.TOTALRETRIBUCIONES, 2, MidpointRounding.AwayFromZero)).Sum
                                        difLinea.ApellidosNombre = CabNomOri.PERSONAS.APELLIDOSNOMBRE
                                        difLinea.AplicacionPresupuestaria = LineaConConcepto.APLICACIONPRESUPUESTARIA.Trim
                                        difLinea.NombreConcepto = LineaConConcepto.CONCEPTOSGENERALES.DESCRIPCION.Trim
                                        difLinea.ImporteOrigen = Convert.ToDouble(SaldoOriFinal)
                                        difLinea.ImporteDestino = 0
                                        difLinea.DiferenciaConcepto = Convert.ToDouble(SaldoOriFinal)

                                        difLinea.Causa = "CONCEPTO NUEVO"
                                        difLinea.idconceptogeneral = ConceptoOrigen.First.IDCONCEPTOGENERAL
                                        ' añado
                                        lineaCabecera.Conceptos.Add(difLinea)

                                        AñadeDiferenciaConcepto(LineasDiferenciaConceptos, CabNomOri.PERSONAS.APELLIDOSNOMBRE, CabNomOri.IDPERSONA, CabNomOri.IDNOMINATRABAJADOR, CabNomDes.IDNOMINATRABAJADOR, difLinea.AplicacionPresupuestaria, difLinea.NombreConcepto, difLinea.ImporteOrigen, difLinea.ImporteDestino, difLinea.DiferenciaConcepto)

                                    End If

                                End If

                            Next

                        End If
                    Else
                        'recorro las líneas de origen y saco todos los conceptos
                        Dim NominasOrigen = CabNomOri.NOMINATRABAJADORLINEA.Where(Function(x) x.TOTALRETRIBUCIONES <> 0).GroupBy(Function(x) x.IDCONCEPTOGENERAL).ToList

                        For Each NominaOri In NominasOrigen

                            Dim LineaNomina As NOMINATRABAJADORLINEA
                            LineaNomina = CabNomOri.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = NominaOri.First.IDCONCEPTOGENERAL)

                            Dim Diferencia As New DiferenciaConceptos
                            Dim SaldoOri = (From x In CabNomOri.NOMINATRABAJADORLINEA Where x.IDCONCEPTOGENERAL = LineaNomina.IDCONCEPTOGENERAL Select Math.Round(x.TOTALRETRIBUCIONES, 2, MidpointRounding.AwayFromZero)).Sum

                            Diferencia.ApellidosNombre = CabNomOri.PERSONAS.APELLIDOSNOMBRE
                            Diferencia.AplicacionPresupuestaria = LineaNomina.APLICACIONPRESUPUESTARIA.Trim
                            ' The name comes from the payroll line's DESCRIPCIONCONCEPTO, not from
                            ' CONCEPTOSGENERALES.
                            Diferencia.NombreConcepto = LineaNomina.DESCRIPCIONCONCEPTO.Trim
                            Diferencia.ImporteOrigen = Convert.ToDouble(SaldoOri)
                            Diferencia.ImporteDestino = 0
                            Diferencia.DiferenciaConcepto = Convert.ToDouble(SaldoOri)
                            ' This takes the most recent position by FECHAINICIO. First throws
                            ' when the person has no positions, and the whole comparison then
                            ' fails through the outer Catch.
                            Dim PuestoAlta = (From x In CabNomOri.PERSONAS.PUESTOSTRABAJO Order By x.FECHAINICIO Descending).First
                            ' This counts the person's positions that start inside the origin
                            ' payroll period. Exactly one such start is reported as a hire on the
                            ' latest position's date. Otherwise a position starting on FECHAALTA
                            ' is reported as a hire followed by a change of post, and with neither
                            ' the Causa stays empty.
                            Dim CountPersonaAlta As Integer = (From x In CabNomOri.PERSONAS.PUESTOSTRABAJO Where x.FECHAINICIO >= CabNomOri.NOMINAS.FECHAINICIO And x.FECHAINICIO <= CabNomOri.NOMINAS.FECHAFIN).Count
                            If CountPersonaAlta = 1 Then
                                Diferencia.Causa = "PERSONA DADA DE ALTA el " & PuestoAlta.FECHAINICIO.Value.Day.ToString.PadLeft(2, "0") & "/" & PuestoAlta.FECHAINICIO.Value.Month.ToString.PadLeft(2, "0") & "/" & PuestoAlta.FECHAINICIO.Value.Year.ToString & " como " & PuestoAlta.TIPOSPUESTOSTRABAJO.DESCRIPCION
                            ElseIf (From x In CabNomOri.PERSONAS.PUESTOSTRABAJO Where x.FECHAINICIO = CabNomOri.PERSONAS.FECHAALTA).Any Then
                                Dim PuestoPrimerMes As PUESTOSTRABAJO = (From x In CabNomOri.PERSONAS.PUESTOSTRABAJO Where x.FECHAINICIO = CabNomOri.PERSONAS.FECHAALTA).First
                                Diferencia.Causa = "PERSONA DADA DE ALTA el " & PuestoPrimerMes.FECHAINICIO.Value.Day.ToString.PadLeft(2, "0") & "/" & PuestoPrimerMes.FECHAINICIO.Value.Month.ToString.PadLeft(2, "0") & "/" & PuestoPrimerMes.FECHAINICIO.Value.Year.ToString & " como " & PuestoPrimerMes.TIPOSPUESTOSTRABAJO.DESCRIPCION & " y cambia de puesto en el mes "

                            End If
                            Diferencia.idconceptogeneral = LineaNomina.IDCONCEPTOGENERAL
                            ' añado
                            lineaCabecera.Conceptos.Add(Diferencia)

                            AñadeDiferenciaConcepto(LineasDiferenciaConceptos, CabNomOri.PERSONAS.APELLIDOSNOMBRE, CabNomOri.IDPERSONA, CabNomOri.IDNOMINATRABAJADOR, 0, Diferencia.AplicacionPresupuestaria, Diferencia.NombreConcepto, Diferencia.ImporteOrigen, Diferencia.ImporteDestino, Diferencia.DiferenciaConcepto)

                        Next

                    End If

                    ' A header is added only when it gathered at least one concept, so people
                    ' without differences do not appear.
                    If lineaCabecera.Conceptos.Count > 0 Then
                        resultado.Cabeceras.Add(lineaCabecera)
                    End If
                Next

                'recorro la nomina de destino para ver los que están de mas
                For Each CabNomDes In NominaDestino

                    ' Destination-only headers get a name but no Nif.
                    lineaCabecera = New Cabecera

                    lineaCabecera.Nombre = CabNomDes.PERSONAS.APELLIDOSNOMBRE

                    Dim CabExiste As Boolean = False

                    Dim conExiste As Integer
                    ' A zero count means the person is in the destination payroll but not in the
                    ' origin one, so every nonzero destination concept is listed.
                    conExiste = (From x In bd.NOMINATRABAJADORCABECERA Where x.IDNOMINA = idNominaOrigen And x.IDPERSONA = CabNomDes.IDPERSONA And x.ESLIQUIDACIONDIPUTADO = esliquidacion).Count

                    'miro si la cabecera existe en la nomina origen
                    If conExiste = 0 Then

                        'busco si ya tenemos una cabecera de esta persona
                        If resultado.Cabeceras.Where(Function(x) x.Nombre = CabNomDes.PERSONAS.APELLIDOSNOMBRE).Count <> 0 Then
                            lineaCabecera = resultado.Cabeceras.Where(Function(x) x.Nombre = CabNomDes.PERSONAS.APELLIDOSNOMBRE).First
                            CabExiste = True
                        End If

                        'recorro las líneas de destino y saco todos los conceptos
                        Dim NominasDestino = CabNomDes.NOMINATRABAJADORLINEA.Where(Function(x) x.TOTALRETRIBUCIONES <> 0).GroupBy(Function(x) x.IDCONCEPTOGENERAL).ToList

                        For Each NominaDes In NominasDestino

                            Dim LineaNomina As NOMINATRABAJADORLINEA
                            LineaNomina = CabNomDes.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = NominaDes.First.IDCONCEPTOGENERAL)

                            Dim SaldoDes = (From x In CabNomDes.NOMINATRABAJADORLINEA Where x.IDCONCEPTOGENERAL = LineaNomina.IDCONCEPTOGENERAL Select Math.Round(x.TOTALRETRIBUCIONES, 2, MidpointRounding.AwayFromZero)).Sum

                            Dim Diferencia As New DiferenciaConceptos
                            Diferencia.ApellidosNombre = CabNomDes.PERSONAS.APELLIDOSNOMBRE
                            Diferencia.AplicacionPresupuestaria = LineaNomina.APLICACIONPRESUPUESTARIA.Trim
                            Diferencia.NombreConcepto = LineaNomina.DESCRIPCIONCONCEPTO.Trim
                            Diferencia.ImporteOrigen = 0
                            Diferencia.ImporteDestino = Convert.ToDouble(SaldoDes)
                            ' A concept only in destination gives a negative difference. For
                            ' example, destination 300.00 gives -300.00.
                            Diferencia.DiferenciaConcepto = Convert.ToDouble(-SaldoDes)
                            Diferencia.idconceptogeneral = LineaNomina.IDCONCEPTOGENERAL
                            ' The leaver text is written only when FECHABAJA has a value. It adds
                            ' the CAUSABAJA description only when IDCAUSADEBAJA is set, and
                            ' otherwise Causa stays empty.
                            If CabNomDes.PERSONAS.FECHABAJA IsNot Nothing Then
                                If CabNomDes.PERSONAS.FECHABAJA.Value.Year > 0 And Not esliquidacion Then
                                    If CabNomDes.PERSONAS.IDCAUSADEBAJA IsNot Nothing Then
                                        Diferencia.Causa = "PERSONA DADA DE BAJA el " & CabNomDes.PERSONAS.FECHABAJA.Value.Day.ToString.PadLeft(2, "0") & "/" & CabNomDes.PERSONAS.FECHABAJA.Value.Month.ToString.PadLeft(2, "0") & "/" & CabNomDes.PERSONAS.FECHABAJA.Value.Year.ToString & " por CAUSA: " & CabNomDes.PERSONAS.CAUSABAJA.DESCRIPCION
                                    Else
                                        Diferencia.Causa = "PERSONA DADA DE BAJA el " & CabNomDes.PERSONAS.FECHABAJA.Value.Day.ToString.PadLeft(2, "0") & "/" & CabNomDes.PERSONAS.FECHABAJA.Value.Month.ToString.PadLeft(2, "0") & "/" & CabNomDes.PERSONAS.FECHABAJA.Value.Year.ToString
                                    End If
                                End If
                            End If
                            ' añado
                            lineaCabecera.Conceptos.Add(Diferencia)

                            ' The person has no origin header, so the origin header id is 0.
                            AñadeDiferenciaConcepto(LineasDiferenciaConceptos, CabNomDes.PERSONAS.APELLIDOSNOMBRE, CabNomDes.IDPERSONA, 0, CabNomDes.IDNOMINATRABAJADOR, Diferencia.AplicacionPresupuestaria, Diferencia.NombreConcepto, Diferencia.ImporteOrigen, Diferencia.ImporteDestino, Diferencia.DiferenciaConcepto)
                        Next

                        If lineaCabecera.Conceptos.Count > 0 And Not CabExiste Then
                            resultado.Cabeceras.Add(lineaCabecera)
                        End If
                    Else

                        'busco la cabecera de origen para buscar los conceptos que no tiene
                        Dim CabNomOri As NOMINATRABAJADORCABECERA

                        ' First cannot run out here, because conExiste was nonzero for the same
                        ' filter.
                        CabNomOri = (From x In bd.NOMINATRABAJADORCABECERA Where x.IDNOMINA = idNominaOrigen And x.IDPERSONA = CabNomDes.IDPERSONA And x.ESLIQUIDACIONDIPUTADO = esliquidacion).First

                        'recorro las líneas de destino y saco todos los conceptos
                        Dim NominasDestino = CabNomDes.NOMINATRABAJADORLINEA.Where(Function(x) x.TOTALRETRIBUCIONES <> 0).GroupBy(Function(x) x.IDCONCEPTOGENERAL).ToList

                        For Each NominaDes In NominasDestino

                            Dim LineaConConcepto As NOMINATRABAJADORLINEA
                            LineaConConcepto = CabNomDes.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = NominaDes.First.IDCONCEPTOGENERAL)

                            Dim conExisteCab As Integer
                            ' Any origin line with this concept, even one with zero remuneration,
                            ' counts as present. Only concepts wholly absent from origin are
                            ' reported.
                            conExisteCab = (From x In CabNomOri.NOMINATRABAJADORLINEA Where x.IDCONCEPTOGENERAL = LineaConConcepto.IDCONCEPTOGENERAL).Count

                            If conExisteCab = 0 Then
                                Dim SaldoDes = (From x In CabNomDes.NOMINATRABAJADORLINEA Where x.IDCONCEPTOGENERAL = LineaConConcepto.IDCONCEPTOGENERAL Select Math.Round(x.TOTALRETRIBUCIONES, 2, MidpointRounding.AwayFromZero)).Sum

                                'busco si ya tenemos una cabecera de esta persona
                                If resultado.Cabeceras.Where(Function(x) x.Nombre = CabNomDes.PERSONAS.APELLIDOSNOMBRE).Count <> 0 Then
                                    lineaCabecera = resultado.Cabeceras.Where(Function(x) x.Nombre = CabNomDes.PERSONAS.APELLIDOSNOMBRE).First
                                    CabExiste = True
                                End If

                                Dim Diferencia As New DiferenciaConceptos
                                Diferencia.ApellidosNombre = CabNomDes.PERSONAS.APELLIDOSNOMBRE
                                Diferencia.AplicacionPresupuestaria = LineaConConcepto.APLICACIONPRESUPUESTARIA.Trim
                                Diferencia.NombreConcepto = LineaConConcepto.DESCRIPCIONCONCEPTO.Trim
                                Diferencia.ImporteOrigen = 0
                                Diferencia.ImporteDestino = Convert.ToDouble(SaldoDes)
                                Diferencia.DiferenciaConcepto = Convert.ToDouble(-SaldoDes)
                                Diferencia.idconceptogeneral = LineaConConcepto.IDCONCEPTOGENERAL
                                ' añado
                                lineaCabecera.Conceptos.Add(Diferencia)

                                AñadeDiferenciaConcepto(LineasDiferenciaConceptos, CabNomDes.PERSONAS.APELLIDOSNOMBRE, CabNomDes.IDPERSONA, CabNomOri.IDNOMINATRABAJADOR, CabNomDes.IDNOMINATRABAJADOR, Diferencia.AplicacionPresupuestaria, Diferencia.NombreConcepto, Diferencia.ImporteOrigen, Diferencia.ImporteDestino, Diferencia.DiferenciaConcepto)
                            End If
                        Next

                        If lineaCabecera.Conceptos.Count > 0 And Not CabExiste Then
                            resultado.Cabeceras.Add(lineaCabecera)
                        End If
                    End If

                Next
            Else
                'Comparo las incidencias de las nominas de altos cargos
                resultado.TipoDeListado = "INCIDENCIAS :"

                'recorro para añadir las diferencias en que la nomina de destino 
                For Each CabNomOri In NominaOrigen

                    Dim ExisteCabecera As Integer
                    ExisteCabecera = (From cab In bd.NOMINATRABAJADORCABECERA Where cab.IDNOMINA = idNominaDestino And cab.IDPERSONA = CabNomOri.IDPERSONA And cab.ESLIQUIDACIONDIPUTADO = esliquidacion).Count

                    If ExisteCabecera <> 0 Then

                        Dim CabNomDes As NOMINATRABAJADORCABECERA

                        CabNomDes = (From cab In bd.NOMINATRABAJADORCABECERA Where cab.IDNOMINA = idNominaDestino And cab.IDPERSONA = CabNomOri.IDPERSONA And cab.ESLIQUIDACIONDIPUTADO = esliquidacion).First

                    End If
                    'recorro para añadir las incidencias
                    '---------------------------------------------------------------

                    lineaCabecera = New Cabecera

                    lineaCabecera.Nif = CabNomOri.PERSONAS.NIF
                    lineaCabecera.Nombre = CabNomOri.PERSONAS.APELLIDOSNOMBRE

                    'recorro las inicidencias de la nomina de liquidacion para añadirlas a la lista
                    '------------------------------------------------------------------------------

                    Dim existeIncidencias As Boolean = (From i In CabNomOri.INCIDENCIAS Where i.ESDELIQUIDACION = True).Any

                    If existeIncidencias Then
                        'recorro las incdencias para añadirlas al grid de conceptos y ver por que motivo las personas
                        'al final no recuperan sus deudas

                        For Each incidencias In (From i In CabNomOri.INCIDENCIAS Where i.ESDELIQUIDACION = True).ToList.GroupBy(Function(x) x.PERSONAS.APELLIDOSNOMBRE)
                            For Each incidencia In incidencias.ToList
                                Dim difLinea As New DiferenciaConceptos
                                difLinea.ApellidosNombre = CabNomOri.PERSONAS.APELLIDOSNOMBRE
                                ' The budget line comes from the concept's
                                ' APLICACIONPRESUPUESTARIAALTOSCARGOS, not from a payroll line.
                                difLinea.AplicacionPresupuestaria = incidencia.CONCEPTOSGENERALES.APLICACIONPRESUPUESTARIAALTOSCARGOS.Trim
                                difLinea.NombreConcepto = incidencia.CONCEPTOSGENERALES.DESCRIPCION.Trim
                                ' The amount is CANTIDAD times IMPORTE, rounded to 2 decimals away
                                ' from zero, for example 2 × 15.50 = 31.00. Destination is always
                                ' 0, so the difference equals that amount.
                                difLinea.ImporteOrigen = Convert.ToDouble(Math.Round(CDec(incidencia.CANTIDAD * incidencia.IMPORTE), 2, MidpointRounding.AwayFromZero))
                                difLinea.ImporteDestino = 0
                                difLinea.DiferenciaConcepto = Convert.ToDouble(Math.Round(CDec(incidencia.CANTIDAD * incidencia.IMPORTE), 2, MidpointRounding.AwayFromZero))
                                difLinea.Causa = incidencia.TEXTO
                                difLinea.idconceptogeneral = incidencia.CONCEPTOSGENERALES.IDCONCEPTOSGENERALES
                                lineaCabecera.Conceptos.Add(difLinea)
                            Next
                        Next

                    End If

                    If lineaCabecera.Conceptos.Count > 0 Then
                        resultado.Cabeceras.Add(lineaCabecera)
                    End If

                Next
            End If

            ' Totals are grouped by budget line. NombreConcepto comes from the first row of each
            ' group only, so it names one concept of possibly several. For example, rows of 50.00
            ' and -20.00 on the same line give a DiferenciaConcepto of 30.00.
            For Each cn In LineasDiferenciaConceptos.GroupBy(Function(c) c.AplicacionPresupuestaria)
                Dim linesum As New DiferenciaConceptos
                linesum.AplicacionPresupuestaria = cn.First.AplicacionPresupuestaria.Trim
                linesum.NombreConcepto = cn.First.NombreConcepto.Trim

                linesum.ImporteOrigen = (From id In cn Select id.ImporteOrigen).Sum
                linesum.ImporteDestino = (From id In cn Select id.ImporteDestino).Sum
                linesum.DiferenciaConcepto = (From id In cn Select id.DiferenciaConcepto).Sum
                resultado.TotalesAplicacion.Add(linesum)
            Next
            Return resultado
        Catch ex As Exception
            ' The exception is rethrown as a plain Exception with the stack trace appended to the
            ' message, because the caller only shows ex.Message.
            Throw New Exception(ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Function

    ''' <summary>
    ''' Builds one flat difference row with person and header ids and adds it to the list. A header
    ''' id of 0 means the person has no header in that payroll.
    ''' </summary>
    Public Shared Sub AñadeDiferenciaConcepto(LineasDiferenciaConceptos As List(Of DiferenciaConceptos), ApellidosNombre As String, IDPERSONA As Integer, idNomOri As Integer, idNomDes As Integer,
                                       AplicacionPresupuestaria As String, DescripcionConcepto As String,
                                       ImporteOrigen As Double, ImporteDestino As Double, Diferencia As Double)
        Try
            Dim difLinea As New DiferenciaConceptos
            difLinea.ApellidosNombre = ApellidosNombre
            difLinea.IdPersona = IDPERSONA
            difLinea.IdNominaTrabajadorCabeceraOrigen = idNomOri
            difLinea.IdNominaTrabajadorCabeceraDestino = idNomDes
            difLinea.AplicacionPresupuestaria = AplicacionPresupuestaria.Trim
            difLinea.NombreConcepto = DescripcionConcepto.Trim
            difLinea.ImporteOrigen = ImporteOrigen
            difLinea.ImporteDestino = ImporteDestino
            difLinea.DiferenciaConcepto = Diferencia

            LineasDiferenciaConceptos.Add(difLinea)
        Catch ex As Exception
            ' Only the message is kept when rethrowing.
            Throw New Exception(ex.Message)
        End Try
    End Sub
End Class
