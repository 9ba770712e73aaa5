' Fills the payroll control's auxiliary data: the actions offered by the header/lines container,
' the combo boxes backed by enumeration groups, concepts and people, and the printable templates.
' One method does all of it and branches on _EsLiquidacion. In settlement mode it offers
' settlement actions, hides most payroll-only grid columns and loads a settlement summary
' template. Otherwise it offers payroll actions and leaves the template list empty. The four combo
' settings declared here are assigned by ucNomina.New, so New must run before this method or
' setting their ItemsSource fails.
Imports System.Data.Objects
Imports zendaVex
Imports DevExpress.Xpf.Grid

Partial Public Class ucNomina
    Inherits System.Windows.Controls.UserControl

#Region "PROPIEDADES DIRECTAS"

#End Region

#Region "CONTROLES"

    ' Named in grid Resources: no generated field; ucNomina.New takes them from the Resources.
    Friend WithEvents cbPersonas As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents cbConceptosIncidencias As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents cbPersonasOtraRetribucion As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents cbTipoEnfermedad As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings

#End Region

#Region "INSTRUCCIONES CPU DE INICIALIZACIÓN"

    ''' <summary>
    ''' Rebuilds every source on each call, replacing earlier lists instead of adding to them, so
    ''' calling it again is harmless.
    ''' </summary>
    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        Try

            Dim lstAcciones As New List(Of zendaVex.Accion)

            ' The idAccion values identify each action, and action 9, 11 and 13 appear in both
            ' modes with the same numbers.
            If _EsLiquidacion Then
                lstAcciones.Add(New zendaVex.Accion With {.idAccion = 2, .Descripcion = "GENERAR TRANSFERENCIA LIQUIDACIÓN"})
                lstAcciones.Add(New zendaVex.Accion With {.idAccion = 3, .Descripcion = "GENERAR FICHERO INTERCAMBIO GESTIÓN ECONÓMICA"})
                lstAcciones.Add(New zendaVex.Accion With {.idAccion = 9, .Descripcion = "GENERAR PDF NOMINILLA"})
                lstAcciones.Add(New zendaVex.Accion With {.idAccion = 11, .Descripcion = "GENERAR FICHEROS PDF NOMINILLAS EN DIRECTORIO"})
                lstAcciones.Add(New zendaVex.Accion With {.idAccion = 13, .Descripcion = "GENERA DEVENGOS RETRIBUCIONES DE LIQUIDACIONES DIPUTADOS"})

                ' Settlement rows carry no day counts, prorations or payroll totals, so those
                ' columns are hidden; NombrePartidoActual and PerteneceAMesa are the only ones
                ' this branch makes visible.
                Me.TipoPersona.Visible = False
                Me.Grupo.Visible = False
                Me.Nivel.Visible = False
                Me.Pluriempleo.Visible = False
                Me.NumeroPluriempleo.Visible = False
                Me.DiasEfectivos.Visible = False
                Me.DiasEnfermos.Visible = False
                Me.DiasAccidentes.Visible = False
                Me.DiasFalta.Visible = False
                Me.DiasPermisosSinRetribuir.Visible = False
                Me.DiasMaternidad.Visible = False
                Me.ProrrataPagaExtra.Visible = False
                Me.ProrrataProductividad.Visible = False
                Me.Sindicato.Visible = False
                Me.ReduccionJornada.Visible = False
                Me.TrabajoTiempoParcial.Visible = False
                Me.Mutua.Visible = False
                Me.Visible.Visible = False
                Me.Modificable.Visible = False
                Me.NombrePartidoActual.Visible = True
                Me.TotalDeducciones.Visible = False
                Me.TotalHaberes.Visible = False
                Me.TotalSeguridadSocialPagoEnEspecie.Visible = False
                Me.TotalEpigrafe126.Visible = False
                Me.TotalMaternidadPaternidad.Visible = False
                Me.TotalPermisoSinRetribuir.Visible = False
                Me.TotalSeguridadSocialPagoEnEspecie.Visible = False
                Me.TotalSeguridadSocial.Visible = False
                Me.PerteneceAMesa.Visible = True
                Me.Observaciones.Visible = False

            Else
                ' Payroll mode only adds items to the action list and changes no column
                ' visibility.
                lstAcciones.Add(New zendaVex.Accion With {.idAccion = 9, .Descripcion = "GENERAR PDF NOMINILLA"})
                lstAcciones.Add(New zendaVex.Accion With {.idAccion = 4, .Descripcion = "GENERAR FICHEROS SISTEMA LIQUIDACION DIRECTA (SILTRA)"})
                lstAcciones.Add(New zendaVex.Accion With {.idAccion = 7, .Descripcion = "ACUMULA NOMINA"})
                lstAcciones.Add(New zendaVex.Accion With {.idAccion = 10, .Descripcion = "GENERAR RESUMEN GRUPO PARLAMENTARIO"})
                lstAcciones.Add(New zendaVex.Accion With {.idAccion = 11, .Descripcion = "GENERAR FICHEROS PDF NOMINILLAS EN DIRECTORIO"})
                lstAcciones.Add(New zendaVex.Accion With {.idAccion = 12, .Descripcion = "GENERA DEVENGOS RETRIBUCIONES DE LA NOMINA PERSONAL"})
                lstAcciones.Add(New zendaVex.Accion With {.idAccion = 13, .Descripcion = "GENERA DEVENGOS RETRIBUCIONES DE LIQUIDACIONES DIPUTADOS"})
                lstAcciones.Add(New zendaVex.Accion With {.idAccion = 14, .Descripcion = "GENERA DEVENGOS PAGO ESPECIE DE LA NOMINA (DEBE SER SEGURIDAD SOCIAL)"})
            End If
            ' Added after the branch, so e-mail generation is the last action in both modes.
            lstAcciones.Add(New zendaVex.Accion With {.idAccion = 8, .Descripcion = "GENERAR CORREOS ELECTRÓNICOS"})

            ' The combo shows actions in the order they were added to the list, not sorted by id.
            Me.apCL.ContenedorCL.cbAcciones.ItemsSource = lstAcciones

            ' ToList runs the query now, so the combo gets fixed data that later database changes
            ' don't affect.
            Dim lstTipoNomina As List(Of bdParlamento.ENUMERACIONES) = (From tn In bd.ENUMERACIONES Order By tn.DESCRIPCION Where tn.GRUPOSENUMERACIONES.GRUPO = "TIPONOM").ToList
            Me.cbTipoNomina.ItemsSource = lstTipoNomina

            Dim lstSituacion As List(Of bdParlamento.ENUMERACIONES) = (From sn In bd.ENUMERACIONES Order By sn.DESCRIPCION Where sn.GRUPOSENUMERACIONES.GRUPO = "SITNOM").ToList
            Me.cbSituacionNomina.ItemsSource = lstSituacion

            ' This list has no Order By, so its order is whatever the database returns.
            Dim lst = (From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPENF").ToList
            Me.cbTipoEnfermedad.ItemsSource = lst

            Dim lstTipoPersona As List(Of bdParlamento.ENUMERACIONES) = (From sn In bd.ENUMERACIONES Order By sn.DESCRIPCION Where sn.GRUPOSENUMERACIONES.GRUPO = "TIPPER").ToList

            ' Also unsorted, unlike the type and status lists above.
            Dim lstGrupoFuncionario As List(Of bdParlamento.ENUMERACIONES) = (From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "GRUPOFUNCIONARIO").ToList
            Me.cbGrupoFuncionario.ItemsSource = lstGrupoFuncionario

            ' Matches PERTENECENOMINA against the opposite of _EsLiquidacion. With _EsLiquidacion
            ' False, only concepts marked as payroll are listed. With True, only the rest are
            ' listed.
            Me.cbConceptosIncidencias.ItemsSource = (From c In bd.CONCEPTOSGENERALES Where c.PERTENECENOMINA = Not _EsLiquidacion Order By c.DESCRIPCION).ToList
            ' Each person combo gets its own list from a separate query, so the two never share
            ' one instance.
            Me.cbPersonas.ItemsSource = (From p In bd.PERSONAS Order By p.APELLIDOS).ToList
            Me.cbPersonasOtraRetribucion.ItemsSource = (From p In bd.PERSONAS Order By p.APELLIDOS).ToList

            ' Starts empty so that in payroll mode the template combo shows no choices.
            Dim lstPantillas As New List(Of zendaVex.Plantilla)
            If _EsLiquidacion Then
                ' Asks only for the template with key "GRUPLA.RESUMENLIQUIDACIONES", and the
                ' result replaces the empty list.
                lstPantillas = ObtienePlantillas(bd, New String() {"GRUPLA.RESUMENLIQUIDACIONES"}, False)
            End If

            Me.apCL.ContenedorCL.cbPlantillaAImprimir.ItemsSource = lstPantillas

        Catch ex As Exception
            ' Only the message is shown. Sources set before the failure stay in place and the
            ' later ones stay as they were.
            System.Windows.MessageBox.Show(ex.Message)
        End Try
    End Sub

#End Region

End Class
