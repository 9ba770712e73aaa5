Imports DevExpress.Xpf.Core

Public Class dxwPermisosPersonas
    Private _PersonaPermiso As bdParlamento.PERSONAS

    Public Sub New(pp As bdParlamento.PERSONAS)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        _PersonaPermiso = pp
    End Sub

    Private Sub Cancelar_Click(sender As Object, e As Windows.RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub Guardar_Click(sender As Object, e As Windows.RoutedEventArgs)
        Dim nn = _PersonaPermiso
    End Sub
End Class
