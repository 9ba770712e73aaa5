' A WPF control edits one schedule record (HORARIOS) and lists its exceptions in a grid, driven by
' an ApCabLin host through the IApCabLin members. The host must call EstableceApCabLin and
' ObtieneContexto first, because later members read the shared apCL and bd fields.
' ObtieneDataContext loads or creates the record, fills the grid and offers one action. Running
' that action saves and opens a ucExcepcionHorario editor for a new exception, while the Enlazar
' handler opens the same editor for the selected one.
Imports System.Data.Objects.SqlClient
Imports System.Windows.Controls
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Grid
Imports zendaVex

Public Class ucHorario
    Inherits UserControl
    Implements IApCabLin
    Private bd As bdParlamento.parlamentoEntities
    WithEvents apCL As ApCabLin

    Private Sub apCL_AntesGuardar(ByVal sender As System.Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable) Handles apCL.AntesGuardar

    End Sub

    Private Sub apCL_EjecutarAccion(ByVal sender As System.Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByVal idAccion As Integer) Handles apCL.EjecutarAccion
        Select Case idAccion
            Case 1
                ' The editor opens only when Guardar returns False.
                If Not apCL.Guardar(Nothing, Nothing, False, False) Then
                    Dim hor = DirectCast(apCL.DataContext, bdParlamento.HORARIOS)
                    Dim uc As New ucExcepcionHorario(hor.IDHORARIO)
                    Dim vent = DirectCast(System.Windows.Window.GetWindow(Me), dxwInicio)
                    ' Passing Nothing as the id makes the editor start a new exception for this
                    ' schedule.
                    AbrirUcCL(uc, vent.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, Nothing, True)
                End If
        End Select
    End Sub

    Private Sub apCL_Enlazar(ByVal Celda As DevExpress.Xpf.Grid.EditGridCellData, ByVal Defecto As Boolean) Handles apCL.Enlazar
        Dim ap = DirectCast(apCL.DataContext, bdParlamento.HORARIOS)
        ' A grid row must be current, since CurrentItem is cast straight to an exception entity
        ' and its id read.
        Dim idex = DirectCast(gcExcepcionesHorarios.CurrentItem, bdParlamento.EXCEPCIONESHORARIOS).IDEXCEPCIONHORARIO
        Dim uc As New ucExcepcionHorario(ap.IDHORARIO)
        Dim vent = DirectCast(System.Windows.Window.GetWindow(Me), dxwInicio)
        ' Unlike the action path, idex is passed so the editor opens that existing exception.
        AbrirUcCL(uc, vent.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, idex, True)
    End Sub


    Private Sub apCL_EstadoCambiado(ByVal EstadoAnterior As EstadosCablin, ByVal EstadoNuevo As EstadosCablin) Handles apCL.EstadoCambiado
        Select Case EstadoNuevo
            Case EstadosCablin.Insertar

        End Select
    End Sub

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Horario"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "IDHORARIO"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "HORARIOS"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' The context is built on the first database of the connection data with Debug logging,
        ' and is stored in bd for the other members.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.Debug, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Permissions are read under the key "AP.ADMINISTRATIVOS" for the current user, through
        ' the context from ObtieneContexto.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim apc = DirectCast(apCL.DataContext, bdParlamento.HORARIOS)
        Return apc.DESCRIPCION
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim apc As bdParlamento.HORARIOS
        ' Nothing means a new, unsaved schedule with no exceptions.
        If ValorCampoIndice Is Nothing Then
            apc = New bdParlamento.HORARIOS
        Else
            Dim valor = CInt(ValorCampoIndice)
            ' First throws if no schedule has this id.
            apc = (From h In bd.HORARIOS
                      Where h.IDHORARIO = valor).First
        End If
        ' ToList gives the grid a snapshot, so it changes only when this method runs again.
        gcExcepcionesHorarios.ItemsSource = apc.EXCEPCIONESHORARIOS.ToList
        Dim lista As New List(Of Accion)
        ' Id 1 must match the Case 1 branch in apCL_EjecutarAccion.
        lista.Add(New Accion With {.idAccion = 1, .Descripcion = "AÑADE NUEVA EXCEPCIÓN A ESTE HORARIO"})
        apCL.ContenedorCL.cbAcciones.ItemsSource = lista
        ' The single action is preselected so it can run without being chosen.
        apCL.ContenedorCL.beAcciones.EditValue = lista.First.idAccion

        Return apc
    End Function
End Class
