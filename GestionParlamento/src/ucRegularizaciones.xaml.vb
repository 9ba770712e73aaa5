Imports bdParlamento
Imports DevExpress.XtraSpreadsheet.DocumentModel.Borders
Imports zendaVex

''' <summary>
''' Lógica de interacción para ucRegularizaciones.xaml
''' </summary>
Partial Public Class ucRegularizaciones
    Implements IApLineas

    Private bd As parlamentoEntities

    Private WithEvents ApLineas As ApLineas

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Regularizaciones"
        End Get
    End Property

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        ' The IRPF history records (key IDHISTORICOIRPF, edited in ucHistoricoIRPF), latest year first.
        DataContext = (From h In bd.HISTORICOIRPF Order By h.ANNO Descending, h.PERSONAS.APELLIDOSNOMBRE).ToList
        gc.ItemsSource = DataContext
    End Sub


    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "IRPF"
        End Get
    End Property

    ''' <summary>
    ''' El programador que realiza el componente hace aquí lo que es necesario para realizar una petición de nuevo objeto.
    ''' </summary>
    Public Sub Nuevo() Implements IApLineas.Nuevo
        Dim uc As New ucHistoricoIRPF
        Dim L As dxwInicio
        ' GetWindow returns Nothing when the control is not inside a window. The host window must
        ' be a dxwInicio, or grupodoc cannot be reached.
        L = Window.GetWindow(Me)
        ' Nothing goes in the key position, so no existing record is given. Enlazar passes a
        ' person id there instead.
        AbrirUcCL(uc, L.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    ''' <summary>
    ''' Variable de almacenamiento del paso de parámetro anterior.
    ''' </summary>
    ''' <param name="ApLin"></param>
    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    ''' <summary>
    ''' El programador que realiza el componente hace aquí lo que es necesario para devolver un contexto de datos Entity Framework creado a partir de los datos de conexión recibidos.
    ''' </summary>
    ''' <param name="dcn"></param>
    ''' <returns></returns>
    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        ' ObtienePermisos reads bd, so this must run first. Only the first database in the
        ' connection data is used.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.MAXIMO, "", "")
        Return bd
    End Function

    ''' <summary>
    ''' El programador que realiza el componente hace aquí lo que es necesario para devolver un objeto Permisos.
    ''' </summary>
    ''' <returns></returns>
    Public Function ObtienePermisos() As zendaVex.Permisos Implements IApLineas.ObtienePermisos
        Dim p As zendaVex.Permisos
        ' This is the same permission key as on the permission screen, checked for the user held
        ' in ApLineas.dsc.
        p = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", ApLineas.dsc.idUsuario)
        Return p
    End Function

    ''' <summary>
    ''' El programador que realiza el componente hace aquí lo que es necesario para devolver un objeto tsGridControl.
    ''' </summary>
    ''' <returns></returns>
    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    ''' <summary>
    ''' Respuesta a acciones de enlace en una rejilla de datos.
    ''' </summary>
    ''' <param name="Celda">Celda que provoca la acción de enlace.</param>
    ''' <param name="Defecto">Indica si se está realizando la carga por defecto de datos en la mimsa.</param>
    Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        ' FieldName is lowered, so each Case label must be written in lower case. "personas.nif"
        ' matches the PERSONAS.NIF column, and any other column does nothing.
        Select Case Celda.Column.FieldName.ToLower
            Case "personas.nif"
                Dim per As PERSONAS
                per = CType(Celda.RowData.Row, HISTORICOIRPF).PERSONAS
                Dim uc As New ucPersona(TipoAplicacionPersona.SOLO_DATOS_PERSONAL, PestañaAAbrir.DEFECTO)
                Dim L As dxwInicio
                ' The same window requirement as in Nuevo applies here.
                L = Window.GetWindow(Me)
                ' The person opens showing only personal data and is located by its IDPERSONA.
                AbrirUcCL(uc, L.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, per.IDPERSONA, True)
        End Select
    End Sub

    ''' <summary>
    ''' El programador que realiza el componente hace aquí lo que es necesario para que devuelva la columna identificadora del objeto.
    ''' </summary>
    ''' <returns></returns>
    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDHISTORICOIRPF"
    End Function

End Class
