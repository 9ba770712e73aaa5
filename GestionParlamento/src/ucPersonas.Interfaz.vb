Imports System.Windows
Imports bdParlamento
Imports zendaVex

''' <summary>Main piece of the person list: context, permissions, rows and action list.</summary>
Partial Public Class ucPersonas

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Personas"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "PERSONAS"
        End Get
    End Property

    ''' <summary>
    ''' ApLineas is declared WithEvents, so this assignment attaches the Handles clauses of this
    ''' class (Cargado, Enlazar, EjecutarAccion, ImprimirPlantilla) to the given instance. Those
    ''' handlers and most methods here read ApLineas, so this must run before them.
    ''' </summary>
    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        ' Opens a new context on the first database in the connection data and keeps it in bd,
        ' which permissions, rows, templates and every action read. Calling this again replaces
        ' bd, and entities loaded before stay tracked by the previous context.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.Normal, "", "")
        Return bd
    End Function

    ''' <summary>As ucDiputados: the card and time-control modes neither create nor delete.</summary>
    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        Dim p = Comun.ObtienePermisos(bd, "AP.PERSONAL", ApLineas.dsc.idUsuario)
        ' The parameter text is lowered first, so "Tarjetas" also matches. Only Eliminar and
        ' Nuevos are cleared, and every other permission keeps the value it was read with.
        If ApLineas.OtrosParametros.ToLower.Contains("tarjetas") Or ApLineas.OtrosParametros.ToLower.Contains("controlhorario") Then
            p.Eliminar = False
            p.Nuevos = False
        End If
        Return p
    End Function

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        ' A box counts only when ticked: an unchecked or indeterminate box passes False. The new
        ' list goes back through the ByRef parameter, and cbFiltros_checked assigns it to
        ' DataContext. BackGround is not used.
        DataContext = AccionesPersonas.ObtienePersonas(bd, cbPersonalBaja.IsChecked = True, cbDiputados.IsChecked = True)
    End Sub

    Sub Nuevo() Implements IApLineas.Nuevo
        Dim w As dxwInicio = Window.GetWindow(Me)
        ' Passes Nothing where Enlazar passes the current IDPERSONA, so the person screen opens
        ' with no person id, in personal-data mode whatever the parameters say.
        Comun.AbrirUcCL(New ucPersona(TipoAplicacionPersona.SOLO_DATOS_PERSONAL, PestañaAAbrir.DEFECTO), w.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc,
                         ApLineas.OtrosParametros, Nothing, True)
    End Sub

    ''' <summary>Fills the action list (the cases of ApLineas_EjecutarAccion) and the print templates.</summary>
    Private Sub ApLineas_Cargado() Handles ApLineas.Cargado
        ' Each idAccion must equal a Case of ApLineas_EjecutarAccion, because an id with no Case
        ' does nothing there.
        Dim acciones As New List(Of Accion) From {
            New Accion With {.idAccion = 1, .Descripcion = "CALCULAR / REGULARIZAR IRPF"},
            New Accion With {.idAccion = 2, .Descripcion = "ESTABLECER LA SITUACIÓN ANTERIOR DEL IRPF"},
            New Accion With {.idAccion = 3, .Descripcion = "IMPORTAR SEGUROS DE ACCIDENTE"},
            New Accion With {.idAccion = 4, .Descripcion = "IMPORTAR PRODUCTIVIDADES"},
            New Accion With {.idAccion = 5, .Descripcion = "COMPARAR IRPF CON FICHERO SALIDA AEAT"},
            New Accion With {.idAccion = 6, .Descripcion = "ESTABLECER CAUSA DE REGULARIZACIÓN"},
            New Accion With {.idAccion = 7, .Descripcion = "CUADRO RETRIBUCIONES"},
            New Accion With {.idAccion = 8, .Descripcion = "CREAR TIPO DE PUESTO DE TRABAJO EN PERSONAS"}}
        ApLineas.ContenedorL.cbAcciones.ItemsSource = acciones
        ApLineas.ContenedorL.beAcciones.EditValue = acciones.First.idAccion
        ApLineas.ContenedorL.cbPlantillaAImprimir.ItemsSource = Comun.ObtienePlantillas(bd, {"GRUPLA.PERSONAS"}, False)
        ' From here on, ticking or unticking a filter box reloads the list.
        cargado = True
    End Sub

End Class

''' <summary>The row keeper of the grid's XAML resource "adatosPersonas" (ucPersonas.xaml).</summary>
Public Class DataSources_adatosPersonas
End Class
