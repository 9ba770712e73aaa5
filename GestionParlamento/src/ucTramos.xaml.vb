' Provides a grid editor for every TIPOSTRAMOS row, run by an ApCabLin host through IApCabLin. The
' host must pass its ApCabLin and call ObtieneContexto first, because the permission, lookup and
' grid methods all use the bd context that call opens. The grid edits a BindingList built over the
' loaded entities. Rows added in the grid are queued in the context, and a just-added row that is
' deleted before saving is detached. When the host finishes loading, the ilNuevo and ilEstado
' toolbar links are hidden.
Imports zendaVex
Imports norbeno
Imports DevExpress.Xpf.Grid
Imports DevExpress.Data.Summary

Partial Public Class ucTramos
    Implements IApCabLin

    'para que no haya que poner bd.entidad.objeto sino directamente bd.objeto
    Dim bd As bdParlamento.parlamentoEntities

    ''' <summary>
    ''' WithEvents is needed so the host's Cargado event reaches apCL_Cargado.
    ''' </summary>
    Private WithEvents apCL As ApCabLin

    ''' <summary>
    ''' Rebuilt on each ObtieneDataContext call; WithEvents makes its ListChanged events reach
    ''' bl_ListChanged.
    ''' </summary>
    Private WithEvents bl As System.ComponentModel.BindingList(Of bdParlamento.TIPOSTRAMOS)

    ''' <summary>
    ''' Holds the last row added through the grid, so a later deletion can tell whether that unsaved
    ''' row was removed.
    ''' </summary>
    Private nuevo As bdParlamento.TIPOSTRAMOS

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return ""
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "TIPOSTRAMOS"
        End Get
    End Property

    Public Function ObtieneContexto(dcn As Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' Only the first database in the connection data is used.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.ConErrores, "", "")
        Return bd
    End Function

    Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Requires both bd and apCL to be set already.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Return "Tramos"
    End Function

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Tramos"
        End Get
    End Property

    Private Sub apCL_Cargado() Handles apCL.Cargado
        ' First throws if the first bar has no link with this name.
        Dim ili = From it In apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks Where it.Name = "ilNuevo" Select it

        Dim i = ili.First
        i.IsVisible = False

        Dim ili2 = From it In apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks Where it.Name = "ilEstado" Select it

        Dim i2 = ili2.First
        i2.IsVisible = False

    End Sub

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        Try
            ' Nothing is read here; each ToList below runs its own filtered query.
            Dim qENUM = From enumeracion In bd.ENUMERACIONES

            ' ENUMERACIONES
            Dim lENUMTipoFichero As List(Of bdParlamento.ENUMERACIONES) = qENUM.Where(Function(enumeracion) enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPTRAXML").ToList
            cbTipoFichero.ItemsSource = lENUMTipoFichero
            Dim qTramo = From cta In bd.TIPOSTRAMOS Order By cta.CODIGO
            Dim ltipoTramo As List(Of bdParlamento.TIPOSTRAMOS) = qTramo.ToList
            cbCodigoTramoAcumulado.ItemsSource = ltipoTramo

            Dim lENUMRegimenAplicacion As List(Of bdParlamento.ENUMERACIONES) = qENUM.Where(Function(enumeracion) enumeracion.GRUPOSENUMERACIONES.GRUPO = "REGAPL").ToList
            cbRegimenAplicacion.ItemsSource = lENUMRegimenAplicacion
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext

        ' ValorCampoIndice is ignored, so every row is loaded.
        Dim ltramos As List(Of bdParlamento.TIPOSTRAMOS) = bd.TIPOSTRAMOS.ToList

        gc.DataContext = bd
        bl = New System.ComponentModel.BindingList(Of bdParlamento.TIPOSTRAMOS)(ltramos)
        gc.ItemsSource = bl

        apCL.Estado = EstadosCablin.Consulta

        Return ltramos

    End Function

    Private Sub bl_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs) Handles bl.ListChanged
        If e.ListChangedType = System.ComponentModel.ListChangedType.ItemAdded Then
            ' For example, a grid row appended at position 5 gives NewIndex 5, and that entity is
            ' added to the context for the next save.
            nuevo = bl(e.NewIndex)
            bd.TIPOSTRAMOS.AddObject(nuevo)
        ElseIf e.ListChangedType = System.ComponentModel.ListChangedType.ItemDeleted AndAlso nuevo IsNot Nothing AndAlso Not bl.Contains(nuevo) Then
            Dim entrada As System.Data.Entity.Core.Objects.ObjectStateEntry = Nothing
            ' Only a still-Added entry is detached; an entry that is already saved stays attached.
            If bd.ObjectStateManager.TryGetObjectStateEntry(nuevo, entrada) AndAlso entrada.State = System.Data.Entity.EntityState.Added Then
                bd.TIPOSTRAMOS.Detach(nuevo)
            End If
            nuevo = Nothing
        End If
    End Sub

End Class
