' Lists deputies' person records in a grid hosted by an ApLineas container, and reacts to the
' container's events to open, print and run IRPF actions on those records. The host passes in the
' container through EstableceApLin and the database context through ObtieneContexto, which keeps
' it in bd. Loading, permissions, printing and the IRPF rollback all use that context, so both
' calls must come before EstableceDataContext. The container's OtrosParametros string chooses the
' mode: with "tarjetas" or "controlhorario", a row opened through Enlazar shows a card or
' time-control editor and no actions are offered; otherwise it opens the person editor and the two
' IRPF actions are listed. Actions and printing work either on the rows marked in the selection
' column or on the visible rows, depending on the selection toggle.
Imports System.Data.Entity
Imports System.Windows
Imports bdParlamento
Imports DevExpress.Utils.Serializing
Imports DevExpress.Xpf.Core
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraRichEdit.Layout
Imports zendaVex

Public Class ucDiputados
    Implements IApLineas

#Region "  VARIABLES "

    ''' <summary>
    ''' Context created by ObtieneContexto; it stays Nothing until then, and every query, permission
    ''' check, print and SaveChanges in this control goes through it.
    ''' </summary>
    Private bd As parlamentoEntities

#End Region

#Region "  PROPIEDADES "

    ''' <summary>
    ''' Host container set by EstableceApLin; WithEvents lets the Handles clauses below receive its
    ''' events, and its OtrosParametros, connection data and selection state are read throughout.
    ''' </summary>
    Private WithEvents ApLineas As ApLineas

    Public ReadOnly Property Titulo As String Implements IApLribbon.Titulo
        Get
            Return "Diputados"
        End Get
    End Property

#End Region

