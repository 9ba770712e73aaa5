' Loads the lookup lists behind the person control's combo boxes and, outside two restricted
' modes, the print-template and action combos of the enclosing container. Most lists are
' ENUMERACIONES rows filtered by their group code, and the rest come from whole tables such as
' PLANTILLAS, CONTRATOS, NOMINAS or PERSONAS. Every query goes through the shared bd context and
' is turned into an in-memory list before binding. The combos therefore show a snapshot taken when
' the method runs, and database changes appear only after it is called again.
Imports bdParlamento
Imports zendaVex
Imports GestionParlamento.PersonasControls
Imports bdReloj.Models
Imports System.Data.Entity.Infrastructure
Imports System.Data.Objects
Imports Oracle.ManagedDataAccess.Client
Imports System.Data.SqlClient
Imports DevExpress.Xpf.Grid
Imports System.Linq.Dynamic
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpo
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.XtraExport.Helpers
Imports bdReloj
Imports DevExpress.Xpf.DXBinding
Imports DevExpress.XtraPrinting.Native.WebClientUIControl
Imports bdReloj.Models.General
Imports DevExpress.XtraPrinting.Native
Imports DevExpress.Xpf.PdfViewer
Imports DevExpress.Pdf
Imports DevExpress.Drawing.Printing
Imports DevExpress.Xpf.Core.ServerMode
Imports System.Data.Objects.SqlClient
Imports GestionParlamento.comunicacion
Imports GestionParlamento.LISTACONTAINER
Imports GestionParlamento.GestorInformesPersona
Imports DevExpress.IO
Imports System.Net.Mail
Imports System.Web
Imports GestionParlamento.CarpetaServidor
Imports GestionParlamento.utilidadesSFTP
Imports Renci.SshNet
Imports bdParlamento.EntidadesAuxiliares
Imports GestionParlamento.ESTRUCTURAS
Imports System.Reflection.Emit
Imports System.Windows.Controls
Imports ORM = GestionParlamento.ESTRUCTURAS.ORM

