' Edits a monthly declaration of accrued payments (DEVENGOS) inside a header/lines host (ApCabLin)
' that calls back through IApCabLin. The host must call ObtieneContexto before anything that
' queries bd, and EstableceApCabLin before permissions, actions or printing, since both rely on
' apCL. ObtieneDataContext loads or proposes the declaration record and fills gcDevengos either
' with the pool of undeclared devengos or with the declaration's own devengos. The action handler
' imports payment rows from an Oracle table, sets or clears the fiscalization date, or takes
' devengos out of the declaration. Printing the MOD111 template builds merge data and can then
' mark the devengos as declared and reload.
Imports zendaVex
Imports System.ComponentModel
Imports System.Windows

Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Grid

Imports bdParlamento
Imports System.Data.Objects

Public Class ucDeclaracionDevengos
    Implements IApCabLin

    ''' <summary>
    ''' Shared entity context created by ObtieneContexto; every query and SaveChanges here goes
    ''' through it, so edits made to grid entities are saved by bd.SaveChanges.
    ''' </summary>
    Private bd As parlamentoEntities
    ''' <summary>
    ''' WithEvents lets the Handles clauses below receive AntesGuardar, EjecutarAccion, Enlazar and
    ''' ImprimirPlantilla from the host.
    ''' </summary>
    Private WithEvents apCL As ApCabLin
    Dim bli As New BindingList(Of INCIDENCIAS)
    Dim blo As New BindingList(Of OTRASRETRIBUCIONES)

    Property EsLiquidacion As Boolean

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Declaración"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            ' The host passes this column's value to ObtieneDataContext, which converts it to
            ' Integer.
            Return "IDDECLARACION"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "DECLARACIONESDEVENGOS"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As ObjectContext Implements IApCabLin.ObtieneContexto
        ' Only the first database of the connection data is used, and each call replaces bd with a
        ' new context.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0))
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Needs both bd and apCL to be set, because permissions are read for the host's current
        ' user under the code "AP.GESTIONECONOMICA".
        Return Comun.ObtienePermisos(bd, "AP.GESTIONECONOMICA", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim r As DECLARACIONESDEVENGOS = apCL.DataContext
        Return r.AÑOMES
    End Function

    Private Sub apCL_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable) Handles apCL.AntesGuardar
        ' The duplicate check runs only for new records; editing an existing declaration is never
        ' checked against others.
        If apCL.Estado = EstadosCablin.Alta Then
            Dim d As DECLARACIONESDEVENGOS = apCL.DataContext
            If bd.DECLARACIONESDEVENGOS.Any(Function(x) x.AÑO = d.AÑO AndAlso x.MES = d.MES) Then
                ' The host reads MensajesError when Cancelar is True, so the message goes under
                ' key "0".
                MensajesError = New Hashtable
                MensajesError.Add("0", "Ya existe una declaración de " & d.AÑOMES)
                Cancelar = True
            End If
        End If
    End Sub

    Private Sub apCL_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Select Case idAccion
            Case 1
                Try
                    ' Connection string and table name come from ENUMERACIONES; if either code is
                    ' missing, First throws and the Catch below shows the error.
                    Dim constr As String = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CONF.SICALWIN-CS").VALORALFABETICOLARGO
                    Dim tabla As String = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CONF.SICALWIN-NV").VALORALFABETICO1
                    Dim cn As New Oracle.ManagedDataAccess.Client.OracleConnection(constr)
                    Using cn
                    cn.Open()
                    Dim ds As New DataSet
                    ' Every row of the configured table is loaded into the "Datos190" table, and
                    ' only Tables(0) is walked.
                    Dim da As New Oracle.ManagedDataAccess.Client.OracleDataAdapter("Select * FROM " & tabla, cn)
                    da.Fill(ds, "Datos190")
                    ' linDev counts new devengos and perPer new perceptors, reported together
                    ' after the loop.
                    Dim linDev As Integer = 0
                    Dim perPer As Integer = 0
                    For Each node In ds.Tables(0).Rows
                        Dim dni As String
                        Dim nombre As String
                        Dim clave, subclave, conceptoDev As String
                        Dim ejercicio, mes, ejercicioDev As Integer
                        Dim fechaPago As Date
                        Dim base, cuota, gastos, tipoRet As Double
                        ' These late-bound conversions throw on DBNull, which ends the import at
                        ' that row; perceptors saved earlier stay, while the final SaveChanges is
                        ' skipped.
                        dni = node("DNI")
                        nombre = node("NOMBRE")
                        clave = node("CLAVE")
                        subclave = node("SUBCLAVE")
                        conceptoDev = node("CONCEPTO")
                        ejercicio = node("EJERCICIO")
                        mes = node("MES")
                        fechaPago = node("FECHA")
                        ejercicioDev = node("EJERCICIO_DEVENGO")
                        base = node("BASE")
                        cuota = node("CUOTA")
                        gastos = node("GASTOS")
                        tipoRet = node("TIPO_RETENCION")
                        Dim cp As PERCEPTORES
                        ' Each new perceptor is saved at once, so a later row with the same DNI
                        ' finds it through the Any query on the store instead of creating a second
                        ' one.
                        If bd.PERCEPTORES.Any(Function(x) x.NIFPERCEPTOR = dni) Then
                            cp = bd.PERCEPTORES.First(Function(x) x.NIFPERCEPTOR = dni)
                        Else
                            perPer += 1
                            cp = New PERCEPTORES With {.NIFPERCEPTOR = dni, .APELLIDOSNOMBREDENOMINACION = nombre, .CODIGOPROVINCIA = "  ", .NIFREPRESENTANTE = "", .RENTASOBTENIDASENCEUTAOMELILLA = False}
                            bd.PERCEPTORES.AddObject(cp)
                            bd.SaveChanges()
                        End If
                        ' A row counts as already imported when an existing devengo has the same
                        ' date, clave code, subclave (both empty, or the same code), base and
                        ' cuota. Example: CLAVE "A", SUBCLAVE "" matches a devengo whose
                        ' CLAVE.CODIGO is "CLAVDEV.A" and that has no subclave. Devengos added
                        ' earlier in this loop are in cp.DEVENGOS too, so repeated rows are
                        ' skipped.
                        If Not cp.DEVENGOS.Any(Function(x) x.FECHA = fechaPago AndAlso x.IDCLAVE IsNot Nothing AndAlso x.CLAVE.CODIGO = "CLAVDEV." & clave AndAlso If(x.IDSUBCLAVE Is Nothing, subclave = "", x.SUBCLAVE.CODIGO = "SUBCLAVDEV." & subclave) AndAlso x.PERCEPCIONESINTEGRAS = base AndAlso x.RETENCIONES = cuota) Then
                            ' The clave must exist as "CLAVDEV." plus the row's value, otherwise
                            ' First throws and the import stops.
                            Dim dv As New DEVENGOS With {.FECHA = fechaPago, .IDCLAVE = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CLAVDEV." & clave).IDENUMERACION}
                            If subclave <> "" Then
                                dv.IDSUBCLAVE = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "SUBCLAVDEV." & subclave).IDENUMERACION
                            End If
                            dv.PERCEPCIONESINTEGRAS = base
                            dv.RETENCIONES = cuota
                            ' EJERCICIO is filled from the EJERCICIO_DEVENGO column, not from
                            ' EJERCICIO.
                            dv.EJERCICIO = ejercicioDev
                            dv.MES = mes
                            dv.CONCEPTO = conceptoDev
                            dv.ORIGENDATO = "SICALWIN"
                            ' Imported devengos are marked fiscalized on the import day, so the
                            ' MOD111 print filter includes them.
                            dv.FECHAFISCALIZACION = Now.Date

                            cp.DEVENGOS.Add(dv)
                            linDev += 1
                        End If
                    Next
                    ' A single save persists all devengos added in the loop.
                    bd.SaveChanges()
                    DXMessageBox.Show("Nº De perceptores incorporados: " & perPer.ToString & " Nº de devengos incorporados: " & linDev.ToString)
                    End Using
                Catch ex As Exception
                    DXMessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error")
                End Try
            Case 2, 3
                Try
                    Dim d As DECLARACIONESDEVENGOS = apCL.DataContext
                    ' Changing fiscalization is refused once the declaration has a
                    ' FECHADECLARACION.
                    If d.FECHADECLARACION IsNot Nothing Then Throw New Exception("No se puede ejecutar esta acción si los devengos ya han sido declarados.")
                    ' Works on the grid selection; these entities are tracked by bd, so the save
                    ' below persists the new dates.
                    Dim listaDevengos As List(Of DEVENGOS) = gcDevengos.ElementosSeleccionados.Cast(Of DEVENGOS).ToList
                    For Each dv As DEVENGOS In listaDevengos
                        If idAccion = 2 Then
                            dv.FECHAFISCALIZACION = Now.Date
                        Else
                            dv.FECHAFISCALIZACION = Nothing
                        End If
                    Next
                    bd.SaveChanges()
                Catch ex As Exception
                    DXMessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error")
                End Try
            Case 4
                Try
                    ' Only runs on a declaration that is already stored. The selected rows of the
                    ' first lines grid are passed out, the returned count is shown, and
                    ' ObtieneDataContext is called only to refresh the grid source; its result is
                    ' discarded.
                    If apCL.Estado <> EstadosCablin.Alta Then
                        Dim d As DECLARACIONESDEVENGOS = apCL.DataContext
                        Dim lin As Integer = DeclaracionModelo111.QuitaDeLaDeclaracion(bd, apCL.Lineas(0).SelectedItems)
                        ObtieneDataContext(d.IDDECLARACION, False)
                        DXMessageBox.Show(" Nº de devengos sacados de la declaración: " & lin.ToString)
                    End If
                Catch ex As Exception
                    DXMessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error")
                End Try
        End Select
    End Sub

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        cbMes.ItemsSource = norbeno.Utilidades.Meses

        ' The combo lists actions in this order, and the first entry (action 4) is preselected.
        Dim l As New List(Of Accion)
        l.Add(New Accion With {.idAccion = 4, .Descripcion = "DESMARCA DEVENGOS SELECCIONADOS COMO DECLARADOS"})
        l.Add(New Accion With {.idAccion = 1, .Descripcion = "OBTIENE DEVENGOS SICALWIN"})
        l.Add(New Accion With {.idAccion = 2, .Descripcion = "MARCA DEVENGOS SELECCIONADOS COMO FISCALIZADOS"})
        l.Add(New Accion With {.idAccion = 3, .Descripcion = "DESMARCA DEVENGOS SELECCIONADOS COMO FISCALIZADOS"})

        apCL.ContenedorCL.cbAcciones.ItemsSource = l
        apCL.ContenedorCL.beAcciones.EditValue = l.First.idAccion


        ' Only templates of group "GRUPLA.MOD111" are offered, with the first one preselected when
        ' any exist.
        Dim lPl As List(Of Plantilla) = Comun.ObtienePlantillas(bd, {"GRUPLA.MOD111"}, False)
        apCL.ContenedorCL.cbPlantillaAImprimir.ItemsSource = lPl
        If lPl.Count > 0 Then
            apCL.ContenedorCL.bePlantilla.EditValue = lPl.First.idPlantilla
        End If

    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim r As DECLARACIONESDEVENGOS
        ' Nothing means a new record: the month after the latest declaration, ordered by AÑO then
        ' MES, is proposed. Example: a latest MES of 12 gives MES 1 of AÑO + 1, and a latest MES
        ' of 5 gives MES 6 of the same AÑO.
        If ValorCampoIndice Is Nothing Then
            r = New DECLARACIONESDEVENGOS
            If bd.DECLARACIONESDEVENGOS.Any Then
                Dim rPr As DECLARACIONESDEVENGOS = bd.DECLARACIONESDEVENGOS.OrderByDescending(Function(x) x.AÑO).ThenByDescending(Function(x) x.MES).First
                If rPr.MES = 12 Then
                    r.MES = 1
                    r.AÑO = rPr.AÑO + 1
                Else
                    r.AÑO = rPr.AÑO
                    r.MES = rPr.MES + 1
                End If
                If rPr.FECHADECLARACION Is Nothing Then
                    ' The splash screen is closed first so the warning is not hidden behind it.
                    If DXSplashScreen.IsActive Then DXSplashScreen.Close()
                    DXMessageBox.Show("La declaración " & rPr.AÑOMES & " aún no se ha marcado como declarada.", "Atención")
                End If
            Else
                ' With no declarations at all, the current year and month are used.
                r.AÑO = Now.Year
                r.MES = Now.Month
            End If
        Else
            Dim idDeclaracion As Integer = ValorCampoIndice
            ' First throws if no declaration has this id.
            r = bd.DECLARACIONESDEVENGOS.First(Function(x) x.IDDECLARACION = idDeclaracion)
        End If
        ' An undeclared record shows every devengo that has no IDDECLARACION, and a declared one
        ' shows its own devengos. ToList takes a snapshot, so the grid changes only when this
        ' method runs again.
        If r.FECHADECLARACION Is Nothing Then
            gcDevengos.ItemsSource = bd.DEVENGOS.Where(Function(x) x.IDDECLARACION Is Nothing).ToList
        Else
            gcDevengos.ItemsSource = r.DEVENGOS.ToList
        End If
        Return r
    End Function

    Private Sub apCL_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
        ' The current grid row drives navigation: the "iddevengo" column opens the devengo editor
        ' for that perceptor, and any other column opens the perceptor. The containing window must
        ' be a dxwInicio for the casts to succeed.
        Dim dv As DEVENGOS = gcDevengos.CurrentItem
        Select Case Celda.Column.FieldName.ToLower
            Case "iddevengo"
                Dim uc As New ucDevengo(dv.IDPERCEPTOR)
                Dim ventana As dxwInicio = Window.GetWindow(Me)
                Comun.AbrirUcCL(uc, ventana.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, dv.IDDEVENGO, True)
            Case Else
                Dim uc As New ucPerceptor
                Dim ventana As dxwInicio = Window.GetWindow(Me)
                Comun.AbrirUcCL(uc, ventana.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, dv.IDPERCEPTOR, True)
        End Select
    End Sub

    Private Sub apCL_ImprimirPlantilla(sender As Object, e As ItemClickEventArgs, idPlantilla As Integer) Handles apCL.ImprimirPlantilla
        ' An id of 0 or less means no template was chosen.
        If idPlantilla > 0 Then
            Select Case bd.PLANTILLAS.First(Function(p) p.IDPLANTILLA = idPlantilla).CODIGO
                Case "MOD111"
                    ' Continues only when apCL.Guardar returns False.
                    If Not apCL.Guardar(Nothing, Nothing, False, False) Then
                        Dim d As DECLARACIONESDEVENGOS = apCL.DataContext
                        Dim listaDevengos As List(Of DEVENGOS)
                        ' A declared record prints its own devengos; otherwise only the fiscalized
                        ' ones from the grid pool are used, which requires ItemsSource to be the
                        ' List set by ObtieneDataContext.
                        If d.FECHADECLARACION IsNot Nothing Then
                            listaDevengos = d.DEVENGOS.ToList
                        Else
                            listaDevengos = ((CType(gcDevengos.ItemsSource, List(Of DEVENGOS))).Where(Function(x) x.FECHAFISCALIZACION IsNot Nothing)).ToList
                        End If
                        Dim l As List(Of CombinacionCorrespondencia.CombinacionCorrespondenciaModelo111) = CombinacionCorrespondencia.Utilidades.ObtieneCCCModelo111(bd, listaDevengos, d.AÑO, d.MES)
                        CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada(bd, idPlantilla, l, False)
                        ' After printing an undeclared record, the user may mark the printed
                        ' devengos as declared; the reload then shows the declaration's own
                        ' devengos.
                        If d.FECHADECLARACION Is Nothing Then
                            If DXMessageBox.Show("¿Desea marcar los devengos como declarados?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                                DeclaracionModelo111.MarcaDeclarados(bd, d, listaDevengos)
                                ObtieneDataContext(d.IDDECLARACION, False)
                            End If
                        End If
                    End If
            End Select
        Else
            DXMessageBox.Show("Seleccione antes la plantilla a imprimir", "Atención")
        End If
    End Sub

End Class
