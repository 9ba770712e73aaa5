Imports zendaVex
Imports DevExpress.Xpf.Grid

Friend Class Conposi
    Public Property Concepto As String
    Public Property Indice As String
End Class

Public Class ucCrearTipoPuestoTrabajoEnPersona
    Inherits tsUserControl

    ''' <summary>
    ''' Shared entity context for every query and for the position creation; it stays Nothing until
    ''' ObtieneBD runs.
    ''' </summary>
    Dim bd As bdParlamento.parlamentoEntities

    Public Overrides Sub Cargado()

    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As zendaVex.Comun.EstadosAplicacion

        'Establecemos los DC
        gcPersonas.ItemsSource = bd.PERSONAS.Where(Function(x) Not x.FECHABAJA.HasValue).OrderBy(Function(x) x.APELLIDOS).ThenBy(Function(x) x.NOMBRE).ToList

        ' Hidden because this screen only generates positions; ObtienePermisos also denies new and
        ' modify.
        ContenedorAplicacion.btNuevo.IsVisible = False

        ' The action list is filled once, so later calls keep the existing list and selection.
        If (ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing) Then

            Dim acccList = New List(Of Accion)

            acccList.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERAR PUESTOS"})

            ContenedorAplicacion.cbAcciones.ItemsSource = acccList
            ' Preselects action 1, the only case EjecutarAccion handles.
            ContenedorAplicacion.beAcciones.EditValue = acccList.First().idAccion
        End If

        Return zendaVex.Comun.EstadosAplicacion.PuestoTrabajoEnPersona

    End Function

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        ' Offers only position types with no leave date, ordered by description; EjecutarAccion
        ' converts the chosen value to an integer type id.
        cbTiposPuestosTrabajo.ItemsSource = bd.TIPOSPUESTOSTRABAJO.Where(Function(x) x.FECHABAJA Is Nothing).OrderBy(Function(x) x.DESCRIPCION).ToList
        ' Defaults the start date to today; EjecutarAccion reads it back through EditValue and
        ' CDate.
        txtFecha.Text = Today
    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Crear tipo puesto de trabajo en persona"
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Crear tipo puesto de trabajo en persona"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get

        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Crear tipo puesto de trabajo en persona"
        End Get
    End Property

    Public Overrides Function ObtieneBD() As Object
        ' bd is assigned only here, and every other member reads it.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.BasicoConInserts, "", "")
        ObtieneBD = bd
    End Function

    Public Overrides Function ObtienePermisos() As Permisos
        ' Rights come from the AP.ADMINISTRATIVOS profile for the current user, then new and
        ' modify are switched off whatever the profile grants.
        ObtienePermisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", bdParlamento.Utilidades.dsc.idUsuario)
        ObtienePermisos.Nuevos = False
        ObtienePermisos.Modificar = False
    End Function

    Private Sub ucCrearTipoPuestoTrabajoEnPersona_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion

        Try
            Select Case idAccion
                ' Any other action id falls through and does nothing.
                Case 1

                    ' An empty or unreadable date makes CDate throw, which the Catch below
                    ' reports.
                    Dim fechaalta = CDate(txtFecha.EditValue)
                    ' With no type chosen, CInt gives 0.
                    Dim iTipoPuesto = CInt(cbTiposPuestosTrabajo.EditValue)
                    ' Uses the rows selected in the grid, cast to person entities; with none
                    ' selected the list is empty.
                    Dim personas = gcPersonas.ElementosSeleccionados.Cast(Of bdParlamento.PERSONAS).ToList
                    AccionesPersonas.CreaPuestosTrabajo(bd, personas, iTipoPuesto, fechaalta)

            End Select
        Catch ex As Exception
            ' A failed run's half-made positions go with its context, so a later run does not save them.
            ObtieneBD() : EstableceDCPrincipal()
            ' The error text is shown only after the context and the grid have been rebuilt.
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

End Class
