' Shows the DEVENGOS table in a grid filtered by a date range, and plugs it into the host's
' line-list framework through IApLineas. The host supplies the entity context through
' ObtieneContexto and the ApLineas object through EstableceApLin, and both must exist before
' EstableceDataContext loads rows, because every query and action goes through bd and ApLineas.
' Changing either date reloads the grid. The action combo runs an import or fiscalization marking
' through GestionDevengos, and a Save button added on load writes grid edits back through the same
' context.
Imports bdParlamento
Imports DevExpress.Data.Filtering.Helpers
Imports System.Data.Objects
Imports System.Windows
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Grid.LookUp
Imports zendaVex
Imports Oracle.ManagedDataAccess.Client
Imports DevExpress.Xpf.Editors

Public Class ucDevengos
    Implements IApLineas
    ''' <summary>
    ''' Entity context shared by loading, permissions, actions and saving. It is assigned only in
    ''' ObtieneContexto, so calling EstableceDevengos before that has no context to query.
    ''' </summary>
    Private bd As parlamentoEntities

    Public ReadOnly Property Titulo() As String Implements IApLineas.Titulo
        Get
            Return "Devengos"
        End Get
    End Property

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext

        Try
            ' Defaults the filter to the current calendar year, from 1 January to 31 December of
            ' the year Now returns.
            teFechaInicial.EditValue = New Date(Now.Year, 1, 1)
            teFechaFinal.EditValue = New Date(Now.Year, 12, 31)
            EstableceDevengos()


            ' aqui carga en cbAcciones las opciones de combo 
            Dim lCombo As New List(Of Accion)
            ' These idAccion values are what ApLineas_EjecutarAccion switches on: 1 runs the
            ' import, and 2 and 3 are handed to MarcaFiscalizacion to mark or unmark.
            lCombo.Add(New Accion() With {.idAccion = 1, .Descripcion = "OBTIENE DEVENGOS SICALWIN"})
            lCombo.Add(New Accion() With {.idAccion = 2, .Descripcion = "MARCA DEVENGOS COMO FISCALIZADOS"})
            lCombo.Add(New Accion() With {.idAccion = 3, .Descripcion = "DESMARCA DEVENGOS COMO FISCALIZADOS"})


            ApLineas.ContenedorL.cbAcciones.ItemsSource = lCombo
            ' Preselects the first entry, so the import is the default action.
            ApLineas.ContenedorL.beAcciones.EditValue = lCombo.First.idAccion


        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub EstableceDevengos()
        ' Builds a deferred query, and each non-null bound adds one Where. Clearing both editors
        ' loads the whole table, and clearing one leaves the range open on that side.
        Dim lDev = From p In bd.DEVENGOS Select p
        Dim vFI = CType(teFechaInicial.EditValue, Date?)
        Dim vFF = CType(teFechaFinal.EditValue, Date?)
        If vFI IsNot Nothing Then
            lDev = lDev.Where(Function(x) x.FECHA >= vFI)
        End If
        If vFF IsNot Nothing Then
            lDev = lDev.Where(Function(x) x.FECHA <= vFF)
        End If

        ' Materializes the query once and gives the same list to DataContext and to the grid.
        ' Actions 2 and 3 later cast ItemsSource back to List(Of DEVENGOS), which depends on this.
        Dim L = lDev.ToList
        Me.DataContext = L
        gc.ItemsSource = L
    End Sub

    Public ReadOnly Property NombreTablaBase() As String Implements IApLineas.NombreTablaBase
        Get
            Return "DEVENGOS"
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo
        Dim uc = New ucPerceptor()
        Dim wPpal = CType(Window.GetWindow(Me), dxwInicio)
        ' Opens an empty perceptor editor, with no key, in the main window's document group.
        Comun.AbrirUcCL(uc, wPpal.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Public Sub EstableceApLin(ApLin As zendaVex.ApLineas) Implements IApLineas.EstableceApLin
        ' Assigning the WithEvents field attaches the Handles ApLineas handlers below, so no
        ' framework events arrive before this call.
        ApLineas = ApLin
    End Sub

    Private WithEvents ApLineas As zendaVex.ApLineas
    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As ObjectContext Implements IApLineas.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Todos, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        ' Permissions are looked up for a fixed key and the current user, through the context from
        ' ObtieneContexto.
        Return Comun.ObtienePermisos(bd, "AP.GESTIONECONOMICA", ApLineas.dsc.idUsuario)
    End Function

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    Private Sub ApLineas_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles ApLineas.EjecutarAccion
        Select Case idAccion
            Case 1
                Try
                    Dim vNumDevengosInc, vNumPerceptoresInc As Integer
                    ' The counts come back through the ByRef arguments. Afterwards
                    ' EstableceDataContext resets the dates to the current year and rebuilds the
                    ' combo, so the grid is reloaded from bd.
                    GestionDevengos.ImportaSicalwinDevengos(bd, vNumPerceptoresInc, vNumDevengosInc)
                    DXMessageBox.Show("Nº De perceptores incorporados: " & vNumPerceptoresInc.ToString & " Nº de devengos incorporados: " & vNumDevengosInc.ToString)
                    EstableceDataContext(Nothing)
                Catch ex As Exception
                    DXMessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error")
                End Try
            Case 2, 3
                Try
                    Dim lDevengos As List(Of DEVENGOS)
                    Dim L As List(Of DEVENGOS)

                    ' With the select toggle on, only rows whose IDDEVENGO is marked in
                    ' ElementosSeleccionados are processed. Otherwise every visible data row is
                    ' processed.
                    If ApLineas.ContenedorL.btSeleccionar.IsChecked Then
                        lDevengos = CType(gc.ItemsSource, List(Of DEVENGOS)).ToList
                        L = lDevengos.Where(Function(d) ApLineas.ElementosSeleccionados.GetIsSelected(d.IDDEVENGO)).ToList
                        If L.Count = 0 Then Throw New Exception("No hay ningún devengo seleccionado")
                    Else
                        'Todas
                        If gc.VisibleRowCount = 0 Then Throw New Exception("No hay ningún devengo seleccionado")
                        L = New List(Of DEVENGOS)
                        Dim vFila As Integer
                        ' Walks the visible indexes and skips group header rows, so grid filtering
                        ' and grouping decide which rows count. For example, with two expanded
                        ' groups of three rows each, VisibleRowCount is 8 and 6 rows are
                        ' collected.
                        For i = 0 To gc.VisibleRowCount - 1
                            vFila = gc.GetRowHandleByVisibleIndex(i)
                            If Not gc.IsGroupRowHandle(vFila) Then
                                Dim d = CType(gc.GetRow(vFila), DEVENGOS)
                                L.Add(d)
                            End If
                        Next
                    End If

                    ' idAccion is passed through unchanged as 2 or 3.
                    GestionDevengos.MarcaFiscalizacion(bd, L, idAccion)
                Catch ex1 As Exception
                    DXMessageBox.Show(ex1.Message & vbCrLf & ex1.StackTrace, "Error")
                End Try

        End Select
    End Sub

    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        Dim d As DEVENGOS
        ' Clicking the devengo column opens the devengo editor keyed by the devengo. Any other
        ' column opens the row's perceptor. IDPERCEPTOR.Value requires the perceptor id to be set.
        d = CType(gc.CurrentItem, DEVENGOS)
        ' Lowercasing FieldName makes the column match ignore case.
        Select Case Celda.Column.FieldName.ToLower
            Case "iddevengo"
                Dim uc = New ucDevengo(d.IDPERCEPTOR.Value)
                Dim wPpal = CType(Window.GetWindow(Me), dxwInicio)
                Comun.AbrirUcCL(uc, wPpal.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, d.IDDEVENGO, True)

            Case Else
                Dim uc = New ucPerceptor()
                Dim wPpal = CType(Window.GetWindow(Me), dxwInicio)
                Comun.AbrirUcCL(uc, wPpal.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, d.IDPERCEPTOR, True)
        End Select

    End Sub

    ''' <summary>
    ''' Key field name. It is the same field used for the selection lookup in actions 2 and 3.
    ''' </summary>
    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDDEVENGO"
    End Function

    ''' <summary>
    ''' A change to either date reruns the whole query.
    ''' </summary>
    Private Sub teFechaFinal_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles teFechaFinal.EditValueChanged
        EstableceDevengos()
    End Sub

    Private Sub teFechaInicial_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles teFechaInicial.EditValueChanged
        EstableceDevengos()
    End Sub

    Private Sub ApLineas_ImprimirPlantilla(sender As Object, e As ItemClickEventArgs, idPlantilla As Integer) Handles ApLineas.ImprimirPlantilla

    End Sub

    Private Sub ApLineas_Cargado() Handles ApLineas.Cargado
        '' En estas instrucciones se crea el  botón GUARDAR
        Dim b = New BarButtonItem()
        b.Name = "btGuardar"  ''''''''''''''''''''''''''''''''' NO TOCAR ''''''''''''''''''''''''''''''''''''''''''''''''
        '' Imagen del botón
        b.Glyph = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v23.2;component/GrayScaleImages/Save/Save_16x16.png"))
        '' Descripción del botón que aparece al situar el puntero del mouse sobre el botón
        b.Hint = "Guardar"
        '' El ciclo de vida de un botón está controlado por Norbeno. Aquí solo se hace una configuración inicial.
        '' Así que el botón está habilitado por defecto
        '' ''''''''''''''''''''''''''''''''''''''''''''' Fin NO TOCAR ''''''''''''''''''''''''''''''''''''''''''''''''''''
        b.IsEnabled = True

        '' ''''''''''''''''''''''''''''''''''''''''''''' NO TOCAR '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        '' Incluye el botón en la barra de botones
        ApLineas.ContenedorL.BarraBotones.Items.Add(b)
        '' Incluye el botón en el menú superior
        Dim bl = New BarButtonItemLink()
        bl.Name = "ilGuardar"
        bl.BarItemName = b.Name
        ' The link finds its button through BarItemName, so that value must equal b.Name.
        ' Inserting at index 0 puts Save first in the first bar.
        ApLineas.ContenedorL.BarraBotones.Bars(0).ItemLinks.Insert(0, bl)

        '' Evento asociado al botón. Hay que manejar de forma manual el enlace del botón de la tabla de la base de datos. 
        AddHandler b.ItemClick, AddressOf Guardar_ItemClick

        ' Makes the declaration date column editable in the grid, so its edits can be saved.
        gcFechaDeclaracion.AllowEditing = DevExpress.Utils.DefaultBoolean.True
        gcFechaDeclaracion.ReadOnly = False
    End Sub

    Private Sub Guardar_ItemClick(sender As Object, e As ItemClickEventArgs)
        ' Pushes any cell still being edited into its entity before SaveChanges runs. Without
        ' this, the last value typed would not be saved.
        gc.View.CommitEditing()
        bd.SaveChanges()
    End Sub
End Class
