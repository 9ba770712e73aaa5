' A dialog for picking one postal-code row, with its municipality and province eagerly loaded and
' the rows ordered by municipality name. A postal code passed to the constructor limits the list
' to rows with that code. Accept, the Enter key and a double click on the view all copy the
' current row's municipality code and postal code into the Friend fields. They then close with
' DialogResult True, and the caller reads the values afterwards.
Imports DevExpress.Xpf.Grid
Imports System.Windows
Imports System.Windows.Input
Public Class dxwMunicipios
    'Poner mas arriba porque asignamos aqui las variables locales
    Inherits DevExpress.Xpf.Core.DXWindow
    ''' <summary>
    ''' Filled only when Accept finds a current row. Otherwise it keeps its previous value.
    ''' </summary>
    Friend CodigoMunicipio As String
    Friend CodigoPostal As String
    Dim _CodigoPostal As String
    Friend _bd As bdParlamento.parlamentoEntities
    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        ' With no current row nothing happens, so Enter or a double click on an empty grid leaves
        ' the dialog open.
        If gc.CurrentItem IsNot Nothing Then
            Dim cod As bdParlamento.CODIGOSPOSTALES = gc.CurrentItem
            CodigoMunicipio = cod.CODIGOMUNICIPIO
            CodigoPostal = cod.CODIGOPOSTAL
            Me.DialogResult = True
            Me.Close()
        End If
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub dxwMunicipios_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' VB string comparison treats Nothing as equal to "", so a Nothing code also loads
            ' every postal code.
            If _CodigoPostal <> "" Then
                gc.ItemsSource = _bd.CODIGOSPOSTALES.Include("MUNICIPIOS.PROVINCIAS").Where(Function(x) x.CODIGOPOSTAL = _CodigoPostal).OrderBy(Function(x) x.MUNICIPIOS.NOMBRE).ToList
            Else
                gc.ItemsSource = _bd.CODIGOSPOSTALES.Include("MUNICIPIOS.PROVINCIAS").OrderBy(Function(x) x.MUNICIPIOS.NOMBRE).ToList
            End If
            ' Focuses the grid's search box so the user can type a filter at once.
            gc.View.SearchControl.Focus()
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Closes any active splash screen whether loading succeeded or failed, so it is not
            ' left over the dialog.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
        End Try
    End Sub
    Public Sub New(bd As bdParlamento.parlamentoEntities, CodigoPostal As String)

        ' Llamada necesaria para inicializar el diseñador.
        InitializeComponent()
        _CodigoPostal = CodigoPostal
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        _bd = bd
    End Sub

    Private Sub dxw_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        ' Enter anywhere in the window is sent to Accept, because PreviewKeyDown runs before child
        ' controls handle the key.
        If e.Key = Key.Return Then
            btAceptar_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub tv_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles tv.MouseDoubleClick
        btAceptar_Click(Nothing, Nothing)
    End Sub
End Class
