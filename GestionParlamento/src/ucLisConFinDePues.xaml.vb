Imports System.IO
Imports zendaVex

Public Class ucLisConFinDePues
    Implements IApCabLin
    ''' <summary>
    ''' Set by EstableceApCabLin. Because it is WithEvents, apCL_EjecutarAccion receives its
    ''' EjecutarAccion event, and ObtieneTituloPestaña and ObtieneDataContext dereference it, so it
    ''' must be set before either runs.
    ''' </summary>
    Private WithEvents apCL As zendaVex.ApCabLin
    ''' <summary>
    ''' Assigned only by ObtieneContexto, so that call must come before action 1 uses it.
    ''' </summary>
    Dim bd As bdParlamento.parlamentoEntities
    Friend lp As List(Of bdParlamento.PERSONAS)
    Friend pl As bdParlamento.PLANTILLAS

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Listado de Personas que tiene fin de Puesto"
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

    Public Sub EstableceApCabLin(ApCabLin As zendaVex.ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin

    End Sub

    ''' <summary>
    ''' Only Consultar is granted, so this view allows no create, edit, delete or other operations.
    ''' </summary>
    Public Function ObtienePermisos() As zendaVex.Permisos Implements IApCabLin.ObtienePermisos
        Dim p As New zendaVex.Permisos
        p.Eliminar = False
        p.Nuevos = False
        p.Modificar = False
        p.Otros = False
        p.Consultar = True
        Return p
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        ' The container's DataContext is cast to a session, so the tab title reads as the
        ' session's start date-time, a space, then its description.
        Dim se As bdParlamento.SESIONES = apCL.DataContext
        Return se.FECHAHORAINICIO.ToString & " " & se.DESCRIPCION
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

    End Sub

    ''' <summary>
    ''' Both parameters are ignored and Nothing is returned.
    ''' </summary>
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext

        ' Defaults to this time yesterday.
        teFechaInicial.EditValue = Now.Subtract(New TimeSpan(1, 0, 0, 0))

        Dim la As New List(Of zendaVex.Accion)
        ' Registers a single action and preselects it. Its id 1 is the only case
        ' apCL_EjecutarAccion handles.
        la.Add(New zendaVex.Accion With {.idAccion = 1, .Descripcion = "LISTADO DE PERSONAS QUE TIENE FIN DE PUESTO"})
        apCL.ContenedorCL.cbAcciones.ItemsSource = la
        apCL.ContenedorCL.beAcciones.EditValue = la.First.idAccion

        Return Nothing
    End Function

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' Only the first database listed in the connection data is opened.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.Normal, "", "")
        Return bd
    End Function

    Public Sub apCL_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        ' Any other action id does nothing.
        Select Case idAccion
            Case 1
                Try

                    Dim fechaInicial As Date? = teFechaInicial.EditValue

                    ' The listing is built and written by FinPuesto.GeneraListadoFinPuesto (this action's code, moved there unchanged).
                    FinPuesto.GeneraListadoFinPuesto(bd, fechaInicial)

                    ' Opens the spreadsheet at this fixed path with whatever program the system
                    ' associates with .xls files.
                    Process.Start("c:\tmp\LISTADOFINPUESTO.xls")

                    ' Reached only if the listing and the file opening did not throw, so a failure
                    ' skips saving.
                    bd.SaveChanges()

                Catch ex As Exception
                    ' Every exception from listing, opening or saving ends here as a message box
                    ' and is not rethrown.
                    DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
                End Try
        End Select
    End Sub

End Class
