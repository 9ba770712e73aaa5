' Edits one parliamentary session and the deputies attending it, as a plug-in that a host ApCabLin
' drives through the IApCabLin members. The host must call ObtieneContexto first, because the
' permission, lookup, loading and update code all use the bd context it creates.
' ObtieneDataContext loads or creates the SESIONES entity, fills the turn and action lists, and
' binds the attendance grid. The action handler, tab title and party column then read the session
' from apCL.DataContext.
Imports bdParlamento
Imports System.Data.Objects
Imports zendaVex
Imports norbeno
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core

Public Class ucSesion
    Implements IApCabLin

    ''' <summary>
    ''' Entity context created in ObtieneContexto and shared by every query and by the attendee
    ''' update. It is Nothing until that call.
    ''' </summary>
    Dim bd As parlamentoEntities
    ''' <summary>
    ''' Host editor, set only through EstableceApCabLin; WithEvents lets its action, link and state
    ''' events reach the handlers below.
    ''' </summary>
    Private WithEvents apCL As ApCabLin

    Private Sub apCL_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Select Case idAccion
            Case 1 ' ** AGREGAR DIPUTADOS **
                Dim oSesion As SESIONES = apCL.DataContext

                ' The dialog is given the session date and type, so without a start date or a
                ' session type the action stops with a message.
                If oSesion.FECHAHORAINICIO.HasValue AndAlso oSesion.IDTIPO.HasValue Then

                    ' The dialog starts from the session's current attendees, so it can remove
                    ' deputies as well as add them.
                    Dim diputadosssesion As New dxwAgregarDiputados(apCL.dcn)
                    diputadosssesion.FechaSesion = oSesion.FECHAHORAINICIO.Value
                    diputadosssesion.TipoSesion = oSesion.IDTIPO.Value
                    diputadosssesion.Asistentes = oSesion.ASISTENCIASSESIONES.ToList
                    ' Only a confirmed dialog applies its list lp to the session through bd.
                    ' Cancelling leaves attendance unchanged.
                    If diputadosssesion.ShowDialog Then
                        GestionSesiones.ActualizaAsistentes(bd, oSesion, diputadosssesion.lp)
                    End If

                Else
                    DXMessageBox.Show("Introduzca primero la fecha y el tipo de sesión", "Atención")
                End If

        End Select
    End Sub

    Private Sub apCL_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
        ' Opens the personal-data editor for the deputy in the grid's current row, inside the main
        ' window's document group. It assumes the window hosting this control is a dxwInicio.
        Dim idpersona As Integer = CType(gcDiputados.CurrentItem, ASISTENCIASSESIONES).IDPERSONA
        Dim apPersona As New ucPersona(TipoAplicacionPersona.SOLO_DATOS_PERSONAL, PestañaAAbrir.DEFECTO)
        Dim dx = CType(Window.GetWindow(Me), dxwInicio)
        AbrirUcCL(apPersona, dx.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, idpersona, True)
    End Sub

    Private Sub apCL_EstadoCambiado(EstadoAnterior As EstadosCablin, EstadoNuevo As EstadosCablin) Handles apCL.EstadoCambiado
        Select Case EstadoNuevo
            Case EstadosCablin.Insertando

            Case EstadosCablin.Modificando

        End Select
    End Sub

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Sesion"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "IDSESION"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "SESIONES"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        Me.apCL = ApCabLin
    End Sub

    ''' <summary>
    ''' Builds a new context on the first database listed in the connection data and keeps it in bd
    ''' for the other members.
    ''' </summary>
    Public Function ObtieneContexto(dcn As Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        Me.bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Normal, "", "")
        Return Me.bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Permissions come from the "AP.ADMINISTRATIVOS" entry for the current user.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim Sesion As SESIONES = apCL.DataContext
        ' A session with no start date gives just a space followed by the description, because an
        ' empty nullable date prints as an empty string.
        Return Sesion.FECHAHORAINICIO.ToString + " " + Sesion.DESCRIPCION
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

        ' Session types are the ENUMERACIONES in group "TIPSES", sorted by description.
        cbTipoSesion.ItemsSource = (From enumeracion As ENUMERACIONES In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPSES" Order By enumeracion.DESCRIPCION).ToList
    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim sesion As SESIONES
        cbTurno.ItemsSource = (From enumeracion As ENUMERACIONES In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TURNOS" Order By enumeracion.DESCRIPCION).ToList

        ' A Nothing key means a new session, whose turn defaults to the enumeration coded
        ' "TURNOS.MA". First throws if that code is missing.
        If ValorCampoIndice Is Nothing Then
            sesion = New SESIONES
            sesion.IDTURNO = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TURNOS.MA").IDENUMERACION

        Else
            Dim iSesion As Integer = ValorCampoIndice
            sesion = (From s As SESIONES In bd.SESIONES Where s.IDSESION = iSesion).First
        End If

        Dim l As New List(Of Accion)
        ' Action 1 is the only case apCL_EjecutarAccion handles, and it is preselected in the
        ' host's action selector.
        l.Add(New Accion With {.idAccion = 1, .Descripcion = "AÑADIR / ELIMINAR DIPUTADOS A LA SESIÓN"})

        apCL.ContenedorCL.cbAcciones.ItemsSource = l
        apCL.ContenedorCL.beAcciones.EditValue = 1

        ' Binding the session's own ASISTENCIASSESIONES collection is what lets apCL_Enlazar cast
        ' the current row to ASISTENCIASSESIONES.
        gcDiputados.ItemsSource = sesion.ASISTENCIASSESIONES

        Return sesion

    End Function

    ''' <summary>
    ''' Supplies the unbound "partidopolitico" column, matched case-insensitively, with the party of
    ''' the row's deputy as of the session start.
    ''' </summary>
    Private Sub gcDiputados_CustomUnboundColumnData(sender As Object, e As DevExpress.Xpf.Grid.GridColumnDataEventArgs)
        If e.IsGetData Then
            Select Case e.Column.FieldName.ToLower
                Case "partidopolitico"
                    Dim idPersona As Integer = e.GetListSourceFieldValue("IDPERSONA")
                    Dim sesion As SESIONES = apCL.DataContext
                    Try
                        ' Takes the first legislature membership of the person that began on or
                        ' before the session start, and either ends on or after it or has FECHAFIN
                        ' equal to Nothing. The person's FECHABAJADIETAS must also be after the
                        ' start or equal to Nothing.
                        e.Value = bd.PERSONASLEGISLATURAS.First(Function(x) x.IDPERSONA = idPersona And x.FECHAINICIO <= sesion.FECHAHORAINICIO And (x.FECHAFIN >= sesion.FECHAHORAINICIO Or x.FECHAFIN = Nothing) And (x.PERSONAS.FECHABAJADIETAS > sesion.FECHAHORAINICIO Or x.PERSONAS.FECHABAJADIETAS = Nothing)).PARTIDOSPOLITICOS.NOMBRE
                    Catch ex As Exception
                        ' Any failure, including First finding no match, shows this placeholder
                        ' instead of raising out of the grid.
                        e.Value = " ** DESCONOCIDO EN ESA FECHA **"
                    End Try

            End Select
        End If
    End Sub
End Class
