Imports System.Windows
Imports DevExpress.Xpf.Core


Public Class dxwAgregarNuevoCodigoPostal

    Friend _CodigoPostal As String
    Private _bd As bdParlamento.parlamentoEntities

    Private Sub dxwAgregarNuevoCodigoPostal_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        teCodigoPostal.EditValue = _CodigoPostal
        Dim ccw = _CodigoPostal.Substring(0, 2)
        teProvincia.EditValue = (From x In _bd.PROVINCIAS Where x.CODIGOPROVINCIA = ccw).First.NOMBRE

        cbMunicipio.ItemsSource = (From x In _bd.MUNICIPIOS Where x.CODIGOPROVINCIA = ccw Order By x.NOMBRE).ToList

        cbMunicipio.Focus()

    End Sub
    Public Sub New(CodigoPostal As String, bd As bdParlamento.parlamentoEntities)

        _CodigoPostal = CodigoPostal
        _bd = bd
        InitializeComponent()
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        Try


            Dim Municipio As String = ""
            If cbMunicipio.EditValue IsNot Nothing Then
                Municipio = cbMunicipio.EditValue
            End If

            Dim DescripcionAdicional As String = ""
            If teDescripcionAdicional.EditValue IsNot Nothing Then
                DescripcionAdicional = teDescripcionAdicional.EditValue
            End If

            Dim cpNuevo As New bdParlamento.CODIGOSPOSTALES With {
                .CODIGOMUNICIPIO = Municipio,
                .CODIGOPOSTAL = _CodigoPostal,
                .DESCRIPCIONADICIONAL = DescripcionAdicional
            }

            _bd.AddToCODIGOSPOSTALES(cpNuevo)
            _bd.SaveChanges()

            Me.DialogResult = True
            Me.Close()
        Catch ex As Exception
            GeneraRegistroCorreoExcepcion(Nothing, ex, "dxwAgregarNuevoCodigoPostal.btAceptar_Click")
            DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub
End Class