Public Partial Class ucPersona
    Inherits UserControl

    ''' <summary>
    ''' Implements the interface member. The whole method is a sequence of independent queries
    ''' followed by ItemsSource assignments, so adding a combo means adding one query and one
    ''' assignment anywhere before the mode check.
    ''' </summary>
    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

        ''TABLA: ENUMERACIONES
        Dim SexoEnumeracion = From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "SEXO"
        ' ToList runs the query now, so the combo receives a list instead of a live query that
        ' would hit the database on every enumeration.
        cbSexo.ItemsSource = SexoEnumeracion.ToList

        Dim SindicatosEnumeracion = From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "SIND"
        ' The same query is enumerated once per combo, giving each sindicato combo its own list
        ' and costing one database round trip each.
        cbSindicato1.ItemsSource = SindicatosEnumeracion.ToList
        cbSindicato2.ItemsSource = SindicatosEnumeracion.ToList

        Dim OcupacionesGrupoCategoria = From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "OCUP"
        cbOcupacion.ItemsSource = OcupacionesGrupoCategoria.ToList

        'TABLA: PLANTILLAS
        Dim ListaPlantillasRetenciones = From plantilla In bd.PLANTILLAS Select plantilla
        cbPlantillasRetenciones.ItemsSource = ListaPlantillasRetenciones.ToList

        Dim tiponf = From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPENF"
        cbTipoEnfermedad.ItemsSource = tiponf.ToList

        Dim situacionFamiliar = From enumeracionSituacionFamiliar In bd.ENUMERACIONES Where enumeracionSituacionFamiliar.GRUPOSENUMERACIONES.GRUPO = "SITFAM"
        cbSituacionFamiliar.ItemsSource = situacionFamiliar.ToList

        Dim csfunc = From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "GRUPOFUNCIONARIO"
        cbGrupoFuncionario.ItemsSource = csfunc.ToList
        ' A second ToList produces a separate list for the job-post grade combo, so the two combos
        ' do not share one collection.
        cbGrupoFuncionarioPuestoTrabajo.ItemsSource = csfunc.ToList

        Dim situacionesLabolares = From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "SITLAB"
        cbSituacionLaboral.ItemsSource = situacionesLabolares.ToList

        Dim Tiposcontrato = From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPCON"
        cbContratoORelacion.ItemsSource = Tiposcontrato.ToList


        Dim tipoPersona = From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPPER"
        cbTipoPersona.ItemsSource = tipoPersona.ToList

        Dim tiposLiquidacion = From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPLIQ"
        cbTipoLiquidacion.ItemsSource = tiposLiquidacion.ToList

        Dim Estados = From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPESTSIL"
        cbEstado.ItemsSource = Estados.ToList

        ' Sorted by DESCRIPCION, unlike most enumeration groups here, which keep the order the
        ' query returns.
        Dim departamento = From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "DEP" Order By enumeracion.DESCRIPCION
        cbDepartamento.ItemsSource = departamento.ToList

        ' Collects the distinct department ids of active people, meaning those with a department
        ' and no FECHABAJA. Grouping by IDDEPARTAMENTO and taking each Key.Value removes
        ' duplicates. For example, active people in departments 5, 5 and 7 give {5, 7}.
        Dim paramsLazyLoadDepartamentos = New With {
            .departamentosSistema = (From x In bd.PERSONAS Where x.IDDEPARTAMENTO IsNot Nothing AndAlso x.FECHABAJA Is Nothing).GroupBy(Function(x) x.IDDEPARTAMENTO).ToList.Select(Function(x) x.Key.Value).ToList
        }

        ' Keeps only enumerations whose CODIGO contains "DEP." and whose id is in that list. If
        ' enumerations 5, 7 and 9 are departments and only 5 and 7 have active staff, the
        ' permissions combo lists just 5 and 7.
        Dim departamentosPermisos = (From x In bd.ENUMERACIONES Where x.CODIGO.Contains("DEP.") AndAlso
                                  paramsLazyLoadDepartamentos.departamentosSistema.Any(Function(y) y = x.IDENUMERACION) Order By x.DESCRIPCION)
        cbDepartamentoPermisos.ItemsSource = departamentosPermisos.ToList

        'TABLA: CONTRATOS
        Dim tiposContratoTabla = From c In bd.CONTRATOS
        cbTipoContrato.ItemsSource = tiposContratoTabla.ToList

        'TABLA: CUENTASCOTIZACIONPATRONAL
        Dim cuentasCotizacion = From cc In bd.CUENTASCOTIZACIONPATRONAL
        cbCuentaCotizacion.ItemsSource = cuentasCotizacion.ToList

        'TABLA: CONTRATOS
        Dim convenioColectivo = From c In bd.CONTRATOS
        cbContratoSiltra.ItemsSource = convenioColectivo.ToList

        'TABLA: DIFERENCIATRIENIOS
        Dim Trienio = From tdt In bd.DIFERENCIATRIENIOS
        cbTipoDiferenciaTrienios.ItemsSource = Trienio.ToList

        'GRUPOS TIPOS SESION
        Dim tipoSesion = From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPSES"
        cbTipoSesion.ItemsSource = tipoSesion.ToList


        'CONCEPTOS INCIDENCIAS
        cbConceptosIncidencias.ItemsSource = (From c In bd.CONCEPTOSGENERALES Where c.PERTENECENOMINA = True Order By c.DESCRIPCION).ToList
        ' Uses the same concept table as the line above but filters on the liquidation flag
        ' instead of the payroll flag, both sorted by description.
        cbConceptosIncidenciasLiquidacion.ItemsSource = (From c In bd.CONCEPTOSGENERALES Where c.PERTENECELIQUIDACIONES = True Order By c.DESCRIPCION).ToList


        ' The query is wrapped in a one-element array and flattened with SelectMany, then
        ' materialized once. The result is every NOMINAS row ordered by year and then month,
        ' ascending.
        Dim nominasSource = {From x In bd.NOMINAS Order By x.AÑO, x.MES}.SelectMany(Function(x) x).ToList
        ' Same flattening, excluding one IDTIPO value and ordered newest first. This single list
        ' instance is bound to both liquidation combos.
        Dim nominasSourceLiquidaciones = {From x In bd.NOMINAS Where x.IDTIPO <> 111 Order By x.AÑO Descending, x.MES Descending}.SelectMany(Function(x) x).ToList


        Dim tipoPeriodo = From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPPERTRAM"
        cbTipoPeriodoTramo.ItemsSource = tipoPeriodo.ToList

        Dim conveniosSiltra = From cs In bd.CONTRATOS
        cbContratoSiltra.ItemsSource = conveniosSiltra.ToList

        Dim Estado = From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPESTSIL"
        cbEstado.ItemsSource = Estado.ToList

        Dim causaBaja = From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "CAUBAJ" Order By enumeracion.DESCRIPCION
        cbCausaBaja.ItemsSource = causaBaja.ToList()

        ' Re-sorts the already loaded list in memory by FECHAINICIO descending, so no new database
        ' query runs.
        cbCodigoNomina.ItemsSource = (From x In nominasSource Order By x.FECHAINICIO Descending).ToList
        cbCodigoLiquidacion.ItemsSource = nominasSourceLiquidaciones
        ' Receives the ascending year and month list itself, so it shows the oldest payroll first.
        cbNominaOrigen.ItemsSource = nominasSource
        cbLiquidacionOrigen.ItemsSource = nominasSourceLiquidaciones

        cbNominaInicioAmortizacion.ItemsSource = (From x In nominasSource Order By x.FECHAINICIO Descending).ToList

        Dim puestosTrabajo = (From d In bd.TIPOSPUESTOSTRABAJO Select d Order By d.DESCRIPCION)
        cbDescripcionPuestoTrabajo.ItemsSource = puestosTrabajo.ToList
        cbPuestoTrabajoOposicion.ItemsSource = puestosTrabajo.ToList

        ' Left as an unmaterialized query, so each of the four ToList calls below runs it again
        ' and yields a separate list.
        Dim nominasDestinoOrigen = (From nsss In bd.NOMINAS Order By nsss.FECHAINICIO Descending)
        cbNominaAplicacion.ItemsSource = nominasDestinoOrigen.ToList
        cbNominaOrigenDeDatos.ItemsSource = nominasDestinoOrigen.ToList

        cbNominaAplicacionHuelga.ItemsSource = nominasDestinoOrigen.ToList
        cbNominaOrigenDeDatosHuelga.ItemsSource = nominasDestinoOrigen.ToList

        Dim grupos = From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "EXPPER" Order By enumeracion.DESCRIPCION
        cbTipoExpediente.ItemsSource = grupos.ToList

        Dim discapacidad = From tm In bd.ENUMERACIONES Where tm.GRUPOSENUMERACIONES.GRUPO = "MINUS"
        cbDiscapacidadHijos.ItemsSource = discapacidad.ToList
        cbDiscapacidadAscendientes.ItemsSource = discapacidad.ToList
        ' All three disability combos get their own list from the same MINUS group query.
        cbDiscapacidad.ItemsSource = discapacidad.ToList

        'MUTUAS
        Dim mutuas = From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "MUT"
        cbMutua.ItemsSource = mutuas.ToList
        ' A separate query for the same MUT group gives the second mutual combo an independent
        ' list.
        Dim mutuas2 = From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "MUT"
        cbMutua2.ItemsSource = mutuas2.ToList

        'TABLA: PARTIDOSPOLITICOS
        cbPartidoPolitico.ItemsSource = (From p In bd.PARTIDOSPOLITICOS).ToList

        'TABLA: LEGISLATURAS
        cbLegislatura.ItemsSource = (From l In bd.LEGISLATURAS).ToList

        'TABLA: PERSONAS
        cbPersonaObjetivo.ItemsSource = (From l In bd.PERSONAS).ToList

        'idiomas
        Dim idiomas = From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPIDI"
        cbTiposIdiomas.ItemsSource = idiomas.ToList

        Dim NIVIDI = From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "NIVIDI"
        cbNivelIdiomas.ItemsSource = NIVIDI.ToList

        ' For the two restricted application modes nothing further is loaded, and the container's
        ' template and action combos keep whatever they already had.
        If _TipoAplicacionPersona = TipoAplicacionPersona.SOLO_DATOS_GESTIONECONOMICA Or _TipoAplicacionPersona = TipoAplicacionPersona.SOLO_DATOS_DIPUTADOS Then
        Else
            'plantilla a imprimir
            Dim lPlantillasImpresion = Comun.ObtienePlantillas(bd, {"GRUPLA.PERSONAS", "GRUPLA.TARJETAVERTICAL"}, False)
            ' An extra entry with idPlantilla -1 is appended after the real templates to stand for
            ' printing several payrolls, so it always appears last.
            lPlantillasImpresion.Add(New Plantilla With {.idPlantilla = -1, .Descripcion = "IMPRESIÓN DE VARIAS NOMINAS"})
            apCL.ContenedorCL.cbPlantillaAImprimir.ItemsSource = lPlantillasImpresion
            ' After the Add the count is at least one, so a default is always set. When no real
            ' templates exist, the default becomes the -1 entry.
            If lPlantillasImpresion.Count > 0 Then
                apCL.ContenedorCL.bePlantilla.EditValue = lPlantillasImpresion.First.idPlantilla
            End If

            ' The action list is built in code rather than read from the database, and the ids 1
            ' to 3 are the values the action combo carries for each choice.
            Dim lAccionesRegularizacion = New List(Of Accion)
            lAccionesRegularizacion.Add(New Accion With {.idAccion = 1, .Descripcion = "CALCULAR / REGULARIZAR IRPF"})
            lAccionesRegularizacion.Add(New Accion With {.idAccion = 2, .Descripcion = "ELIMINA LA ÚLTIMA REGULARIZACIÓN"})
            lAccionesRegularizacion.Add(New Accion With {.idAccion = 3, .Descripcion = "MUESTRA DEVENGOS CONTABILIDAD"})
            apCL.ContenedorCL.cbAcciones.ItemsSource = lAccionesRegularizacion

        End If

    End Sub

End Class
