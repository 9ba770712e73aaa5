' Lists every general concept row in a grid and lets the user open one for editing, create a new
' one, or copy an existing one under a new name. The host ApLineas hands itself in through
' EstableceApLineas and raises Cargado and Enlazar. ObtieneContexto must run before any code that
' touches bd, because that field is only assigned there. EstableceDataContext gives the same
' freshly queried list to both the caller and the grid. The copy action works on that list and
' then reloads it.
Imports System.Data.Objects
Imports System.Windows
Imports System.Windows.Controls
Imports zendaVex
Imports bdParlamento

Public Class ucConceptosGenerales
    Implements IApLineas

    ''' <summary>
    ''' Entity context shared by the load, permission and copy code. It stays Nothing until
    ''' ObtieneContexto assigns it.
    ''' </summary>
    Dim bd As parlamentoEntities

    Private WithEvents ApLineas As ApLineas

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "ConceptosGenerales"
        End Get
    End Property

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            Dim listaConceptosGenerales As List(Of CONCEPTOSGENERALES)
            ' ToList materialises the whole table, so the caller and the grid share one in-memory
            ' list rather than a deferred query.
            listaConceptosGenerales = (From cg In bd.CONCEPTOSGENERALES).ToList
            DataContext = listaConceptosGenerales
            gc.ItemsSource = listaConceptosGenerales
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "CONCEPTOSGENERALES"
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo
        Dim conceptog As New ucConceptoGeneral
        Dim ap As dxwInicio = Window.GetWindow(Me)

        ' This is the same call as in ApLineas_Enlazar, except that the argument where Enlazar
        ' passes the selected row's id is Nothing here, because no row is involved.
        AbrirUcCL(conceptog, ap.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        Me.ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As ObjectContext Implements IApLineas.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Normal, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As zendaVex.Permisos Implements IApLineas.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", ApLineas.dsc.idUsuario)
    End Function

    Public Function ObtieneRejilla() As zendaVex.tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        Dim idConceptoGeneral As Integer
        ' The id comes from the first selected row only, even when several rows are selected.
        idConceptoGeneral = gc.SelectedItems(0).idConceptosGenerales
        Dim uconceptog As New ucConceptoGeneral
        Dim ap As dxwInicio = Window.GetWindow(Me)
        AbrirUcCL(uconceptog, ap.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idConceptoGeneral, True)
    End Sub

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDCONCEPTOSGENERALES"
    End Function

    Private Sub ApLineas_Cargado() Handles ApLineas.Cargado
        Dim menu As New MenuItem
        menu.Header = "Copiar Concepto General"

        AddHandler menu.Click, AddressOf CopiarConcepto

        ' An existing context menu is reused so that items added elsewhere are kept. A new menu is
        ' only created when the grid has none.
        If gc.ContextMenu Is Nothing Then gc.ContextMenu = New ContextMenu
        gc.ContextMenu.Items.Add(menu)

    End Sub

    Private Sub CopiarConcepto(sender As Object, e As RoutedEventArgs)

        Try

            Dim inputbox As zendaVex.tsInputBox
            Dim concepCopia As CONCEPTOSGENERALES
            concepCopia = gc.CurrentItem

            ' The new name is capped at the length of the DESCRIPCION column. The suggested text
            ' is the source description prefixed with COPIA DE.
            Dim maxlen = zendaVex.ApCabLin.GetMaxlenght(bd, "CONCEPTOSGENERALES", "DESCRIPCION")
            inputbox = New zendaVex.tsInputBox("Nombre del nuevo concepto general", "COPIA DE " & concepCopia.DESCRIPCION, maxlen)
            If inputbox.ShowDialog Then
                'El atributo Valor de inputbox ya contiene lo que ha introducido el usuario
                Dim listaConceptosGenerales As List(Of CONCEPTOSGENERALES)
                ' The list bound to the grid by EstableceDataContext is handed to the copy rule,
                ' together with the source row and the name the user typed.
                listaConceptosGenerales = gc.ItemsSource
                ReglasConceptosGenerales.CopiaConcepto(bd, listaConceptosGenerales, concepCopia, inputbox.Valor)
                ' The rows are queried again after copying. Because the control's DataContext
                ' property is passed ByRef, the fresh list is written back into it as well as into
                ' the grid.
                EstableceDataContext(DataContext)
            End If

        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
        End Try
    End Sub

End Class
