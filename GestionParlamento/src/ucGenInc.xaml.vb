Imports zendaVex
Imports bdParlamento

''' <summary>
''' Read-only screen, as ucSalHor, printing the time-control incidences (template GEINHO) of the people in lp over a
''' chosen date range; opened from the person list's template GEINHO (ucPersonas.SeleccionEImpresion).
''' </summary>
Public Class ucGenInc
    Implements IApCabLin
    Private bd As parlamentoEntities
    Private WithEvents apCL As ApCabLin
    Friend lp As List(Of PERSONAS)

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Incidencias de horario"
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

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        Return New Permisos With {.Consultar = True, .Eliminar = False, .Nuevos = False, .Modificar = False, .Otros = False}
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Return Titulo
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        ' The default range runs from the first of the current month to today, so on 15 March it
        ' is 1 March to 15 March. It also registers and preselects the single action, and returns
        ' Nothing because there is no record to load.
        teFechaInicial.EditValue = New Date(Today.Year, Today.Month, 1)
        teFechaFinal.EditValue = Today
        Dim c As New List(Of Accion)
        c.Add(New Accion With {.idAccion = 1, .Descripcion = "INCIDENCIAS DE HORARIO"})
        apCL.ContenedorCL.cbAcciones.ItemsSource = c
        apCL.ContenedorCL.beAcciones.EditValue = c.First.idAccion
        Return Nothing
    End Function

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' bd is created here and is used later by action 1, so the context must be obtained before
        ' that action runs.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Parcial, "", "")
        Return bd
    End Function

    Private Sub apCL_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        ' Only action 1 is handled; any other id does nothing.
        Select Case idAccion
            Case 1
                Try
                    Dim fi As Date? = teFechaInicial.EditValue
                    Dim ff As Date? = teFechaFinal.EditValue
                    ' Both dates must be set before they are compared. Equal dates pass, while an
                    ' end of 9 May with a start of 10 May is rejected.
                    If (Not fi.HasValue) Or (Not ff.HasValue) Then Throw New Exception("Las fechas de inicio y fin son obligatorias")
                    If ff < fi Then Throw New Exception("La fecha de inicio no puede ser posterior a la de fin")
                    ' lp is passed unchanged, and the resulting list is what the report prints.
                    Dim l = AccionesPersonas.ObtieneIncidenciasHorario(bd, lp, fi.Value, ff.Value)
                    ' First throws if no template has code GEINHO, and the Catch shows that as a
                    ' message.
                    Dim idp As Integer = bd.PLANTILLAS.First(Function(x) x.CODIGO = "GEINHO").IDPLANTILLA
                    Dim ht As New Hashtable
                    ' The two range dates are sent to the report under these keys as extra values
                    ' next to the incidence list.
                    ht.Add("FechaInicio", fi)
                    ht.Add("FechaFin", ff)
                    Comun.MuestraImpresos(bd, idp, l, apCL.GrupoDocumentos, zendaVex.Comun.dm.DockController, "", ht, False)
                Catch ex As Exception
                    ' Validation errors, lookup errors and report errors all end here as a
                    ' message, and nothing is rethrown.
                    DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
                End Try
        End Select
    End Sub

End Class
