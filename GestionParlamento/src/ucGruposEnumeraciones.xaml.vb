' Lists the enumeration groups that are not hidden, sorted by description, inside the generic list
' host defined by zendaVex.IApLineas. The host first calls ObtieneContexto to open the database
' context and EstableceApLin to hand over its ApLineas controller, then calls EstableceDataContext
' to fill the grid. Through ApLineas events, row activation opens the ucGrupoEnumeraciones editor
' in the main window's document group, and loading adds a context-menu action that copies the
' current group under a new name.
#Region "Imported Namespaces"
Imports bdParlamento
Imports zendaVex
Imports System.Windows.Controls
Imports System.Windows

#End Region

Public Class ucGruposEnumeraciones
    Implements zendaVex.IApLineas
#Region "Variables"
    ''' <summary>
    ''' Set only by ObtieneContexto; EstableceDataContext, ObtienePermisos and the copy action all
    ''' read it, so ObtieneContexto must run before any of them.
    ''' </summary>
    Private bd As parlamentoEntities
#End Region
#Region "Propiedades"
    Public ReadOnly Property Titulo As String Implements zendaVex.IApLineas.Titulo
        Get
            Return "Grupos de Enumeraciones"
        End Get
    End Property
    ''' <summary>
    ''' Assigned in EstableceApLin; WithEvents wires the Enlazar and Cargado handlers below, and its
    ''' dcfg, dcn, dsc and OtrosParametros are passed through unchanged to every editor opened here.
    ''' </summary>
    Private WithEvents ApLineas As zendaVex.ApLineas
#End Region

    Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        ' With Defecto the id comes from the first selected row, read late-bound; otherwise it
        ' comes from the row behind the edited cell, and both paths open the same editor with that
        ' id.
        If Defecto Then
            Dim ID As Integer = gc.SelectedItems(0).idGrupoEnumeracion
            Dim uc As New ucGrupoEnumeraciones
            Dim ventana = DirectCast(Window.GetWindow(Me), dxwInicio)
            AbrirUcCL(uc, ventana.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, ID, True)
        Else
            Dim row = DirectCast(Celda.RowData.Row, GRUPOSENUMERACIONES)
            Dim uc As New ucGrupoEnumeraciones
            Dim ventana = DirectCast(Window.GetWindow(Me), dxwInicio)
            AbrirUcCL(uc, ventana.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, row.IDGRUPOENUMERACION, True)
        End If
    End Sub

#Region "Interface"
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            ' The query is deferred and runs only when enumerated, so each call reads current
            ' data.
            Dim grupos = From g In bd.GRUPOSENUMERACIONES Where g.OCULTO = False
            ' The caller's DataContext gets the unsorted query, while the grid receives a copy
            ' ordered by DESCRIPCION.
            DataContext = grupos
            gc.ItemsSource = grupos.OrderBy(Function(x) x.DESCRIPCION)
        Catch ex As Exception : MsgBox(ex.Message)
        End Try
    End Sub
    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "GRUPOSENUMERACIONES"
        End Get
    End Property
    Public Sub Nuevo() Implements IApLineas.Nuevo
        Dim uc As New ucGrupoEnumeraciones
        Dim ventana = DirectCast(Window.GetWindow(Me), dxwInicio)
        ' Passing Nothing as the id makes the editor start a new group instead of loading one.
        AbrirUcCL(uc, ventana.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Public Sub EstableceApLin(ApLin As zendaVex.ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements zendaVex.IApLineas.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0))
        Return bd
    End Function
    Public Function ObtienePermisos() As zendaVex.Permisos Implements zendaVex.IApLineas.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", ApLineas.dsc.idUsuario)
    End Function
    Public Function ObtieneRejilla() As zendaVex.tsGridControl Implements zendaVex.IApLineas.ObtieneRejilla
        Return gc
    End Function
    Public Function ObtieneCampoIndice() As String Implements zendaVex.IApLineas.ObtieneCampoIndice
        Return "IDGRUPOENUMERACION"
    End Function

#End Region

    Private Sub ApLineas_Cargado() Handles ApLineas.Cargado
        'Copiar Grupo Enumeraciones
        Dim boton As New Controls.MenuItem
        boton.Header = "Copiar Tipo GRUPO"
        AddHandler boton.Click, AddressOf CopiarGupoEnumeracion


        ' Creating the menu only when absent keeps any entries the grid already has.
        If gc.ContextMenu Is Nothing Then gc.ContextMenu = New Controls.ContextMenu
        gc.ContextMenu.Items.Add(boton)
    End Sub

    Private Sub CopiarGupoEnumeracion(sender As Object, e As RoutedEventArgs)
        Try
            Dim tiporowEn = DirectCast(gc.CurrentItem, GRUPOSENUMERACIONES)
            ' The new name is limited to the DESCRIPCION column length and prefilled from the
            ' current row, so a group named Tipos is proposed as COPIA DE Tipos; with no current
            ' row the access to DESCRIPCION throws and the message box shows it.
            Dim maxL = ApCabLin.GetMaxlenght(bd, "GRUPOSENUMERACIONES", "DESCRIPCION")
            Dim ib As New zendaVex.tsInputBox("Nombre del nuevo tipo de ENUMERACION", "COPIA DE " & tiporowEn.DESCRIPCION, maxL)
            If ib.ShowDialog Then
                ReglasGrupoEnumeraciones.CopiaGrupo(bd, tiporowEn, ib.Valor)
                ' Rerunning the query makes the copied group appear in the grid.
                EstableceDataContext(Me.DataContext)
            End If
        Catch ex As Exception : MsgBox(ex.Message)
        End Try
    End Sub

End Class
