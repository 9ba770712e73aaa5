' A WPF user control that plugs into the zendaVex header/line framework to edit one PERCEPTORES
' record and list its DEVENGOS in a grid. The framework hands in its ApCabLin through
' EstableceApCabLin and gets the entity context from ObtieneContexto, which stores it in bd.
' Permissions, lookups and record loading all query bd, so they depend on that context being
' created first. Grid links and the single action both open a ucDevengo in the start window's
' document group.
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports zendaVex
Imports bdParlamento

Public Class ucPerceptor
    Implements zendaVex.IApCabLin
    Private bd As parlamentoEntities
    Private WithEvents apCL As zendaVex.ApCabLin

#Region "Métodos e interfaz IApCabLin"
    ReadOnly Property Titulo As String Implements zendaVex.IApCabLin.Titulo
        Get
            Return "Perceptor"
        End Get
    End Property

    ReadOnly Property CampoIndice As String Implements zendaVex.IApCabLin.CampoIndice
        Get
            Return "IDPERCEPTOR"
        End Get
    End Property

    ReadOnly Property NombreTablaBase As String Implements zendaVex.IApCabLin.NombreTablaBase
        Get
            Return "PERCEPTORES"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements zendaVex.IApCabLin.EstableceApCabLin
        Me.apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements zendaVex.IApCabLin.ObtieneContexto
        ' Connects to the first database listed in dcn.BasesDatos and keeps the context in bd for
        ' every later query in this control.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.Normal, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As zendaVex.Permisos Implements zendaVex.IApCabLin.ObtienePermisos
        ' Needs both bd and apCL to be set, since the user id comes from apCL.dsc.
        Return Comun.ObtienePermisos(bd, "AP.GESTIONECONOMICA", Me.apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements zendaVex.IApCabLin.ObtieneTituloPestaña
        ' The framework's DataContext is the PERCEPTORES object returned by ObtieneDataContext.
        Dim pe As bdParlamento.PERCEPTORES = Me.apCL.DataContext
        Return pe.APELLIDOSNOMBREDENOMINACION
    End Function


    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

        Me.cbProvincia.ItemsSource = bd.PROVINCIAS.OrderBy(Function(provincia) provincia.NOMBRE).ToList


    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim c As PERCEPTORES
        ' Nothing means a new perceptor; otherwise the value goes through CInt, and First throws
        ' when no row matches, for example index 7 with no perceptor 7.
        If ValorCampoIndice Is Nothing Then
            c = New PERCEPTORES
        Else
            Dim hrw As Integer = CInt(ValorCampoIndice)
            c = (From p In bd.PERCEPTORES Where p.IDPERCEPTOR = hrw).First

        End If
        Me.gcDevengos.ItemsSource = c.DEVENGOS

        Dim acciones As New List(Of Accion)
        ' Action id 1 is the only case apCL_EjecutarAccion handles, and it is preselected below.
        acciones.Add(New Accion() With {.idAccion = 1, .Descripcion = "AÑADIR DEVENGO"})
        Me.apCL.ContenedorCL.cbAcciones.ItemsSource = acciones
        Me.apCL.ContenedorCL.beAcciones.EditValue = 1
        Return c
    End Function


    Private Sub apCL_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar

        ' Reads the grid's selected devengo, so a row must be current when the link fires.
        Dim idDevengo As Integer = CType(Me.gcDevengos.CurrentItem, DEVENGOS).IDDEVENGO

        Dim ventana = New ucDevengo(idDevengo)
        Dim VentanaInicio As dxwInicio = CType(Window.GetWindow(Me), dxwInicio)
        ' Passes idDevengo as the index value so the existing devengo is loaded, whereas the
        ' action path passes Nothing.
        Comun.AbrirUcCL(ventana, VentanaInicio.grupodoc, Nothing, Me.apCL.dcfg, Me.apCL.dcn, 0, Me.apCL.dsc, Me.apCL.OtrosParametros, idDevengo, True)

    End Sub

    Private Sub apCL_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion

        Select Case idAccion

            Case 1
                Dim resultadoGuardar As Boolean = True

                ' In Mantenimiento the record is saved first; when Guardar returns True,
                ' resultadoGuardar becomes False and no window opens.
                If apCL.Estado = zendaVex.EstadosCablin.Mantenimiento Then
                    If apCL.Guardar(Nothing, Nothing, True, False) = True Then
                        resultadoGuardar = False
                    End If
                End If

                If resultadoGuardar Then
                    Dim pe As bdParlamento.PERCEPTORES = Me.apCL.DataContext
                    ' The constructor here receives the perceptor id rather than a devengo id.
                    Dim ventana = New ucDevengo(pe.IDPERCEPTOR)
                    Dim VentanaInicio As dxwInicio = CType(Window.GetWindow(Me), dxwInicio)
                    Comun.AbrirUcCL(ventana, VentanaInicio.grupodoc, Nothing, Me.apCL.dcfg, Me.apCL.dcn, 0, Me.apCL.dsc, Me.apCL.OtrosParametros, Nothing, True)
                End If
        End Select
    End Sub
#End Region

End Class
