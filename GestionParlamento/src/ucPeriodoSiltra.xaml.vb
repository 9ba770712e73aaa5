Imports bdParlamento
Imports zendaVex

''' <summary>
''' A SILTRA period of a payslip (PERIODOSSILTRA), opened from the person file's periods grid
''' (ucPersona.Inicializacion hlFechaInicio_Click); a new period belongs to the payslip given to New.
''' Its tranches (TRAMOSSILTRA) open in ucTramoSiltra: a row of the grid that tranche, action 1 a new one of the period.
''' </summary>
Public Class ucPeriodoSiltra
    Implements IApCabLin
    Private bd As parlamentoEntities
    Private WithEvents apCL As ApCabLin
    ''' <summary>
    ''' Payslip a new period is attached to; it is set once in New, may be Nothing, and is read only
    ''' when ObtieneDataContext builds a new period.
    ''' </summary>
    Private ReadOnly IDNOMINATRABAJADORCABECERA As Integer?

    Public Sub New(IDNOMINATRABAJADORCABECERA As Integer?)
        InitializeComponent()
        Me.IDNOMINATRABAJADORCABECERA = IDNOMINATRABAJADORCABECERA
    End Sub

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Periodo SILTRA"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "IDPERIODOSILTRA"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "PERIODOSSILTRA"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' This context serves both the period and its lookup lists, so it must be created before
        ' EstableceOrigenDatosAuxiliares and ObtieneDataContext run.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Normal, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Checks the "AP.PERSONAL" permission for the current user, so bd (ObtieneContexto) and
        ' apCL (EstableceApCabLin) must already be set.
        Return Comun.ObtienePermisos(bd, "AP.PERSONAL", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim p As PERIODOSSILTRA = apCL.DataContext
        ' A period without a start date gets just "Periodo SILTRA " with a trailing space.
        Return "Periodo SILTRA " & If(p.FECHAINICIO.HasValue, p.FECHAINICIO.Value.ToShortDateString, "")
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        ' The two enumeration lookups are filtered by group code with no ordering, so they keep
        ' database order; every contract is loaded.
        cbTipoPeriodoTramo.ItemsSource = (From x In bd.ENUMERACIONES Where x.GRUPOSENUMERACIONES.GRUPO = "TIPPERTRAM").ToList
        cbTipoLiquidacion.ItemsSource = (From x In bd.ENUMERACIONES Where x.GRUPOSENUMERACIONES.GRUPO = "TIPLIQ").ToList
        cbContrato.ItemsSource = bd.CONTRATOS.ToList
    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        ' Nothing means a new period: the tranche grid is emptied so a previously shown period's
        ' tranches do not stay visible, and the new row carries the payslip id given to New.
        If ValorCampoIndice Is Nothing Then
            gcTramosSiltra.ItemsSource = Nothing
            Return New PERIODOSSILTRA With {.IDNOMINATRABAJADORCABECERA = IDNOMINATRABAJADORCABECERA}
        End If
        Dim id = CInt(ValorCampoIndice)
        Dim p = bd.PERIODOSSILTRA.First(Function(x) x.IDPERIODOSILTRA = id)
        ' The tranches are copied into a list at load time, so a tranche saved in ucTramoSiltra
        ' shows here only after the period is reloaded.
        gcTramosSiltra.ItemsSource = p.TRAMOSSILTRA.ToList
        Return p
    End Function

    Private Sub apCL_Cargado() Handles apCL.Cargado
        ' Only one action exists, and it is preselected so the user can run it directly.
        apCL.ContenedorCL.cbAcciones.ItemsSource = New List(Of Accion) From {New Accion With {.idAccion = 1, .Descripcion = "AÑADE NUEVO TRAMO A ESTE PERIODO"}}
        apCL.ContenedorCL.beAcciones.EditValue = 1
    End Sub

    Private Sub apCL_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        ' As ucHorario with its exceptions: the period is saved first, so a new one has its IDPERIODOSILTRA for the tranche.
        If idAccion = 1 AndAlso Not apCL.Guardar(Nothing, Nothing, False, False) Then AbreTramo(Nothing)
    End Sub

    Private Sub apCL_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
        Dim t As TRAMOSSILTRA = gcTramosSiltra.CurrentItem
        ' Without a current row a double click does nothing.
        If t IsNot Nothing Then AbreTramo(t.IDTRAMOSILTRA)
    End Sub

    ''' <summary>Opens the tranche idTramo (Nothing: a new one) of this period.</summary>
    Private Sub AbreTramo(idTramo As Integer?)
        ' The period's IDPERIODOSILTRA is passed to ucTramoSiltra, so for a new period it is only
        ' usable after the save in apCL_EjecutarAccion has given it one.
        Dim p As PERIODOSSILTRA = apCL.DataContext
        Comun.AbrirUcCL(New ucTramoSiltra(p.IDPERIODOSILTRA), apCL.GrupoDocumentos, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, idTramo, True)
    End Sub

End Class
