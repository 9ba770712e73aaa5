' Shows rooms in a grid, with a combo of location values taken from the UBISALA enumeration group.
' Unlike the course list, the grid is bound straight to the SALAS set instead of a copied list,
' and the toolbar hides New and the state item while showing Save. As in the course screen, bd
' exists only after ObtieneBD, and the data and permission methods rely on it.
Option Explicit On
Option Strict On
Imports System.Windows.Controls
Imports bdParlamento
Imports zendaVex

''' <summary>
''' Lógica de interacción para ucSalas.xaml
''' </summary>
Partial Public Class ucSalas
    Inherits zendaVex.tsUserControl
    Dim bd As parlamentoEntities


    Public Sub New()

    ' Esta llamada es exigida por el diseñador.
        InitializeComponent()

    ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub


    Public Overrides Sub Cargado()
        ' This is the reverse of the course list, which shows New and does not touch Save.
        ContenedorAplicacion.siEstado.IsVisible = False
        ContenedorAplicacion.btNuevo.IsVisible = False

        ContenedorAplicacion.btGuardar.IsVisible = True

    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As zendaVex.Comun.EstadosAplicacion
        gcSalas.ItemsSource = bd.SALAS

        Return zendaVex.Comun.EstadosAplicacion.Lectura
    End Function

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        ' Keeps only enumerations whose group code is exactly UBISALA; ToList then runs the query
        ' once to fill the location combo.
        Dim QueryEnumeraciones = From enumeracion In bd.ENUMERACIONES
                           Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "UBISALA"
            cbUbicacion.ItemsSource = QueryEnumeraciones.ToList
    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Salas"
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get

            Return "Salas"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "SALAS"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Salas"
        End Get
    End Property

    Public Overrides Function ObtieneBD() As Object
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Ninguno, "", "")
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As Permisos
        ' Uses the same AP.ADMINISTRATIVOS profile as the course list, read through bd, so
        ' ObtieneBD must have run first.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Utilidades.dsc.idUsuario)
    End Function

End Class
