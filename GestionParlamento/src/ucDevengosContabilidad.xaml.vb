' Shows accounting accruals without a payroll for one NIF and year in a read-only grid, inside a
' container that works through IApLineas. The caller should pass the ApLineas object through
' EstableceApLin and open the connection with ObtieneContexto before EstableceDataContext and
' ObtienePermisos, because both of those read the connection and ObtienePermisos also reads
' ApLineas.
Imports norbeno.Datos
Imports zendaVex
Imports bdParlamento

Public Class ucDevengosContabilidad
    Implements IApLineas  'Para que pueda recibir el objeto ApLin
    Dim bd As parlamentoEntities
    Dim WithEvents ApLineas As ApLineas 'Muchos usuarios de esta interface IApLineas tendran que establecer esta propiedad
    Dim _NIF As String
    Dim _Año As Integer

    Sub New(NIF As String, Año As Integer)
        _NIF = NIF
        _Año = Año
        ' Llamada necesaria por el diseñador.
        InitializeComponent()
    End Sub

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Devengos Contabilidad NIF:" & _NIF & " Año " & _Año
        End Get
    End Property

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) _
     Implements ICambioDatacontext.EstableceDataContext
        'Primera carga de DataContext
        Try
            ' bd must already come from ObtieneContexto.
            Dim l = DevengosContabilidad.DevengosSinNomina(bd, _NIF, _Año)

            ' The same list goes back through the ByRef parameter and is bound to grid gc; if
            ' loading fails, a message box shows and DataContext keeps its old value.
            DataContext = l
            gc.ItemsSource = l
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements ICambioDatacontext.NombreTablaBase
        Get
            Return "DEVENGOS"
        End Get
    End Property

    Public Sub Nuevo() Implements ICambioDatacontext.Nuevo
        ' Adding records does nothing here.
        Return
    End Sub

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext _
     Implements IApLineas.ObtieneContexto
        ' Only the first database in the connection data is used, and only errors are logged.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.SoloErrores, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As zendaVex.Permisos _
     Implements IApLineas.ObtienePermisos
        Dim p = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", ApLineas.dsc.idUsuario)
        ' Adding, changing and deleting are always turned off, whatever the stored permissions
        ' allow.
        p.Nuevos = False
        p.Modificar = False
        p.Eliminar = False
        Return p
    End Function

    Public Function ObtieneRejilla() As zendaVex.tsGridControl _
     Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDDEVENGO"
    End Function

End Class
