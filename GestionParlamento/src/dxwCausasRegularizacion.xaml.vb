' A modal dialog that loads the regularization causes into the grid gc and lets the user pick one.
' The constructor stores the connection data that the Loaded handler needs to open the database.
' When ShowDialog returns True, the caller reads the chosen row from Causa.
Imports System.Windows

Public Class dxwCausasRegularizacion

    Private _dcn As norbeno.Datos.DatosConexionCliente
    Private bd As bdParlamento.parlamentoEntities
    Friend Causa As bdParlamento.ENUMERACIONES

    Private Sub dxwAgregar_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' Only the first database in the connection data is used.
            bd = bdParlamento.Utilidades.NuevaConexion(_dcn.BasesDatos(0))
            Dim Causas = AccionesPersonas.CausasRegularizacion(bd)

            gc.ItemsSource = Causas

        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Finally
            Try
                ' Closes any splash screen left open by the caller, and ignores the error when
                ' none is showing.
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            Catch
            End Try
        End Try
    End Sub

    Public Sub New(ByVal dcn As norbeno.Datos.DatosConexionCliente)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        _dcn = dcn
    End Sub

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)

        ' The current grid row becomes the result, and Causa stays Nothing if no row is current.
        Causa = CType(gc.CurrentItem, bdParlamento.ENUMERACIONES)
        If Causa IsNot Nothing Then

            DialogResult = True
            Close()
        Else
            ' With nothing chosen, the dialog stays open.
            DevExpress.Xpf.Core.DXMessageBox.Show("Seleccione una causa de regularización", "Atención")
        End If
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = False
        Close()
    End Sub

End Class
