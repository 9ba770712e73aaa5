Imports System.Data.Objects

Imports bdParlamento
Imports zendaVex
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Grid

''' <summary>
''' This screen compares a monthly payroll with its closing payroll per worker. It writes the
''' differences as incidences of the destination payroll, tagged with IDNOMINAORIGEN so a later
''' run can replace them.
''' </summary>
Public Class ucRegularizacionNomina
    Implements IApCabLin

    Private bd As parlamentoEntities
    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Regularización de Nomina"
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
    Private WithEvents apCL As ApCabLin

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        Me.apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As ObjectContext Implements IApCabLin.ObtieneContexto
        ' Every query and save in this control goes through this context. It is created here,
        ' so ObtieneContexto must run before any other member uses bd.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Ninguno, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Access is governed by the AP.ADMINISTRATIVOS permission for the current user.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Return ""
    End Function

    Private Sub apCL_Cargado() Handles apCL.Cargado
        ' The standard save, delete, new and status items are hidden because this screen edits
        ' no single record. Its only action is the regularisation button.
        apCL.ContenedorCL.btGuardar.IsVisible = False
        apCL.ContenedorCL.btEliminar.IsVisible = False
        apCL.ContenedorCL.btNuevo.IsVisible = False
        apCL.ContenedorCL.siEstado.IsVisible = False

        Dim btRegularizar As New BarButtonItem
        btRegularizar.Name = "btRegularizar"
        btRegularizar.Glyph = New Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v23.2;component/GrayScaleImages/Arrows/Next_16x16.png"))
        btRegularizar.Hint = "Regularizar Nómina"
        btRegularizar.IsEnabled = True

        apCL.ContenedorCL.BarraBotones.Items.Add(btRegularizar)

        Dim ilGenerar As New BarButtonItemLink
        ilGenerar.Name = "ilGenerar"
        ' The link finds its item by name, so BarItemName must match btRegularizar.Name. The
        ' item has to be in BarraBotones.Items before the link is added to the first bar.
        ilGenerar.BarItemName = btRegularizar.Name
        apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Add(ilGenerar)
        ' The handler is attached in code because the button is created at run time.
        AddHandler btRegularizar.ItemClick, AddressOf Regularizar_ItemClick

    End Sub

    Private Sub Regularizar_ItemClick(sender As Object, e As ItemClickEventArgs)
        Dim Cadena As String = ""
        Try
            ' Both payrolls are required. DirectCast below expects the selected IDNOMINAS
            ' values to be boxed Integers.
            If cbNominaOrigen.EditValue Is Nothing Or cbNominaDestino.EditValue Is Nothing Then Throw New Exception("La nómina de origen y destino son obligatorias")
            Dim listaincidencias As New List(Of INCIDENCIAS)
            Dim IDNominaOrigen As Integer = DirectCast(cbNominaOrigen.EditValue, Integer)
            Dim IDNominaDestino As Integer = DirectCast(cbNominaDestino.EditValue, Integer)
            ' First raises an exception when the code is missing. The Catch below then shows
            ' it, and nothing is saved.
            Dim idTipoMutualidadSS As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "MUT.SS").IDENUMERACION
            ' Only headers of the origin payroll are taken that are not deputy settlements,
            ' have positive social security, and belong to the MUT.SS mutual. The lines and
            ' their concepts are loaded in the same query.
            Dim listaSSTrabajador As List(Of NOMINATRABAJADORCABECERA) = bd.NOMINATRABAJADORCABECERA.Include("NOMINATRABAJADORLINEA.CONCEPTOSGENERALES").Where(Function(x) x.IDNOMINA = IDNominaOrigen AndAlso (x.ESLIQUIDACIONDIPUTADO = False) AndAlso x.TOTALSEGURIDADSOCIAL > 0 AndAlso x.PERSONAS.IDMUTUA = idTipoMutualidadSS).ToList
            Dim idTipoTipoNominaAdelanto As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPONOM.S").IDENUMERACION
            ' These concepts are looked up by NOMBRE. A missing name stops the whole run
            ' through the Catch before anything is deleted or added.
            Dim idConceptoReduccionCuota As Integer = bd.CONCEPTOSGENERALES.First(Function(X) X.NOMBRE = "PREECOITACOM").IDCONCEPTOSGENERALES
            Dim idConceptoReduccionCuotaTelevenda As Integer = bd.CONCEPTOSGENERALES.First(Function(X) X.NOMBRE = "PREPORDIRREENIT").IDCONCEPTOSGENERALES

            Dim TotalCabeceraPar As Double = 0
            Dim TotalCabeceraImpar As Double = 0
            Dim TotalLineasPar As Double = 0
            Dim TotalLineasImpar As Double = 0

            Dim numAnyoDevengoOrigen As Integer
            Dim numMesDevengoOrigen As Integer

            ' Despite its name, nominaorigen is loaded with IDNominaDestino, so every
            ' incidence created below is stamped with the destination payroll's MES and AÑO,
            ' not the origin's.
            Dim nominaorigen As NOMINAS = bd.NOMINAS.First(Function(x) x.IDNOMINAS = IDNominaDestino)
            '1ero leo la nomina origen para obtener mes y año origen
            With bd.NOMINAS.First(Function(x) x.IDNOMINAS = IDNominaOrigen)
                ' The origin payroll's month and year select which closing payroll is
                ' compared.
                numMesDevengoOrigen = .MES
                numAnyoDevengoOrigen = .AÑO
            End With

            ' ''Luego procedo a borrar las incidencias creadas previamente por la regularización
            Dim incidenciasExistentes = bd.INCIDENCIAS.Where(Function(na) (na.IDNOMINA = IDNominaDestino And na.IDNOMINAORIGEN = IDNominaOrigen)).ToList
            ' This deletes every incidence earlier created for this same origin and
            ' destination pair, so running the screen again replaces the previous result
            ' instead of adding to it. The deletions are only sent to the database by the
            ' single SaveChanges at the end, together with the new incidences.
            If incidenciasExistentes.Count > 0 Then
                For Each na In incidenciasExistentes
                    bd.DeleteObject(na)
                Next
            End If

            ' Every social-security difference incidence uses the RESS concept, both here and
            ' in the second pass.
            Dim conceptoExport = bd.CONCEPTOSGENERALES.First(Function(x) x.NOMBRE = "RESS")
            'incluimos la incidencia del adelanto S.S.

            'Leo todas las ssTrabajadores de la nómina de cierre
            Dim listaSSTrabajadorCierre As List(Of NOMINATRABAJADORCABECERA) = bd.NOMINATRABAJADORCABECERA.Include("NOMINATRABAJADORLINEA.CONCEPTOSGENERALES").Where(Function(x) x.NOMINAS.IDTIPO = idTipoTipoNominaAdelanto AndAlso x.NOMINAS.MES = numMesDevengoOrigen AndAlso x.NOMINAS.AÑO = numAnyoDevengoOrigen AndAlso x.ESLIQUIDACIONDIPUTADO = False AndAlso x.TOTALSEGURIDADSOCIAL > 0 AndAlso x.PERSONAS.IDMUTUA = idTipoMutualidadSS).ToList

            Dim listaCierre As List(Of NOMINATRABAJADORCABECERA)
            Dim importeCierre As Double
            Dim importeMensualidad As Double

            For Each cabE In listaSSTrabajador
                ' Cadena keeps the name of the worker being processed, so an error message
                ' points to the record that failed.
                Cadena = cabE.PERSONAS.APELLIDOSNOMBRE
                If (cabE.PERSONAS.TIPOPERSONALDESCRIPCION.Trim <> "ASIGNACION TEMPORAL") Then 'las asignaciones temporales que se sacan los recibos directamente en el siltra se hacen solo para un trabajador y no hay que buscar las incidencias o la cabecera de la mensualidad
                    ' The monthly social-security amount is the sum of TOTALDEDUCCIONES over
                    ' lines whose concept TIPO is "CM". The closing side below is computed the
                    ' same way, so both amounts stay comparable.
                    importeMensualidad = cabE.NOMINATRABAJADORLINEA.Where(Function(x) x.CONCEPTOSGENERALES.TIPO = "CM").Sum(Function(x) x.TOTALDEDUCCIONES)
                    'Buscamos el trabajador en la nómina de cierre
                    listaCierre = listaSSTrabajadorCierre.Where(Function(x) x.IDPERSONA = cabE.IDPERSONA).ToList
                    ' importeCierre falls back to 0 when the worker has no header in the
                    ' closing payroll.
                    If listaCierre.Count = 0 Then
                        importeCierre = 0
                    Else
                        importeCierre = listaCierre.First.NOMINATRABAJADORLINEA.Where(Function(x) x.CONCEPTOSGENERALES.TIPO = "CM").Sum(Function(x) x.TOTALDEDUCCIONES)
                    End If

                    Dim incSS As Boolean = (importeCierre <> importeMensualidad) And listaCierre.Count > 0 And listaCierre.First.TOTALDEVENGADO > 0
                    ' Or does not short-circuit in Visual Basic, so every operand here is
                    ' evaluated, including the ones on listaCierre.First.
                    Dim incConceptos As Boolean = cabE.PERIODOSSILTRA.Any(Function(x) x.TIPOPERIODOSTRAMOS.DESCRIPCION.Contains("Enfermedad")) Or cabE.PERIODOSSILTRA.Any(Function(x) x.TIPOPERIODOSTRAMOS.DESCRIPCION.Contains("Accidente")) Or (listaCierre.First.PERIODOSSILTRA.Any(Function(x) x.TIPOPERIODOSTRAMOS.DESCRIPCION.Contains("Enfermedad"))) Or (cabE.SUMACONCEPTO500IMPORTE <> listaCierre.First.SUMACONCEPTO500IMPORTE) Or (listaCierre.First.PERIODOSSILTRA.Any(Function(x) x.TIPOPERIODOSTRAMOS.DESCRIPCION.Contains("Accidente")))
                    ' A RESS incidence needs both conditions. The CM deduction totals must
                    ' differ while the closing header has something accrued. There must also
                    ' be a sick-leave or accident period on either header, or
                    ' SUMACONCEPTO500IMPORTE must differ between them.
                    If incSS And incConceptos Then
                        Dim inca As New INCIDENCIAS
                        inca.CONCEPTOSGENERALES = conceptoExport
                        inca.IDNOMINA = IDNominaDestino
                        inca.PERSONAS = cabE.PERSONAS
                        inca.MESNOMINA = nominaorigen.MES
                        inca.AÑONOMINA = nominaorigen.AÑO
                        inca.CANTIDAD = 1
                        ' IMPORTE is closing minus monthly, rounded to cents with halves away
                        ' from zero. A negative result reduces the destination payroll. For
                        ' example, a closing total of 80.00 against a monthly total of 95.25
                        ' gives -15.25.
                        inca.IMPORTE = Math.Round(importeCierre - importeMensualidad, 2, MidpointRounding.AwayFromZero)
                        inca.IRPF = 0
                        inca.IRPFFICHA = True
                        inca.IDNOMINAORIGEN = IDNominaOrigen
                        inca.NOMINASEGURIDADSOCIAL = True
                        inca.NOMINANORMAL = True
                        inca.SUSTITUYECONCEPTO = False
                        inca.COTIZASEGURIDADSOCIAL = False
                        bd.INCIDENCIAS.AddObject(inca)
                        listaincidencias.Add(inca)
                    End If

                    'comprobamos si en la nómina de devengo de cierre hay periodos, en caso de que no haya miramos si en la nómina de abono sí que los hay porque puede ser un trabajador reincorporado y en la nómina de devengo no hay periodos.
                    Dim incConceptosPeriodos As Boolean = (listaCierre.First.TOTALDEVENGADO > 0) And (cabE.PERIODOSSILTRA.Any(Function(x) x.TIPOPERIODOSTRAMOS.DESCRIPCION.Contains("Enfermedad")) Or cabE.PERIODOSSILTRA.Any(Function(x) x.TIPOPERIODOSTRAMOS.DESCRIPCION.Contains("Accidente")) Or listaCierre.First.PERIODOSSILTRA.Any(Function(x) x.TIPOPERIODOSTRAMOS.DESCRIPCION.Contains("Enfermedad")) Or listaCierre.First.PERIODOSSILTRA.Any(Function(x) x.TIPOPERIODOSTRAMOS.DESCRIPCION.Contains("Accidente")))
                    ' The televenta reduction concept on either header is what triggers the
                    ' per-concept IT regularisation below.
                    Dim incIT As Boolean = cabE.NOMINATRABAJADORLINEA.Any(Function(x) x.IDCONCEPTOGENERAL = idConceptoReduccionCuotaTelevenda) Or (listaCierre.Count > 0 AndAlso listaCierre.First.NOMINATRABAJADORLINEA.Any(Function(x) x.IDCONCEPTOGENERAL = idConceptoReduccionCuotaTelevenda))
                    If incIT And incConceptosPeriodos Then
                        If cabE.NOMINATRABAJADORLINEA.Any(Function(x) x.IDCONCEPTOGENERAL = idConceptoReduccionCuotaTelevenda) Then
                            ' TotalCabeceraImpar takes the monthly amount of the televenta
                            ' concept and TotalLineasImpar takes the closing amount. Each is 0
                            ' when its header lacks the concept.
                            TotalCabeceraImpar = cabE.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = idConceptoReduccionCuotaTelevenda).TOTALRETRIBUCIONES
                        Else
                            TotalCabeceraImpar = 0
                        End If
                        If listaCierre IsNot Nothing AndAlso listaCierre.First.NOMINATRABAJADORLINEA.Any(Function(x) x.IDCONCEPTOGENERAL = idConceptoReduccionCuotaTelevenda) Then
                            TotalLineasImpar = listaCierre.First.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = idConceptoReduccionCuotaTelevenda).TOTALRETRIBUCIONES
                        Else
                            TotalLineasImpar = 0
                        End If

                        If TotalCabeceraImpar <> TotalLineasImpar Then
                            ' Only nonzero lines whose concept description contains "PRODUC"
                            ' or "SOCIA" and that are not extra-pay concepts are regularised.
                            ' Each one is compared with the same concept in the closing
                            ' header, which counts as 0 when absent.
                            For Each Concep In cabE.NOMINATRABAJADORLINEA.Where(Function(x) x.TOTALRETRIBUCIONES <> 0).ToList
                                If Concep.CONCEPTOSGENERALES.DESCRIPCION.Contains("PRODUC") Or Concep.CONCEPTOSGENERALES.DESCRIPCION.Contains("SOCIA") Then
                                    'Buscamos el mismo concepto
                                    If Concep.CONCEPTOSGENERALES.EXTRA = False Then
                                        'se trata de un concepto que no tiene paga extra 
                                        importeMensualidad = Concep.TOTALRETRIBUCIONES
                                        ' importeCierre is reset for each concept so that a
                                        ' value from the previous concept is never reused.
                                        importeCierre = 0
                                        If listaCierre.First.NOMINATRABAJADORLINEA.Any(Function(x) x.IDCONCEPTOGENERAL = Concep.IDCONCEPTOGENERAL) Then
                                            importeCierre = listaCierre.First.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = Concep.IDCONCEPTOGENERAL).TOTALRETRIBUCIONES
                                        End If

                                        If ((importeCierre <> importeMensualidad) And listaCierre.Count > 0) Then
                                            Dim inca As New INCIDENCIAS
                                            inca.CONCEPTOSGENERALES = Concep.CONCEPTOSGENERALES
                                            inca.TEXTO = "REGULARIZACION IT MES ANTERIOR"
                                            inca.IDNOMINA = IDNominaDestino
                                            inca.PERSONAS = cabE.PERSONAS
                                            inca.MESNOMINA = nominaorigen.MES
                                            inca.AÑONOMINA = nominaorigen.AÑO
                                            inca.CANTIDAD = 1
                                            inca.IMPORTE = Math.Round(importeCierre - importeMensualidad, 2, MidpointRounding.AwayFromZero)
                                            inca.IRPF = 0
                                            inca.IRPFFICHA = True
                                            inca.IDNOMINAORIGEN = IDNominaOrigen
                                            inca.NOMINASEGURIDADSOCIAL = True
                                            inca.NOMINANORMAL = True
                                            inca.SUSTITUYECONCEPTO = False
                                            inca.COTIZASEGURIDADSOCIAL = False
                                            bd.INCIDENCIAS.AddObject(inca)
                                            listaincidencias.Add(inca)
                                        End If

                                    End If

                                End If
                            Next

                            ' When the closing header has no televenta amount, its lines are
                            ' walked as well. This catches productivity and social concepts
                            ' that exist only in the closing payroll and were not reached by
                            ' the loop over the monthly lines.
                            If TotalLineasImpar = 0 Then
                                For Each Concep In listaCierre.First.NOMINATRABAJADORLINEA.Where(Function(x) x.TOTALRETRIBUCIONES <> 0).ToList
                                    If Concep.CONCEPTOSGENERALES.DESCRIPCION.Contains("PRODUC") Or Concep.CONCEPTOSGENERALES.DESCRIPCION.Contains("SOCIA") Then
                                        If Concep.CONCEPTOSGENERALES.EXTRA = False Then
                                            'se trata de un concepto que no tiene paga extra 
                                            importeCierre = Concep.TOTALRETRIBUCIONES
                                            ' The monthly amount counts as 0 when the monthly
                                            ' header lacks this concept.
                                            importeMensualidad = 0
                                            If cabE.NOMINATRABAJADORLINEA.Any(Function(x) x.IDCONCEPTOGENERAL = Concep.IDCONCEPTOGENERAL) Then
                                                importeMensualidad = cabE.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = Concep.IDCONCEPTOGENERAL).TOTALRETRIBUCIONES
                                            End If

                                            If ((importeCierre <> importeMensualidad) And listaCierre.Count > 0) Then
                                                Dim inca As New INCIDENCIAS
                                                inca.CONCEPTOSGENERALES = Concep.CONCEPTOSGENERALES
                                                inca.TEXTO = "REGULARIZACION IT MES ANTERIOR"
                                                inca.IDNOMINA = IDNominaDestino
                                                inca.PERSONAS = cabE.PERSONAS
                                                inca.MESNOMINA = nominaorigen.MES
                                                inca.AÑONOMINA = nominaorigen.AÑO
                                                inca.CANTIDAD = 1
                                                inca.IMPORTE = Math.Round(importeCierre - importeMensualidad, 2, MidpointRounding.AwayFromZero)
                                                inca.IRPF = 0
                                                inca.IRPFFICHA = True
                                                inca.IDNOMINAORIGEN = IDNominaOrigen
                                                inca.NOMINASEGURIDADSOCIAL = True
                                                inca.NOMINANORMAL = True
                                                inca.SUSTITUYECONCEPTO = False
                                                inca.COTIZASEGURIDADSOCIAL = False
                                                bd.INCIDENCIAS.AddObject(inca)
                                                listaincidencias.Add(inca)

                                            End If

                                        End If

                                    End If
                                Next

                            End If

                            'BUSCAMOS EL CONCEPTO INSS TELEVENTA, siempre que no hay primer parte hay que restar el concepto de reduccion cuota
                            If TotalCabeceraImpar = 0 Then
                                ' Reaching here with incIT true and the monthly header lacking
                                ' the televenta concept means the closing header carries it,
                                ' so this First finds a line. The monthly side counts as 0, so
                                ' the incidence is the whole closing amount.
                                importeCierre = listaCierre.First.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = idConceptoReduccionCuotaTelevenda).TOTALRETRIBUCIONES
                                importeMensualidad = 0
                                ' With the monthly side at 0, this holds whenever the closing
                                ' amount is nonzero.
                                If (importeCierre <> importeMensualidad) And listaCierre.Count > 0 Then
                                    Dim incaReduc As New INCIDENCIAS
                                    Dim concepto As CONCEPTOSGENERALES = bd.CONCEPTOSGENERALES.First(Function(x) x.IDCONCEPTOSGENERALES = idConceptoReduccionCuotaTelevenda)
                                    incaReduc.CONCEPTOSGENERALES = concepto
                                    incaReduc.TEXTO = "REGULARIZACION IT MES ANTERIOR"
                                    incaReduc.IDNOMINA = IDNominaDestino
                                    incaReduc.PERSONAS = cabE.PERSONAS
                                    incaReduc.MESNOMINA = nominaorigen.MES
                                    incaReduc.AÑONOMINA = nominaorigen.AÑO
                                    incaReduc.CANTIDAD = 1
                                    incaReduc.IMPORTE = Math.Round(importeCierre - importeMensualidad, 2, MidpointRounding.AwayFromZero)
                                    incaReduc.IRPF = 0
                                    incaReduc.IRPFFICHA = True
                                    incaReduc.IDNOMINAORIGEN = IDNominaOrigen
                                    incaReduc.NOMINASEGURIDADSOCIAL = True
                                    incaReduc.NOMINANORMAL = True
                                    incaReduc.SUSTITUYECONCEPTO = False
                                    incaReduc.COTIZASEGURIDADSOCIAL = False
                                    bd.INCIDENCIAS.AddObject(incaReduc)
                                    listaincidencias.Add(incaReduc)
                                End If

                                'BUSCAMOS EL CONCEPTO INSS, siempre que no hay primer parte hay que restar el concepto de reduccion cuota
                                If listaCierre.First.NOMINATRABAJADORLINEA.Any(Function(x) x.IDCONCEPTOGENERAL = idConceptoReduccionCuota) Then
                                    importeCierre = listaCierre.First.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = idConceptoReduccionCuota).TOTALRETRIBUCIONES
                                    importeMensualidad = 0
                                    If (importeCierre <> importeMensualidad) And listaCierre.Count > 0 Then
                                        Dim incaReduc As New INCIDENCIAS
                                        Dim concepto As CONCEPTOSGENERALES = bd.CONCEPTOSGENERALES.First(Function(x) x.IDCONCEPTOSGENERALES = idConceptoReduccionCuota)
                                        incaReduc.CONCEPTOSGENERALES = concepto
                                        incaReduc.TEXTO = "REGULARIZACION IT MES ANTERIOR"
                                        incaReduc.IDNOMINA = IDNominaDestino
                                        incaReduc.PERSONAS = cabE.PERSONAS
                                        incaReduc.MESNOMINA = nominaorigen.MES
                                        incaReduc.AÑONOMINA = nominaorigen.AÑO
                                        incaReduc.CANTIDAD = 1
                                        incaReduc.IMPORTE = Math.Round(importeCierre - importeMensualidad, 2, MidpointRounding.AwayFromZero)
                                        incaReduc.IRPF = 0
                                        incaReduc.IRPFFICHA = True
                                        incaReduc.IDNOMINAORIGEN = IDNominaOrigen
                                        incaReduc.NOMINASEGURIDADSOCIAL = True
                                        incaReduc.NOMINANORMAL = True
                                        incaReduc.SUSTITUYECONCEPTO = False
                                        incaReduc.COTIZASEGURIDADSOCIAL = False
                                        bd.INCIDENCIAS.AddObject(incaReduc)
                                        listaincidencias.Add(incaReduc)
                                    End If

                                End If
                            End If
                        End If

                    End If

                End If

            Next

            'ahora obtendremos todas las incidencias de aquellos trabajadores SS que cobran por la nómina de cierre y que lleven la parte de baja al inicio de la mensualidad y tengan importes distintos de IT tanto por incidencias como por conceptos de IT
            For Each cabRev In listaSSTrabajadorCierre
                If (cabRev.PERSONAS.TIPOPERSONALDESCRIPCION.Trim <> "ASIGNACION TEMPORAL") Then
                    Cadena = cabRev.PERSONAS.APELLIDOSNOMBRE
                    Dim incSS As Boolean = (cabRev.TOTALDEVENGADO > 0) And (cabRev.PERIODOSSILTRA.Any(Function(x) x.TIPOPERIODOSTRAMOS.DESCRIPCION.Contains("Enfermedad")) Or cabRev.PERIODOSSILTRA.Any(Function(x) x.TIPOPERIODOSTRAMOS.DESCRIPCION.Contains("Accidente")) Or listaSSTrabajador.First.PERIODOSSILTRA.Any(Function(x) x.TIPOPERIODOSTRAMOS.DESCRIPCION.Contains("Enfermedad")) Or listaSSTrabajador.First.PERIODOSSILTRA.Any(Function(x) x.TIPOPERIODOSTRAMOS.DESCRIPCION.Contains("Accidente")))

                    ' This branch is for workers who are in the closing payroll but not in the
                    ' monthly one. Their monthly side counts as 0, so the RESS incidence is
                    ' the full closing quota. For example, a closing CM deduction total of
                    ' 230.40 gives IMPORTE 230.40.
                    If Not listaSSTrabajador.Any(Function(x) x.IDPERSONA = cabRev.IDPERSONA) Then
                        'ahora calculo el total cuota regularizar
                        importeCierre = cabRev.NOMINATRABAJADORLINEA.Where(Function(x) x.CONCEPTOSGENERALES.TIPO = "CM").Sum(Function(x) x.TOTALDEDUCCIONES)
                        ' TotalCabNO is inferred as Integer 0 and is used as the monthly
                        ' amount for a worker who has none.
                        Dim TotalCabNO = 0
                        If (importeCierre <> TotalCabNO) Then
                            Dim inca As New INCIDENCIAS
                            inca.CONCEPTOSGENERALES = conceptoExport
                            inca.IDNOMINA = IDNominaDestino
                            inca.PERSONAS = cabRev.PERSONAS
                            inca.MESNOMINA = nominaorigen.MES
                            inca.AÑONOMINA = nominaorigen.AÑO
                            inca.CANTIDAD = 1
                            inca.IMPORTE = Math.Round(importeCierre - TotalCabNO, 2, MidpointRounding.AwayFromZero)
                            inca.IRPF = 0
                            inca.IRPFFICHA = True
                            inca.IDNOMINAORIGEN = IDNominaOrigen
                            inca.NOMINASEGURIDADSOCIAL = True
                            inca.NOMINANORMAL = True
                            inca.SUSTITUYECONCEPTO = False
                            inca.COTIZASEGURIDADSOCIAL = False
                            bd.INCIDENCIAS.AddObject(inca)
                            listaincidencias.Add(inca)
                        End If

                        If cabRev.NOMINATRABAJADORLINEA.Any(Function(x) x.IDCONCEPTOGENERAL = idConceptoReduccionCuotaTelevenda) Then
                            ' TotalCabeceraImpar is forced to 0, so the comparison below holds
                            ' whenever the closing televenta amount is nonzero. Each
                            ' qualifying closing concept is then emitted at its full amount.
                            TotalCabeceraImpar = 0
                            TotalLineasImpar = cabRev.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = idConceptoReduccionCuotaTelevenda).TOTALRETRIBUCIONES
                            If TotalCabeceraImpar <> TotalLineasImpar Then
                                For Each Concep In cabRev.NOMINATRABAJADORLINEA.Where(Function(x) x.TOTALRETRIBUCIONES <> 0).ToList
                                    If Concep.CONCEPTOSGENERALES.DESCRIPCION.Contains("PRODUC") Or Concep.CONCEPTOSGENERALES.DESCRIPCION.Contains("SOCIA") Then
                                        If Concep.CONCEPTOSGENERALES.EXTRA = False Then
                                            importeCierre = Concep.TOTALRETRIBUCIONES
                                            If (importeCierre <> TotalCabNO) And listaCierre.Count > 0 Then
                                                Dim inca As New INCIDENCIAS
                                                inca.CONCEPTOSGENERALES = Concep.CONCEPTOSGENERALES
                                                inca.TEXTO = "REGULARIZACION IT MES ANTERIOR"
                                                inca.IDNOMINA = IDNominaDestino
                                                inca.PERSONAS = cabRev.PERSONAS
                                                inca.MESNOMINA = nominaorigen.MES
                                                inca.AÑONOMINA = nominaorigen.AÑO
                                                inca.CANTIDAD = 1
                                                inca.IMPORTE = Math.Round(importeCierre - TotalCabNO, 2, MidpointRounding.AwayFromZero)
                                                inca.IRPF = 0
                                                inca.IRPFFICHA = True
                                                inca.IDNOMINAORIGEN = IDNominaOrigen
                                                inca.NOMINASEGURIDADSOCIAL = True
                                                inca.NOMINANORMAL = True
                                                inca.SUSTITUYECONCEPTO = False
                                                inca.COTIZASEGURIDADSOCIAL = False
                                                bd.INCIDENCIAS.AddObject(inca)
                                                listaincidencias.Add(inca)
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If

                    Else
                        ' This branch is for workers present in both payrolls. Lines are
                        ' counted without extra-pay concepts, zero amounts and the two quota
                        ' reduction concepts. Only when those counts differ are the closing
                        ' lines emitted, each at its full amount.
                        If incSS Then
                            Dim cabMensualidad As NOMINATRABAJADORCABECERA = listaSSTrabajador.First(Function(x) x.IDPERSONA = cabRev.IDPERSONA)
                            Dim numLineasMensualidad As Integer = cabMensualidad.NOMINATRABAJADORLINEA.Where(Function(x) x.TOTALRETRIBUCIONES <> 0 And Not x.CONCEPTOSGENERALES.EXTRA And x.IDCONCEPTOGENERAL <> idConceptoReduccionCuota And x.IDCONCEPTOGENERAL <> idConceptoReduccionCuotaTelevenda).Count
                            Dim numLineasCierre As Integer = cabRev.NOMINATRABAJADORLINEA.Where(Function(x) x.TOTALRETRIBUCIONES <> 0 And Not x.CONCEPTOSGENERALES.EXTRA And x.IDCONCEPTOGENERAL <> idConceptoReduccionCuota And x.IDCONCEPTOGENERAL <> idConceptoReduccionCuotaTelevenda).Count
                            If numLineasMensualidad <> numLineasCierre Then
                                For Each Concep In cabRev.NOMINATRABAJADORLINEA.Where(Function(x) x.TOTALRETRIBUCIONES <> 0 And Not x.CONCEPTOSGENERALES.EXTRA And x.IDCONCEPTOGENERAL <> idConceptoReduccionCuota And x.IDCONCEPTOGENERAL <> idConceptoReduccionCuotaTelevenda).ToList
                                    Dim TotalLineaNO = 0
                                    If Concep.CONCEPTOSGENERALES.DESCRIPCION.Contains("PRODUC") Or Concep.CONCEPTOSGENERALES.DESCRIPCION.Contains("SOCIA") Then
                                        If Concep.CONCEPTOSGENERALES.EXTRA = False Then
                                            importeCierre = Concep.TOTALRETRIBUCIONES
                                            If (importeCierre <> TotalLineaNO) And listaCierre.Count > 0 Then
                                                Dim inca As New INCIDENCIAS
                                                inca.CONCEPTOSGENERALES = Concep.CONCEPTOSGENERALES
                                                inca.TEXTO = "REGULARIZACION IT MES ANTERIOR"
                                                inca.IDNOMINA = IDNominaDestino
                                                inca.PERSONAS = cabRev.PERSONAS
                                                inca.MESNOMINA = nominaorigen.MES
                                                inca.AÑONOMINA = nominaorigen.AÑO
                                                inca.CANTIDAD = 1
                                                inca.IMPORTE = Math.Round(importeCierre - TotalLineaNO, 2, MidpointRounding.AwayFromZero)
                                                inca.IRPF = 0
                                                inca.IRPFFICHA = True
                                                inca.IDNOMINAORIGEN = IDNominaOrigen
                                                inca.NOMINASEGURIDADSOCIAL = True
                                                inca.NOMINANORMAL = True
                                                inca.SUSTITUYECONCEPTO = False
                                                inca.COTIZASEGURIDADSOCIAL = False
                                                bd.INCIDENCIAS.AddObject(inca)
                                                listaincidencias.Add(inca)
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If

                    End If

                End If

            Next

            ' This is the only SaveChanges in the method. Deletions and new incidences reach
            ' the database together, and an exception before this point leaves the stored
            ' incidences as they were.
            bd.SaveChanges()
            ' The grid lists only the incidences created in this run, not the ones that were
            ' deleted.
            gcIncidencias.ItemsSource = listaincidencias
            DXMessageBox.Show($"Nómina {cbNominaOrigen.Text} regularizada en {cbNominaDestino.Text}")
        Catch ex As Exception
            ' The message joins the exception text, its stack trace and the last worker name
            ' held in Cadena.
            DXMessageBox.Show(ex.Message + " " + ex.StackTrace + " " + Cadena, "Error")
        End Try

    End Sub

    Private Sub apCL_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
    End Sub

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
    End Sub

    Private _idNominaOrigen As Integer?
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext

        ' Both combos share one list of TIPONOM.N payrolls, newest first by year and month,
        ' then by type description.
        Dim listaNominasConsulta As List(Of NOMINAS) = (From n In bd.NOMINAS Where n.ENUMERACIONES1.CODIGO = "TIPONOM.N" Order By n.AÑO Descending, n.MES Descending, n.ENUMERACIONES.DESCRIPCION).ToList
        cbNominaOrigen.ItemsSource = listaNominasConsulta
        ' The index value passed by the container preselects the origin payroll. A Nothing
        ' value converts to 0.
        cbNominaOrigen.EditValue = CType(ValorCampoIndice, Integer)
        cbNominaDestino.ItemsSource = listaNominasConsulta
        ' An empty list clears the grid until a regularisation is run.
        gcIncidencias.ItemsSource = New List(Of INCIDENCIAS)

        Return Nothing
    End Function

End Class
