' Builds template blocks from parameter lists and turns decimal hour strings into hh:mm:ss text
' for this class's XHTML output.
Imports norbeno

Partial Public Class GeneraXHTMLPicadasEF

    ''' <summary>
    ''' Copies each parameter's Codigo and Valor into new objects, so the stored block doesn't share
    ''' objects with the caller's list.
    ''' </summary>
    Private Sub AñadeBloque(BloquesPlantilla As List(Of BloquesXHTML), NombreBloque As String, ParametrosBloques As List(Of ParametroXHTML), IndiceParametros As Integer)
        Try
            Dim NuevoBloque As New BloquesXHTML
            ' VB treats IndiceParametros as the upper bound, so the array holds IndiceParametros +
            ' 1 entries, and slots left unfilled stay Nothing.
            Dim Parametros(IndiceParametros) As ParametroXHTML
            Dim NuevoParametro As ParametroXHTML
            Dim Indice_ As Integer
            NuevoBloque.NombreBloque = NombreBloque
            NuevoBloque.Parametros = Parametros
            Indice_ = 0
            For Each ParametroA_ As ParametroXHTML In ParametrosBloques
                NuevoParametro = New ParametroXHTML
                NuevoParametro.Codigo = ParametroA_.Codigo
                NuevoParametro.Valor = ParametroA_.Valor
                NuevoBloque.Parametros(Indice_) = NuevoParametro
                Indice_ = Indice_ + 1
            Next
            BloquesPlantilla.Add(NuevoBloque)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    Private Function Fdah(HoraDecimal As String) As String
        Try
            Dim Hora_ As String
            Dim Minuto_ As String = "0000"

            If HoraDecimal.Contains(".") Then
                Hora_ = HoraDecimal.Split(".")(0).PadLeft(2, "0")
                ' Takes the fractional part times 60, rounded to two places: "9.5" gives 0.30, so
                ' "3000" and "09:30:00".
                Minuto_ = Math.Round(Math.Round((Double.Parse(HoraDecimal.Replace(".", ",")) - Math.Truncate(Double.Parse(HoraDecimal.Replace(".", ",")))) * 60 / 100, 2, MidpointRounding.AwayFromZero) * 100).ToString.PadLeft(2, "0") & "00"
                ' A fraction that rounds to 60 minutes, such as "9.999", carries into the hour and
                ' gives "10:00:00".
                If Minuto_ = "6000" Then
                    Minuto_ = "0000"
                    Hora_ = (Integer.Parse(Hora_) + 1).ToString.PadLeft(2, "0")
                End If
            Else
                ' Whole hours such as "7" keep the "0000" default and give "07:00:00".
                Hora_ = HoraDecimal.PadLeft(2, "0")
            End If
            Return Hora_ & ":" & Minuto_.Substring(0, 2) & ":" & Minuto_.Substring(2, 2)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
End Class