#Region "  INTERFAZ "

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            ' The loader is an Async Sub and is not awaited, so with BackGround True this returns
            ' while the query still runs, and the grid is filled later.
            ObtieneRegistrosAsync(BackGround)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements IApLbase.NombreTablaBase
        Get
            Return "PERSONAS"
        End Get
    End Property

    Sub Nuevo() Implements IApLineas.Nuevo
        ' New records open the same person editor that Enlazar uses in default mode; the Nothing
        ' passed as the ninth argument of AbrirUcCL is where Enlazar passes the row's IDPERSONA.
        Dim nuevo = New ucPersona(TipoAplicacionPersona.SOLO_DATOS_DIPUTADOS, PestañaAAbrir.DEFECTO)
        Dim win = CType(Window.GetWindow(Me), dxwInicio)
        AbrirUcCL(nuevo, win.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        ' Only the first database of the connection data is used; the context is both kept in bd
        ' and returned to the host.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.Normal, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        ' Depends on bd, so ObtieneContexto must have run before this.
        Return ListaDiputados.ObtienePermisos(bd, ApLineas.OtrosParametros, ApLineas.dsc.idUsuario)
    End Function

    Public Function ObtieneRejilla() As tsGridControl Implements IApLbase.ObtieneRejilla
        Return gc
    End Function


    Private Sub ApLineas_Cargado() Handles ApLineas.Cargado
        ' ToLower makes the mode match case-insensitive; in the card and time-control modes the
        ' action combo is left untouched.
        If ApLineas.OtrosParametros.ToLower.Contains("tarjetas") Or ApLineas.OtrosParametros.ToLower.Contains("controlhorario") Then
        Else
            ' The IRPF actions of EjecutarAccion (as ucPersona lists them), for the deputies' own list only.
            Dim l As New List(Of Accion)
            l.Add(New Accion With {.idAccion = 1, .Descripcion = "CALCULAR / REGULARIZAR IRPF"})
            l.Add(New Accion With {.idAccion = 2, .Descripcion = "ELIMINA LA ÚLTIMA REGULARIZACIÓN"})
            ApLineas.ContenedorL.cbAcciones.ItemsSource = l
            ApLineas.ContenedorL.beAcciones.EditValue = 1
        End If
    End Sub

#End Region

#Region "  EVENTOS "

    Private Sub ApLineas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles ApLineas.EjecutarAccion
        Select Case idAccion
            Case 1
                ' Throws when there is nothing to process, and this handler does not catch the
                ' exception.
                Dim IDs = ObtieneListaIDPERSONAs()
                Dim sfd As New Microsoft.Win32.SaveFileDialog
                ' Suggested name built from today's year, month and day, with no zero padding.
                sfd.FileName = "Regularización " & CStr(Now.Year) & "-" & CStr(Now.Month) & "-" & CStr(Now.Day) & ".xml"
                sfd.Filter = "Archivo xml|*.xml"
                sfd.DefaultExt = ".xml"
                ' ShowDialog returns a nullable Boolean; a cancelled or closed dialog gives False
                ' or Nothing, and both skip the calculation.
                If sfd.ShowDialog Then
                    ' The calculation receives the chosen IDs, the first database of the
                    ' connection and the XML path picked above.
                    Dim irpf As New GestionParlamento.Calculos.IRPF(IDs, ApLineas.dcn.BasesDatos(0), sfd.FileName)
                    If irpf.Iniciar Then
                        ' The count shown is the number of IDs requested, not the number of
                        ' entries in IRPFSGenerados.
                        DXMessageBox.Show("Se han regularizado " & IDs.Count.ToString & " IRPF's", "Regularización IRPF", MessageBoxButton.OK)
                        ' The report lists the entries the calculator produced and is placed in
                        ' the container's document group.
                        Informes.ListadoRegularizacionIrpf(Me, irpf.IRPFSGenerados, bd, ApLineas.GrupoDocumentos, zendaVex.Comun.dm.DockController)
                    End If
                End If
            Case 2
                ' Rolls back the last regularisation, and only after the user confirms.
                If DXMessageBox.Show("¿Está seguro de querer establecer la situación actual del irpf al anterior?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    Dim personas = ObtieneListaPersonas()
                    For Each p In personas
                        ' Each person changes its own IRPF state through bd; nothing is stored
                        ' until the single SaveChanges below, so all the changes are saved
                        ' together.
                        p.EstableceSituacionIRPFAnterior(bd)
                    Next
                    bd.SaveChanges()
                End If
        End Select
    End Sub

    Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        ' Order matters here: a parameter containing both words opens the card editor, because
        ' "tarjetas" is tested first.
        If ApLineas.OtrosParametros.ToLower.Contains("tarjetas") Then
            Dim IDPersona = CType(gc.CurrentItem, PERSONAS).IDPERSONA
            Dim u As New ucPersonaDatosTarjeta
            Dim win = CType(Window.GetWindow(Me), dxwInicio)
            AbrirUcCL(u, win.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, IDPersona, True)
        Else
            If ApLineas.OtrosParametros.ToLower.Contains("controlhorario") Then
                Dim IDPersona = CType(gc.CurrentItem, PERSONAS).IDPERSONA
                Dim u As New ucPersonaControlHorario
                Dim win = CType(Window.GetWindow(Me), dxwInicio)
                AbrirUcCL(u, win.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, IDPersona, True)
            Else
                ' Default mode opens the full person editor for the current row, the same editor
                ' Nuevo opens empty.
                Dim IDPersona = CType(gc.CurrentItem, PERSONAS).IDPERSONA
                Dim nuevoIrpf As New ucPersona(TipoAplicacionPersona.SOLO_DATOS_DIPUTADOS, PestañaAAbrir.DEFECTO)
                Dim win = CType(Window.GetWindow(Me), dxwInicio)
                AbrirUcCL(nuevoIrpf, win.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, IDPersona, True)
            End If
        End If
    End Sub

    Public Function ObtieneCampoIndice() As String Implements IApLbase.ObtieneCampoIndice
        Return "IDPERSONA"
    End Function


#End Region

#Region "  METODOS AUXILIARES "


    Private Function ObtieneListaIDPERSONAs() As List(Of Integer)
        ' With the selection toggle on, marked rows are taken from the whole loaded list in
        ' DataContext, so a marked row hidden by a grid filter still counts; with it off, only
        ' rows the grid currently shows are taken.
        If ApLineas.ContenedorL.btSeleccionar.IsChecked Then
            Dim l = CType(gc.DataContext, IEnumerable(Of PERSONAS)).ToList
            Dim Ids = l.Where(Function(p) ApLineas.ElementosSeleccionados.GetIsSelected(p.IDPERSONA)).Select(Function(p) p.IDPERSONA).ToList
            If Ids.Count = 0 Then Throw New Exception("Marque primero las personas a las que quiere regularizar su IRPF (Columna Seleccionar)")
            Return Ids
        Else
            Dim Ids As New List(Of Integer)
            ' Walks the visible indexes and skips group headers; rows inside collapsed groups have
            ' no visible index, which is why the message below asks the user to expand the groups.
            For i = 0 To gc.VisibleRowCount - 1
                Dim nRowHandle = gc.GetRowHandleByVisibleIndex(i)
                If Not gc.IsGroupRowHandle(nRowHandle) Then
                    Dim p = CType(gc.GetRow(nRowHandle), PERSONAS)
                    Ids.Add(p.IDPERSONA)
                End If
            Next
            If Ids.Count = 0 Then Throw New Exception("No hay nadie a quien regularizar. Si el listado está agrupado, debe expandir los grupos que desee regularizar")
            Return Ids
        End If
    End Function

    ''' <summary>
    ''' Same selection rules as ObtieneListaIDPERSONAs, but it returns the entities so the rollback
    ''' action can call methods on them.
    ''' </summary>
    Private Function ObtieneListaPersonas() As List(Of PERSONAS)
        If ApLineas.ContenedorL.btSeleccionar.IsChecked Then
            Dim l = CType(gc.DataContext, IEnumerable(Of PERSONAS)).ToList
            Dim personas = l.Where(Function(p) ApLineas.ElementosSeleccionados.GetIsSelected(p.IDPERSONA)).Select(Function(p) p).ToList
            If personas.Count = 0 Then Throw New Exception("Marque primero las personas a las que quiere realizar la acción (Columna Seleccionar)")
            Return personas

        Else
            Dim personas As New List(Of PERSONAS)
            For i = 0 To gc.VisibleRowCount - 1
                Dim nRowHandle = gc.GetRowHandleByVisibleIndex(i)
                If Not gc.IsGroupRowHandle(nRowHandle) Then
                    Dim p = CType(gc.GetRow(nRowHandle), PERSONAS)
                    personas.Add(p)
                End If
            Next
            If personas.Count = 0 Then Throw New Exception("No hay nadie a quien realizar la acción. Si el listado está agrupado, debe expandir los grupos que desee")
            Return personas
        End If
    End Function

#End Region

    Private Sub cbFiltros_checked(sender As Object, e As RoutedEventArgs)
        ' Reloads in the foreground behind the splash screen; EstableceDataContext does not use
        ' the DataContext argument.
        EstableceDataContext(DataContext)
    End Sub

    Private Sub ApLineas_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer) Handles ApLineas.ImprimirPlantilla
        Try
            Dim personas = ObtienePersonasSeleccionadas(True)
            MuestraImpresos(bd, idPlantilla, personas, ApLineas.GrupoDocumentos, zendaVex.Comun.dm.DockController, "", Nothing, False)
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub


    ''' <summary>   Obtiene las personas seleccionadas   </summary>
    Private Function ObtienePersonasSeleccionadas(Optional UsarAgrupamiento As Boolean = False) As List(Of PERSONAS)
        If ApLineas.ContenedorL.btSeleccionar.IsChecked Then
            ' The direct cast to List works because ObtieneRegistrosAsync assigns a List(Of
            ' PERSONAS) to DataContext; the other helpers cast to IEnumerable instead.
            Dim personas = CType(gc.DataContext, List(Of PERSONAS))
            Dim Lista = personas.Where(Function(p) ApLineas.ElementosSeleccionados.GetIsSelected(p.IDPERSONA)).ToList
            If Lista.Count = 0 Then Throw New Exception("Marque primero las Personas (Columna Seleccionar)")
            Return Lista
        Else
            Dim Personas As New List(Of PERSONAS)
            ' UsarAgrupamiento True takes every visible data row, as printing requests; False
            ' takes only the grid's current item.
            If UsarAgrupamiento Then
                For u = 0 To gc.VisibleRowCount - 1
                    Dim nRowHandle = gc.GetRowHandleByVisibleIndex(u)
                    If Not gc.IsGroupRowHandle(nRowHandle) Then
                        Dim r = CType(gc.GetRow(nRowHandle), PERSONAS)
                        Personas.Add(r)
                    End If
                Next
                If Personas.Count = 0 Then Throw New Exception("No hay ninguna persona seleccionada. Si el listado está agrupado, debe expandir los grupos.")
            Else
                Dim r = CType(gc.CurrentItem, PERSONAS)
                Personas.Add(r)
            End If

            Return Personas
        End If
    End Function

    Private Sub cbPersonalBaja_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles cbPersonalBaja.EditValueChanged
        Try

        Catch ex As Exception

        End Try
    End Sub

    Sub New()
        InitializeComponent()
        'Aqui enlazo la rejilla con la tabla
        Dim t = GetType(PERSONAS)
        ' Passes the PERSONAS type so the grid is prepared for the same entity that the loader
        ' returns.
        AgregaTodosCampos(Me.gc, t, False, True)
    End Sub

    Private Async Sub ObtieneRegistrosAsync(ByVal Background As Boolean)
        Try
            Dim Resultado As New List(Of PERSONAS)

            ' Read on the UI thread before Task.Run, because the checkbox must not be touched from
            ' the worker thread.
            Dim PersonalBaja = Me.cbPersonalBaja.IsChecked.Value

            ' Background mode disables the container and runs the query on the thread pool;
            ' foreground mode runs it on the UI thread behind a splash screen, which is reused if
            ' one is already open.
            If Background Then
                Me.ApLineas.ContenedorL.IsEnabled = False
                Await Task.Run(Sub()
                                   Resultado = ListaDiputados.ObtieneRegistros(bd, PersonalBaja)
                               End Sub)
            Else
                If Not DXSplashScreen.IsActive Then
                    DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
                End If
                DXSplashScreen.SetState("Obteniendo diputados...")
                Resultado = ListaDiputados.ObtieneRegistros(bd, PersonalBaja)
            End If
            ' Both are set to the same list: ItemsSource feeds the grid, and DataContext is what
            ' the selection helpers read back.
            Me.gc.DataContext = Resultado
            Me.gc.ItemsSource = Resultado
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        Finally
            ' Runs on both paths and on failure, re-enabling the container that background mode
            ' disabled; the splash screen is not closed here.
            Me.ApLineas.ContenedorL.IsEnabled = True
        End Try
    End Sub
End Class
