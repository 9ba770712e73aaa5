' A dialog that shows a list of nullable years supplied by the caller and returns the one the user
' picks. Loaded only binds the list to the grid. Accept needs a current row, stores it in
' EjercicioSeleccionado and closes with DialogResult True, and Cancel closes with False.
Imports DevExpress.Xpf.Grid
Imports System.Windows

Public Class dxwSeleccionEjercicioDevengo
    'Poner mas arriba porque asignamos aqui las variables locales
    Inherits DevExpress.Xpf.Core.DXWindow
    Dim _bd As bdParlamento.parlamentoEntities
    Dim _Ejercicios As List(Of Integer?)
    ''' <summary>
    ''' Read by the caller after ShowDialog returns True. Otherwise it is Nothing.
    ''' </summary>
    Friend EjercicioSeleccionado As Integer?

    Private Sub dxw_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            gc.ItemsSource = _Ejercicios
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' The splash close has its own Try, and any exception it raises is swallowed so the
            ' user never sees it.
            Try
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            Catch ex As Exception

            End Try
        End Try


    End Sub
    Public Sub New(bd As bdParlamento.parlamentoEntities, Ejercicios As List(Of Integer?))

        ' Llamada necesaria para inicializar el diseñador.
        InitializeComponent()
        _bd = bd
        _Ejercicios = Ejercicios
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
    End Sub
    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        ' With no current row the message is shown and the dialog stays open.
        If gc.CurrentItem Is Nothing Then
            DevExpress.Xpf.Core.DXMessageBox.Show("Seleccione primero el ejercicio")
        Else
            EjercicioSeleccionado = gc.CurrentItem
            Me.DialogResult = True
            Me.Close()
        End If
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub
End Class
