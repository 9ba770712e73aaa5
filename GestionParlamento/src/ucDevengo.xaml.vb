' A tab for a single "DEVENGOS" record that plugs into a host ApCabLin through the IApCabLin
' interface, giving it a title, key field, table name, data context and permissions. The host must
' call EstableceApCabLin and ObtieneContexto first, since later members read apCL and bd.
' ObtieneDataContext then either builds a new record for the perceptor given to the constructor or
' loads an existing one by IDDEVENGO. EstableceOrigenDatosAuxiliares fills the combo boxes from
' enumeration groups in the same context.
Imports zendaVex
Imports bdParlamento
Imports DevExpress.Office.Utils
Imports System.Data.Objects.DataClasses
Imports System.Data.Objects
Imports ListadosParlamento
Imports System.Data.Entity
Public Class ucDevengo
    Implements IApCabLin
    ''' <summary>
    ''' Set only by the constructor and read only when ObtieneDataContext creates a new record.
    ''' </summary>
    Friend _idPerceptor As Integer
    ''' <summary>
    ''' Stays Nothing until ObtieneContexto runs, and every query below depends on it.
    ''' </summary>
    Dim bd As parlamentoEntities

    ''' <summary>
    ''' Assigned by EstableceApCabLin and read for the user id and the current record.
    ''' </summary>
    Private WithEvents apCL As ApCabLin

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Devengo"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "IDDEVENGO"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "DEVENGOS"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' Each call opens a new context on the first database of dcn and replaces the previous
        ' one.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.INTENSIVOFICHEROSXML, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As zendaVex.Permisos Implements IApCabLin.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.GESTIONECONOMICA", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        ' The host's DataContext is assumed to be a DEVENGOS, and its date becomes the tab text.
        Dim devengoActual As DEVENGOS = apCL.DataContext
        Return devengoActual.FECHA
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

        ' Each combo lists one enumeration group sorted by description, and ToList runs the query
        ' once so binding does not query again.
        cbDiscapacidad.ItemsSource = (From enumeracion As ENUMERACIONES In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "MINUS" Order By enumeracion.DESCRIPCION).ToList()
        cbSituacionFamiliar.ItemsSource = (From enumeracion As ENUMERACIONES In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "SITFAM" Order By enumeracion.DESCRIPCION).ToList()
        cbContratooRelacion.ItemsSource = (From enumeracion As ENUMERACIONES In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "CONREL" Order By enumeracion.DESCRIPCION).ToList()

        cbClave.ItemsSource = (From enumeracion As ENUMERACIONES In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "CLAVDEV" Order By enumeracion.DESCRIPCION).ToList()
        cbSubClave.ItemsSource = (From enumeracion As ENUMERACIONES In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "SUBCLAVDEV" Order By enumeracion.DESCRIPCION).ToList()
    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext

        Dim devengoActual As DEVENGOS
        ' With no key value, a new record is built for the constructor's perceptor.
        If ValorCampoIndice Is Nothing Then
            devengoActual = New DEVENGOS()
            ' First throws if no perceptor has that id.
            Dim pe As PERCEPTORES = bd.PERCEPTORES.First(Function(x) x.IDPERCEPTOR = _idPerceptor)
            devengoActual.PERCEPTORES = pe
            devengoActual.EJERCICIO = Now.Year
            devengoActual.FECHA = Now.Date
            devengoActual.FECHAFISCALIZACION = Now.Date
        Else
            ' CInt throws if the key value cannot be converted to an integer.
            Dim hoi As Integer = CInt(ValorCampoIndice)
            devengoActual = bd.DEVENGOS.First(Function(x) x.IDDEVENGO = hoi)
        End If
        Return devengoActual
    End Function

    Public Sub New(ByVal idPercetor As Integer)

        Me._idPerceptor = idPercetor

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub
End Class
