' Presents the NOMINAS table through the IApCabLin contract. ObtieneContexto must run first,
' because it sets the bd field that ObtienePermisos, EstableceOrigenDatosAuxiliares and
' ObtieneDataContext all query. ObtienePermisos also needs EstableceApCabLin to have stored the
' container, since it reads the user id from apCL. Once the container raises Cargado, two toolbar
' links are hidden. ObtieneDataContext then binds the whole table and marks the container state as
' Nuevo.
Imports zendaVex
Imports bdParlamento
Imports DevExpress
Imports DevExpress.Xpf.Bars

Public Class ucNominasMaestro
  Implements IApCabLin

  Dim bd As parlamentoEntities

  Private WithEvents apCL As ApCabLin

  Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
    Get
      ' Returns an empty index field. ObtieneDataContext ignores its ValorCampoIndice argument and
      ' loads every NOMINAS row.
      Return ""
    End Get
  End Property

  Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
    apCL = ApCabLin
  End Sub

  Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
    Get
      Return "NOMINAS"
    End Get
  End Property

  Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
    bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Errores, "", "")
    Return bd
  End Function

  Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
    Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
  End Function

  Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
    Return Titulo
  End Function

  Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
    Get
      Return "Nominas maestro"
    End Get
  End Property

  Private Sub apCL_Cargado() Handles apCL.Cargado
    Dim ItEl As BarItemLinkBase
    ' Bars(0) needs at least one bar to exist. First throws InvalidOperationException if no link
    ' named "ilNuevo" is present, and the same applies to "ilEstado" below.
    ItEl = apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Where(Function(it) it.Name = "ilNuevo").First
    ItEl.IsVisible = False

    ItEl = apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Where(Function(it) it.Name = "ilEstado").First
    ItEl.IsVisible = False
  End Sub

  ''' <summary>
  ''' Gives each new row's cells starting values so they do not begin empty. Date columns get empty
  ''' strings, counters get 0 and flags get False.
  ''' </summary>
  Private Sub tvNominasMaestro_InitNewRow(sender As Object, e As Xpf.Grid.InitNewRowEventArgs)
    gc.SetCellValue(e.RowHandle, "DESCRIPCION", "")
    gc.SetCellValue(e.RowHandle, "FECHAINICIO", "")
    gc.SetCellValue(e.RowHandle, "FECHAFIN", "")
    gc.SetCellValue(e.RowHandle, "FECHAPAGO", "")
    gc.SetCellValue(e.RowHandle, "NUMERODIASLABORABLES", 0)
    gc.SetCellValue(e.RowHandle, "NUMERODIASFESTIVOS", 0)
    gc.SetCellValue(e.RowHandle, "PAGAEXTRA", False)
    gc.SetCellValue(e.RowHandle, "SITUACION", "")
    gc.SetCellValue(e.RowHandle, "MES", 0)
    gc.SetCellValue(e.RowHandle, "TIPO", 0)
    gc.SetCellValue(e.RowHandle, "AÑO", 0)
    gc.SetCellValue(e.RowHandle, "GENERANOMINILLA", False)
  End Sub

  Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
    ' ToList runs the query at once, so the combo gets a fixed list of the enumerations in group
    ' "TIPONOM" as they stood at this call.
    Dim registros = (From tn In bd.ENUMERACIONES
                     Where tn.GRUPOSENUMERACIONES.GRUPO = "TIPONOM").ToList
    cbTipoNominas.ItemsSource = registros
  End Sub

  Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
    Try
      ' The query is deferred. The same unexecuted query is assigned to DataContext and gc and
      ' returned, and it runs against bd when it is enumerated.
      Dim combo = (From n In bd.NOMINAS
                   Select n)

      Me.DataContext = combo
      gc.ItemsSource = combo
      apCL.Estado = EstadosCablin.Nuevo
      Return combo
    Catch ex As Exception
      ' Rethrows with the same message and keeps the original exception as InnerException.
      Throw New Exception(ex.Message, ex)
    End Try
  End Function

End Class
