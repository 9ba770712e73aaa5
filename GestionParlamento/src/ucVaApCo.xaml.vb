' Serves a read-only yearly report of vacation days, personal-leave days and compensation hours
' inside a host header/lines container reached through IApCabLin. The host must call
' EstableceApCabLin first, because the tab title and action setup read apCL. ObtieneContexto opens
' the entity context that the report action later queries. ObtieneDataContext seeds the year and
' the single action, and the EjecutarAccion handler then builds the data and shows the printed
' template.
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Bars
Imports System.Data.Objects
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports zendaVex, bdParlamento
Imports ListadosParlamento
Imports norbeno.Utilidades
Imports System.Data.Entity
Imports DevExpress.Xpf.DocumentViewer, DevExpress.Xpf.LayoutControl

Partial Public Class ucVaApCo
    Implements IApCabLin

#Region "Conexión Entiry Framework"
    ''' <summary>
    ''' Created by ObtieneContexto from the first database in the connection data, so that call must
    ''' come before any action runs.
    ''' </summary>
    Dim bd As parlamentoEntities
#End Region

#Region "Propiedades"
    ''' <summary>
    ''' WithEvents lets apCL_EjecutarAccion receive the container's EjecutarAccion event.
    ''' </summary>
    Private WithEvents apCL As ApCabLin

    ''' <summary>
    ''' Passed unchanged to the report data query alongside the year.
    ''' </summary>
    Friend lp As List(Of PERSONAS)
    Friend pl As PLANTILLAS
#End Region

#Region "Implementación IApCabLin"

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Informe de días de Vacaciones, Asuntos Personales y horas de Compensación"
        End Get
    End Property
    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            ' No index field or base table is needed, since ObtieneDataContext ignores the index
            ' value and returns Nothing.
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

    ''' <summary>
    ''' Only consulting is allowed, so the host offers no add, edit or delete.
    ''' </summary>
    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        Dim p As New Permisos
        With p
            .Eliminar = False
            .Nuevos = False
            .Modificar = False
            .Otros = False
            .Consultar = True
        End With
        Return p
    End Function


    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        ' DirectCast throws unless the container's DataContext is a SESIONES.
        With DirectCast(apCL.DataContext, SESIONES)
            Return .FECHAHORAINICIO.ToString & " " & .DESCRIPCION
        End With
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        ' Defaults the report year to the current year.
        teAño.EditValue = Now.Year

        Dim accionesDisponibles As New List(Of Accion) From {
            New Accion With {.idAccion = 1, .Descripcion = "GENERA INFORME"}
        }
        ' A single action with id 1 is listed and preselected, matching the only Case in the
        ' handler.
        DirectCast(apCL.ContenedorCL.cbAcciones, LookUpEditSettingsBase).ItemsSource = accionesDisponibles
        apCL.ContenedorCL.beAcciones.EditValue = accionesDisponibles.First.idAccion

        Return Nothing
    End Function

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Completo, "", "")
        Return bd
    End Function
#End Region

#Region "Acciones"

    Private Sub apCL_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Select Case idAccion
            Case 1
                Try

                    ' Implicit conversion throws for a non-numeric year, which the Catch below
                    ' reports.
                    Dim anyo As Integer = teAño.EditValue
                    Dim lfiVac = ListadosParlamento.ListadosParlamento.ObtieneDatosVacAsPrCon(bd, anyo, lp)
                    ' First throws if no template has code VAAPCO.
                    Dim idplantilla = (From x In bd.PLANTILLAS Where x.CODIGO = "VAAPCO").First.IDPLANTILLA
                    Dim parametros = New Hashtable From {{"year", anyo}}
                    Comun.MuestraImpresos(bd, idplantilla, lfiVac, apCL.GrupoDocumentos, zendaVex.Comun.dm.DockController, "", parametros, False)

                Catch ex As Exception
                    ' Every error is only shown to the user, not rethrown.
                    DXMessageBox.Show(ex.Message, "Atención")
                End Try


        End Select

    End Sub

#End Region

End Class
