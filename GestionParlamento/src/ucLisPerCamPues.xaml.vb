' Provides a read-only report screen, hosted by a zendaVex ApCabLin container, that lists people
' who changed position between two dates and opens the result in a print template. ObtieneContexto
' and EstableceApCabLin must run before ObtieneDataContext, which reads both bd and apCL.
' ObtieneDataContext fills in default dates, the single action and the person-type combo. When
' that action fires, the dates are validated, CambioPuesto builds the list, and
' Comun.MuestraImpresos receives the list along with the dates.
Imports System.Data.Entity
Imports bdParlamento
Public Class ucLisPerCamPues
    Implements zendaVex.IApCabLin
    ''' <summary>
    ''' Created only in ObtieneContexto and Nothing until then, so every query in this control
    ''' depends on that call having happened first.
    ''' </summary>
    Dim bd As parlamentoEntities

    Friend lp As List(Of PERSONAS)
    Friend pl As PLANTILLAS

    ''' <summary>
    ''' WithEvents lets the Handles clause on apCL_EjecutarAccion attach as soon as
    ''' EstableceApCabLin assigns the container.
    ''' </summary>
    Private WithEvents apCL As zendaVex.ApCabLin


    Public ReadOnly Property Titulo As String Implements zendaVex.IApCabLin.Titulo
        Get
            Titulo = "Listado de Personas que han Cambiado de Puesto"
        End Get
    End Property
    Public ReadOnly Property CampoIndice As String Implements zendaVex.IApCabLin.CampoIndice
        Get
            CampoIndice = ""
        End Get
    End Property
    Public ReadOnly Property NombreTablaBase As String Implements zendaVex.IApCabLin.NombreTablaBase
        Get
            NombreTablaBase = ""
        End Get
    End Property
    Public Sub EstableceApCabLin(ApCabLin As zendaVex.ApCabLin) Implements zendaVex.IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub
    Public Function ObtienePermisos() As zendaVex.Permisos Implements zendaVex.IApCabLin.ObtienePermisos

        ' Every permission except Consultar is switched off, which makes the screen consult-only.
        Dim p As New zendaVex.Permisos
        p.Eliminar = False
        p.Nuevos = False
        p.Modificar = False
        p.Otros = False
        p.Consultar = True
        ObtienePermisos = p

    End Function
    Public Function ObtieneTituloPestaña() As String Implements zendaVex.IApCabLin.ObtieneTituloPestaña


        ' The container's DataContext must be a SESIONES, or the cast throws; the title is the
        ' start date and time, a space, then the description.
        With CType(apCL.DataContext, SESIONES)
            ObtieneTituloPestaña = .FECHAHORAINICIO.ToString + " " + .DESCRIPCION
        End With

    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements zendaVex.IApCabLin.EstableceOrigenDatosAuxiliares
    End Sub
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object _
                                               Implements zendaVex.IApCabLin.ObtieneDataContext


        ' The default range covers the last 24 hours, so opening at 10:00 gives 10:00 the previous
        ' day through now.
        teFechaInicial.EditValue = Now.Subtract(New TimeSpan(1, 0, 0, 0))
        teFechaFinal.EditValue = Now

        Dim Lista As New List(Of zendaVex.Accion)
        ' Its idAccion of 1 matches the only Case in apCL_EjecutarAccion, and it is preselected
        ' below.
        Lista.Add(New zendaVex.Accion With {.idAccion = 1, .Descripcion = "LISTADO DE PERSONAS QUE CAMBIAN DE PUESTO"})


        apCL.ContenedorCL.cbAcciones.ItemsSource = Lista
        apCL.ContenedorCL.beAcciones.EditValue = Lista.First.idAccion

        ' Person types are enumerations in group GRUPER; the combo's DisplayText, not its value,
        ' is later passed to CambioPuesto as Tipo.
        cbTipoPersona.ItemsSource = (From x In bd.ENUMERACIONES
                        Where x.GRUPOSENUMERACIONES.GRUPO = "GRUPER").ToList

    End Function
    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext _
                               Implements zendaVex.IApCabLin.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), _
                                          NivelLogs.Completo, "", "")
        Return bd
    End Function

    Public Sub apCL_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Select Case idAccion
            Case 1
                Try

                    Dim FechaInicio As Date? = teFechaInicial.EditValue
                    Dim FechaFin As Date? = teFechaFinal.EditValue

                    ' A missing date throws here, and the Catch below turns it into a message box.
                    If FechaInicio Is Nothing Or FechaFin Is Nothing Then
                        Throw New Exception("Las fechas de inicio y fin son obligatorias")
                    End If


                    ' Equal dates pass this check, so a single instant is accepted as a range.
                    If FechaFin < FechaInicio Then
                        Throw New Exception("La fecha de inicio no puede ser posterior a la de fin")
                    End If


                    Dim tp As Integer = (From x In bd.ENUMERACIONES
                       Where x.CODIGO = "TIPPER.ALTOCARGO").First.IDENUMERACION

                    Dim tipoPersona = CambioPuesto(FechaInicio.Value, FechaFin.Value, bd, cbTipoPersona.DisplayText)

                    ' First throws if no template has code LIPECAPU, which also ends in the
                    ' message box.
                    Dim idFuentePlantilla As Integer = (From x In bd.PLANTILLAS
                                                      Where x.CODIGO = "LIPECAPU").First.IDPLANTILLA

                    Dim hp As New Hashtable
                    ' These keys reach the template as parameters alongside the list.
                    hp.Add("FechaInicio", FechaInicio)
                    hp.Add("FechaFin", FechaFin)

                    Comun.MuestraImpresos(bd, idFuentePlantilla, tipoPersona, apCL.GrupoDocumentos, zendaVex.Comun.dm.DockController, "", hp, False)

                Catch ex As Exception
                    DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
                End Try
        End Select
    End Sub
    ''' <summary>
    ''' On any error it shows the message and falls off the end, returning Nothing, which the caller
    ''' then passes on to MuestraImpresos.
    ''' </summary>
    Shared Function CambioPuesto(fi As Date, ff As Date, _
                                 bd As bdParlamento.parlamentoEntities, _
                                 Tipo As String) _
                            As Object
        Try
            ' The list is built by CambiosPuesto.CambioPuesto (this function's code, moved there unchanged).
            Return CambiosPuesto.CambioPuesto(fi, ff, bd, Tipo)
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
        End Try


    End Function
End Class
