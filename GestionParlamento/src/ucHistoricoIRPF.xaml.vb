''' <summary>
''' Edits one HISTORICOIRPF record through the zendaVex IApCabLin interface, with apCL as the shared
''' controller and bd as the shared database context. EstableceApCabLin and ObtieneContexto must run
''' before the other members, because they fill apCL and bd, which the rest read. ObtieneDataContext
''' loads the record, binds its child grids and person fields, and stores it in apCL.DataContext,
''' where ObtieneTituloPestaña reads it back. When the state becomes Navegando, the view is made
''' read-only.
''' </summary>
Public Class ucHistoricoIRPF
    Implements zendaVex.IApCabLin

    Private bd As bdParlamento.parlamentoEntities

#Region "IApCabLin "

    Private WithEvents apCL As zendaVex.ApCabLin

    ''' <summary>
    ''' Only the Navegando state is handled; any other state change leaves the view unchanged.
    ''' </summary>
    Private Sub apCL_EstadoCambiado(EstadoAnterior As zendaVex.EstadosCablin, EstadoNuevo As zendaVex.EstadosCablin) Handles apCL.EstadoCambiado
        Select Case EstadoNuevo
            Case zendaVex.EstadosCablin.Navegando
                apCL.EstableceSoloLectura()
        End Select
    End Sub

    Public ReadOnly Property Titulo As String Implements zendaVex.IApCabLin.Titulo
        Get
            Return "Historico IRPF"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements zendaVex.IApCabLin.CampoIndice
        Get
            Return "IDHISTORICOIRPF"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements zendaVex.IApCabLin.NombreTablaBase
        Get
            Return "HISTORICOIRPF"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As zendaVex.ApCabLin) Implements zendaVex.IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements zendaVex.IApCabLin.ObtieneContexto
        ' Only the first database in the connection data is used, and the context is kept in bd
        ' for the later queries.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.Default, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As zendaVex.Permisos Implements zendaVex.IApCabLin.ObtienePermisos
        Dim pm As zendaVex.Permisos

        ' Permissions are read for the "AP.ADMINISTRATIVOS" key and the current user, then delete
        ' and create are turned off, so records can only be viewed or edited here.
        pm = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
        pm.Eliminar = False
        pm.Nuevos = False

        Return pm
    End Function

    Public Function ObtieneTituloPestaña() As String Implements zendaVex.IApCabLin.ObtieneTituloPestaña
        Dim h As bdParlamento.HISTORICOIRPF

        ' Expects DataContext to hold the HISTORICOIRPF set by ObtieneDataContext, with its
        ' PERSONAS reachable.
        h = apCL.DataContext
        Return h.PERSONAS.NOMBRE & " " & h.PERSONAS.APELLIDOS & " Fecha Cálculo: " & h.FECHACALCULO.ToString

    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements zendaVex.IApCabLin.EstableceOrigenDatosAuxiliares


        ' Each combo is filled from ENUMERACIONES filtered by its group code; the BackGround flag
        ' is not read.
        Dim lst1 = (From enumeracion In bd.ENUMERACIONES
                   Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "SITFAM").ToList

        cbSituacionFamiliar.ItemsSource = lst1

        Dim lst2 = (From enumeracion In bd.ENUMERACIONES
                   Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "SITLAB").ToList

        cbSituacionLaboral.ItemsSource = lst2

        Dim lst4 = (From enumeracion In bd.ENUMERACIONES
                   Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPCON").ToList

        cbContratoORelacion.ItemsSource = lst4


        Dim lst3 = (From tm In bd.ENUMERACIONES
                    Where tm.GRUPOSENUMERACIONES.GRUPO = "MINUS").ToList

        cbDiscapacidad.ItemsSource = lst3

    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements zendaVex.IApCabLin.ObtieneDataContext

        Dim h As bdParlamento.HISTORICOIRPF
        ' Nothing means a new record, and in that case the child grids get no new source.
        If ValorCampoIndice Is Nothing Then
            h = New bdParlamento.HISTORICOIRPF
        Else
            Dim IdHistorico = CInt(ValorCampoIndice)
            ' First throws if no row has the requested id.
            h = (From i In bd.HISTORICOIRPF
                Where i.IDHISTORICOIRPF = IdHistorico).First

            gcHijos.ItemsSource = h.HIJOSHISTORICOIRPF
            gcAscendientes.ItemsSource = h.ASCENDIENTESHISTORICOIRPF

        End If
        apCL.DataContext = h
        ' The name and NIF boxes bind to the related person rather than to the history record
        ' itself.
        teApellidos.DataContext = h.PERSONAS
        teNombre.DataContext = h.PERSONAS
        teNIF.DataContext = h.PERSONAS

        Return h
    End Function

#End Region

End Class
