' Provides the employer contribution account editor's plug-in for the generic ApCabLin host: it
' names the CUENTASCOTIZACIONPATRONAL table and its key, opens the database context, checks
' permissions, fills the IPF type combo and returns the account to edit. EstableceApCabLin and
' ObtieneContexto set the apCL and bd fields, so the host must call them before the permission,
' auxiliary-data and record methods. The tab title is read from the NOMBRE of the entity that the
' host holds as its DataContext.
Imports System.Windows.Controls
Imports bdParlamento
Imports zendaVex
Imports DevExpress.Xpf.Editors
Imports System.Data.Objects
Imports norbeno
Imports DevExpress.Xpf.LayoutControl
Public Class ucCuentaCotizacionPatronal
Implements IApCabLin
    ''' <summary>
    ''' Context set by ObtieneContexto and shared by the permission, combo-source and record
    ''' queries.
    ''' </summary>
    Private bd As parlamentoEntities

    ''' <summary>
    ''' Host supplied by EstableceApCabLin; its DataContext holds the account being edited, and its
    ''' events reach the handler below.
    ''' </summary>
    Private WithEvents apCL As ApCabLin

    Private Sub ucpersona_ValidarControl(sender As Object, e As ValidationEventArgs, ByRef ev As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
        Dim propiedadesTS As PropiedadesTS = sender.parent.propiedadests
    End Sub

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Cuenta Cotizacion Patronal"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "IDCUENTACOTIZACIONPATRONAL"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "CUENTASCOTIZACIONPATRONAL"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        Me.apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As Datos.DatosConexionCliente) As ObjectContext Implements IApCabLin.ObtieneContexto
        ' Always connects to the first database in the client's list.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Normal, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Uses the same "AP.ADMINISTRATIVOS" permission key as the other plug-ins, with the host's
        ' user ID.
        Return GestionParlamento.Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim cuentasCotizacionPatronal As CUENTASCOTIZACIONPATRONAL = apCL.DataContext
        Return cuentasCotizacionPatronal.NOMBRE
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

        ' Origen TIPO IPF

        cbTipoIPF.ItemsSource = (From enumeracion In bd.ENUMERACIONES
                                Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPIPF").ToList
    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim cuenta As CUENTASCOTIZACIONPATRONAL
        ' A Nothing key yields a new, empty account. Any other value is converted to Integer, and
        ' First throws if no account with that ID exists.
        If ValorCampoIndice Is Nothing Then
            cuenta = New CUENTASCOTIZACIONPATRONAL
        Else
            Dim idCuenta As Integer = ValorCampoIndice
            cuenta = (From c In bd.CUENTASCOTIZACIONPATRONAL
                             Where c.IDCUENTACOTIZACIONPATRONAL = idCuenta).First
        End If
        Return cuenta
    End Function

End Class
