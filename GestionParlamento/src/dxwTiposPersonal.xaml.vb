' A modal dialog that fills the grid gc with personnel types and lets the user select several. The
' integer passed to the constructor picks the source. With 1, the types come from the enumerations
' in group "TIPPER". With 2, they are two fixed entries. On accept, TiposPersonal is replaced by
' the selection and DialogResult is set to True, so the caller reads the list only after a True
' result.
Imports System.Windows

Public Class dxwTiposPersonal

    Private _dcn As norbeno.Datos.DatosConexionCliente
    Private bd As bdParlamento.parlamentoEntities
    ''' <summary>
    ''' Set only by the constructor, and valid as 1 or 2.
    ''' </summary>
    Private _TipoPersona As Integer
    Friend TiposPersonal As New List(Of TipoPersonal)

    Private Sub dxwAgregar_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            bd = bdParlamento.Utilidades.NuevaConexion(_dcn.BasesDatos(0))
            Dim ListaTiposPersonal As List(Of bdParlamento.ENUMERACIONES)
            ' Any value other than 1 or 2 matches no case, so the grid gets no ItemsSource and the
            ' dialog shows nothing to select.
            Select Case _TipoPersona
                Case 1
                    ListaTiposPersonal = (From x In bd.ENUMERACIONES Where x.GRUPOSENUMERACIONES.GRUPO = "TIPPER").ToList
                    For Each Tipo In ListaTiposPersonal
                        ' Each enumeration row maps its IDENUMERACION to id and its DESCRIPCION to
                        ' Tipo.
                        Dim TipP As New TipoPersonal With {.id = Tipo.IDENUMERACION, .Tipo = Tipo.DESCRIPCION}
                        TiposPersonal.Add(TipP)
                    Next
                    gc.ItemsSource = TiposPersonal
                Case 2
                    ' These fixed ids 1 and 2 are literals and are not read from the database.
                    Dim tipo As New TipoPersonal With {.id = 1, .Tipo = "PERSONAL"}
                    TiposPersonal.Add(tipo)
                    tipo = New TipoPersonal With {.id = 2, .Tipo = "DIPUTADOS"}
                    TiposPersonal.Add(tipo)
                    gc.ItemsSource = TiposPersonal
            End Select

        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Finally
            Try
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            Catch
            End Try
        End Try
    End Sub

    Public Sub New(ByVal dcn As norbeno.Datos.DatosConexionCliente, ByVal TipoPersona As Integer)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        _dcn = dcn
        _TipoPersona = TipoPersona
    End Sub

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)

        Dim ListTiposPersonal As List(Of TipoPersonal) = gc.ElementosSeleccionados.Cast(Of TipoPersonal).ToList

        If ListTiposPersonal.Count > 0 Then
            ' Swaps in the selected subset. For example, if three types are loaded and one is
            ' selected, the caller sees a list with one item.
            TiposPersonal = ListTiposPersonal
            DialogResult = True
            Close()
        Else
            ' An empty selection keeps the dialog open, and TiposPersonal still holds the full
            ' loaded list.
            DevExpress.Xpf.Core.DXMessageBox.Show("Seleccione al menos un tipo de personal", "Atención")
        End If
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = False
        Close()
    End Sub

End Class

''' <summary>
''' An id and label pair that backs the grid rows in both modes.
''' </summary>
Public Class TipoPersonal
    Public Property id As Integer
    Public Property Tipo As String
End Class
