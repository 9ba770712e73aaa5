' A dialog that shows a payroll list supplied by the caller and returns the single entry the user
' picks. Loaded binds the list and closes any splash screen. Accept needs a current row, stores it
' in Nomina and closes with DialogResult True, and Cancel closes with False.
Imports DevExpress.Xpf.Grid
Imports System.Windows

Public Class dxwSeleccionNomina
    'Poner mas arriba porque asignamos aqui las variables locales
    Inherits DevExpress.Xpf.Core.DXWindow
    Dim _bd As bdParlamento.parlamentoEntities
    Dim _NOMINAS As List(Of bdParlamento.NOMINAS)
    ''' <summary>
    ''' Read by the caller after ShowDialog returns True. It is Nothing until Accept succeeds.
    ''' </summary>
    Friend Nomina As bdParlamento.NOMINAS

    Private Sub dxw_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            gcNominas.ItemsSource = _NOMINAS
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Closing the splash is wrapped separately, so an exception from it is ignored rather
            ' than reported.
            Try
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            Catch ex As Exception

            End Try
        End Try


    End Sub
    Public Sub New(bd As bdParlamento.parlamentoEntities, NOMINAS As List(Of bdParlamento.NOMINAS))

        ' Llamada necesaria para inicializar el diseñador.
        InitializeComponent()
        _bd = bd
        _NOMINAS = NOMINAS
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
    End Sub
    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        ' Without a current row the user is prompted and the window remains open.
        If gcNominas.CurrentItem Is Nothing Then
            DevExpress.Xpf.Core.DXMessageBox.Show("Seleccione primero la nómina")
        Else
            Nomina = gcNominas.CurrentItem
            Me.DialogResult = True
            Me.Close()
        End If
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub
End Class
