' Gathers the people shown in the grid `gc` and passes them to person detail screens or to
' template printing screens. Which people count depends on `ApLineas.ContenedorL.btSeleccionar`.
' When it is checked, only rows ticked in `ApLineas.ElementosSeleccionados` are used. Otherwise
' the visible non-group rows are used, or only the current row. Opening a detail reads the
' lowercased `ApLineas.OtrosParametros` to pick a control. Printing looks up the template's
' `CODIGO` to pick one. Every opened control goes into the `grupodoc` of the hosting `dxwInicio`
' window through `Comun.AbrirUcCL`.
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils.CommonDialogs
Imports DevExpress.Xpf.Grid
Imports bdParlamento
Imports DevExpress.Data.Filtering
Imports DevExpress.Printing.Core.Native
Imports DevExpress.XtraPrinting
Imports System.Net.Mime.MediaTypeNames
Imports DevExpress.XtraPrinting.Caching
Imports DevExpress.LookAndFeel
Imports DevExpress.Export
Imports DevExpress.Xpf.Bars
Imports System.Windows
Imports zendaVex

Partial Public Class ucPersonas
    Inherits System.Windows.Controls.UserControl
    Implements IApLineas

    ''' <summary>
    ''' `cbFiltros_checked` does nothing while this flag is False.
    ''' </summary>
    Private cargado As Boolean
    ''' <summary>
    ''' The keywords are tested in a fixed order, so the first match wins. For example,
    ''' "Tarjetas;ControlHorario" lowercases to a string containing "tarjetas" and opens the card
    ''' control. If `gc.CurrentItem` is Nothing, reading `IDPERSONA` throws.
    ''' </summary>
    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        If ApLineas.OtrosParametros.ToLower.Contains("tarjetas") Then
            Dim IDPERSONA As Integer = DirectCast(gc.CurrentItem, PERSONAS).IDPERSONA
            Dim lp As New ucPersonaDatosTarjeta
            Dim w As dxwInicio = Window.GetWindow(Me)
            ' The window must be a `dxwInicio`, because its `grupodoc` hosts the new control. The
            ' selected person's id goes in as the key argument.
            Comun.AbrirUcCL(lp, w.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc,
                             ApLineas.OtrosParametros, IDPERSONA, True)
        ElseIf ApLineas.OtrosParametros.ToLower.Contains("controlhorario") Then
            Dim IDPERSONA As Integer = DirectCast(gc.CurrentItem, PERSONAS).IDPERSONA
            Dim lp As New ucPersonaControlHorario
            Dim w As dxwInicio = Window.GetWindow(Me)
            Comun.AbrirUcCL(lp, w.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc,
                             ApLineas.OtrosParametros, IDPERSONA, True)
        Else
            Dim IDPERSONA As Integer = DirectCast(gc.CurrentItem, PERSONAS).IDPERSONA
            Dim lp As ucPersona
            ' This is reached only when neither "tarjetas" nor "controlhorario" matched.
            ' "gestioneconomica" opens the economic-management view and anything else opens the
            ' personal-data view. Both open on the default tab.
            If ApLineas.OtrosParametros.ToLower.Contains("gestioneconomica") Then
                lp = New ucPersona(TipoAplicacionPersona.SOLO_DATOS_GESTIONECONOMICA, PestañaAAbrir.DEFECTO)
            Else
                lp = New ucPersona(TipoAplicacionPersona.SOLO_DATOS_PERSONAL, PestañaAAbrir.DEFECTO)
            End If
            Dim w As dxwInicio = Window.GetWindow(Me)
            Comun.AbrirUcCL(lp, w.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc,
                             ApLineas.OtrosParametros, IDPERSONA, True)
        End If
    End Sub

    ''' <summary>
    ''' Names the key field. It matches the `IDPERSONA` values that `ElementosSeleccionados` is
    ''' queried with.
    ''' </summary>
    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDPERSONA"
    End Function
    ''' <summary>
    ''' Returns ids in one of two modes. In selection mode it returns the ticked ids in source-list
    ''' order. Otherwise it returns the ids of visible data rows in grid order. An empty result
    ''' throws with a message meant for the user.
    ''' </summary>
    Private Function ObtieneListaIDPERSONAs() As List(Of Integer)
        Try
            Dim lp As List(Of Integer)
            If ApLineas.ContenedorL.btSeleccionar.IsChecked Then
                ' Here the source is taken from `ItemsSource`, while the other gathering methods
                ' read `gc.DataContext`.
                Dim ls = DirectCast(gc.ItemsSource, List(Of PERSONAS)).ToList
                lp = ls.Where(Function(p) ApLineas.ElementosSeleccionados.GetIsSelected(p.IDPERSONA)).Select(Function(p) p.IDPERSONA).ToList
                If lp.Count = 0 Then Throw New Exception("Marque primero las personas a las que quiere regularizar su IRPF (Columna Seleccionar)")
            Else
                lp = New List(Of Integer)
                Dim p As PERSONAS
                ' Rows inside collapsed groups and filtered-out rows are not visible, so they are
                ' never added. For example, two collapsed groups give `VisibleRowCount` = 2 with
                ' both handles being group rows. The list stays empty and the call throws.
                For i As Integer = 0 To gc.VisibleRowCount - 1
                    Dim n = gc.GetRowHandleByVisibleIndex(i)
                    If Not gc.IsGroupRowHandle(n) Then
                        p = DirectCast(gc.GetRow(n), PERSONAS)
                        lp.Add(p.IDPERSONA)
                    End If
                Next
                If lp.Count = 0 Then Throw New Exception("No hay nadie a quien regularizar. Si el listado está agrupado, debe expandir los grupos que desee regularizar")
            End If
            Return lp
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same two modes as `ObtieneListaIDPERSONAs`, but it returns the `PERSONAS` objects. It reads
    ''' the ticked rows from `gc.DataContext`.
    ''' </summary>
    Private Function ObtieneListaPersonas() As List(Of PERSONAS)
        Dim lp As List(Of PERSONAS)
        If ApLineas.ContenedorL.btSeleccionar.IsChecked Then
            Dim ld = DirectCast(gc.DataContext, List(Of PERSONAS)).ToList
            lp = ld.Where(Function(p) ApLineas.ElementosSeleccionados.GetIsSelected(p.IDPERSONA)).Select(Function(p) p).ToList
            If lp.Count = 0 Then Throw New Exception("Marque primero las personas a las que quiere realizar la acción (Columna Seleccionar)")
        Else
            lp = New List(Of PERSONAS)
            Dim p As PERSONAS
            For i As Integer = 0 To gc.VisibleRowCount - 1
                Dim n = gc.GetRowHandleByVisibleIndex(i)
                If Not gc.IsGroupRowHandle(n) Then
                    p = DirectCast(gc.GetRow(n), PERSONAS)
                    lp.Add(p)
                End If
            Next
            If lp.Count = 0 Then Throw New Exception("No hay nadie a quien realizar la acción. Si el listado está agrupado, debe expandir los grupos que desee")
        End If
        Return lp
    End Function

    ''' <summary>
    ''' `EstableceDataContext` runs on the current context with False. The same object is then
    ''' assigned back to `Me.DataContext`.
    ''' </summary>
    Private Sub cbFiltros_checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If cargado Then
            Dim nl As Object = Me.DataContext
            EstableceDataContext(nl, False)
            Me.DataContext = nl
        End If
    End Sub
    ''' <summary>
    ''' `UsarAgrupamiento` is True here. Without selection mode, every visible data row is printed,
    ''' not just the current one. Any failure, including an empty selection, is shown in a message
    ''' box.
    ''' </summary>
    Private Sub ApLineas_ImprimirPlantilla(sender As Object, e As ItemClickEventArgs, idPlantilla As Integer) Handles ApLineas.ImprimirPlantilla
        Try
            Dim lp As List(Of PERSONAS) = ObtienePersonasSeleccionadas(True)
            ' `First` throws when no template has this id. The exception lands in the Catch below.
            Select Case bd.PLANTILLAS.First(Function(x) x.IDPLANTILLA = idPlantilla).CODIGO
                Case "SALHOR2"
                    Dim l As New ucSalHor
                    l.lp = lp
                    Dim w As dxwInicio = Window.GetWindow(Me)
                    Comun.AbrirUcCL(l, w.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc,
                                 ApLineas.OtrosParametros, Nothing, True)
                Case "GEINHO"
                    Dim l As New ucGenInc
                    l.lp = lp
                    Dim w As dxwInicio = Window.GetWindow(Me)
                    Comun.AbrirUcCL(l, w.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc,
                                 ApLineas.OtrosParametros, Nothing, True)
                Case "VAAPCO"
                    Dim l As New ucVaApCo
                    l.lp = lp
                    Dim w As dxwInicio = Window.GetWindow(Me)
                    Comun.AbrirUcCL(l, w.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc,
                                 ApLineas.OtrosParametros, Nothing, True)
                Case "ENVCORSAL"
                    Dim l As New ucEnvioCorreosSaldo
                    l.lp = lp
                    Dim w As dxwInicio = Window.GetWindow(Me)
                    Comun.AbrirUcCL(l, w.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc,
                                 ApLineas.OtrosParametros, Nothing, True)
                Case "LISINCU"
                    Dim l As New ucPicadasEFincumplimiento
                    l.lp = lp
                    ' This screen also receives the template record itself, which is looked up
                    ' again by the same id.
                    l.pl = bd.PLANTILLAS.First(Function(x) x.IDPLANTILLA = idPlantilla)
                    Dim w As dxwInicio = Window.GetWindow(Me)
                    Comun.AbrirUcCL(l, w.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc,
                                 ApLineas.OtrosParametros, Nothing, True)
                Case "LISAUSEN"
                    Dim l As New ucLisAusen
                    l.lp = lp
                    Dim w As dxwInicio = Window.GetWindow(Me)
                    Comun.AbrirUcCL(l, w.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc,
                                 ApLineas.OtrosParametros, Nothing, True)
                Case Else
                    ' Template codes without a dedicated screen go to the generic print path with
                    ' the template id and the people list.
                    Comun.MuestraImpresos(bd, idPlantilla, lp, ApLineas.GrupoDocumentos, zendaVex.Comun.dm.DockController, "", Nothing, False)
            End Select

        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' In selection mode `UsarAgrupamiento` is ignored and the ticked rows are returned. Otherwise
    ''' True walks the visible data rows, and the default False returns only `gc.CurrentItem`.
    ''' </summary>
    Private Function ObtienePersonasSeleccionadas(Optional UsarAgrupamiento As Boolean = False) As List(Of PERSONAS)
        If ApLineas.ContenedorL.btSeleccionar.IsChecked Then
            Dim ld As List(Of PERSONAS) = gc.DataContext
            Dim l = ld.Where(Function(p) ApLineas.ElementosSeleccionados.GetIsSelected(p.IDPERSONA)).ToList
            ' No ticked rows is treated as a user error, so nothing runs on an empty set.
            If l.Count = 0 Then Throw New Exception("Marque primero las Personas (Columna Seleccionar)")
            Return l
        Else
            Dim lp As New List(Of PERSONAS)
            If UsarAgrupamiento Then
                For i As Integer = 0 To gc.VisibleRowCount - 1
                    Dim n = gc.GetRowHandleByVisibleIndex(i)
                    If Not gc.IsGroupRowHandle(n) Then
                        Dim p = DirectCast(gc.GetRow(n), PERSONAS)
                        lp.Add(p)
                    End If
                Next
                ' All groups collapsed leaves no data rows, which gives this message.
                If lp.Count = 0 Then Throw New Exception("No hay ninguna persona seleccionada. Si el listado está agrupado, debe expandir los grupos.")
            Else
                ' This branch does not check for an empty list, unlike the other two.
                Dim p = DirectCast(gc.CurrentItem, PERSONAS)
                lp.Add(p)
            End If


            Return lp
        End If
    End Function
End Class
