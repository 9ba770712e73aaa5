' Asks the user where to save the yearly 190 text file, builds it through
' Modelo190Parlamento.GeneraFichero190, reports the record count and totals, then opens the print
' preview of the "190" template with the returned data. A splash screen covers the generation and
' is closed on the success path and in the error handler.
Imports bdParlamento
Imports System.Linq
Imports norbeno
Imports norbeno.Modelo190
Imports System.Windows.Forms
Imports DevExpress.Xpf.Core
Imports norbeno.tsFechas

Partial Public Class ucGeneracion190
    Inherits System.Windows.Controls.UserControl
    Implements zendaVex.IApCabLin

    Private Sub Genera190(Año190 As Integer)
        Dim Situacion As String = ""
        Try
            Dim Confirmar As Boolean = True

            Dim ruta As String = ""
            Dim Dialogo As New SaveFileDialog
            ' The suggested name joins "190" and the year, so 2023 gives 1902023.txt.
            Dialogo.FileName = "190" & Año190.ToString & ".txt"
            Dialogo.Filter = "Archivo txt|*.txt"
            Dialogo.DefaultExt = ".txt"

            If Dialogo.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                ruta = Dialogo.FileName
            Else
                Confirmar = False
            End If

            If Confirmar Then
                DXSplashScreen.Show(Of zendaVex.SplashScreenTecnosis)(System.Windows.WindowStartupLocation.CenterScreen)
                DXSplashScreen.SetState("Generando Fichero 190 Año " & Año190.ToString & " ...")

                Dim Con As Integer, TotalPercInExc As Double, TotalReten As Double
                ' Con and the two totals are read after this call as the figures shown to the
                ' user.
                Dim DatosModelo190 = Modelo190Parlamento.GeneraFichero190(bd, Año190, ruta, Situacion, Con, TotalPercInExc, TotalReten)

                If DXSplashScreen.IsActive Then DXSplashScreen.Close()

                Dim mensajes = "Nº De Registros: " & Con.ToString & " Base: " & TotalPercInExc.ToString & " Cuota: " & TotalReten.ToString
                DXMessageBox.Show(mensajes)

                ' First throws when no template has code "190"; the Catch below reports that as an
                ' error.
                Dim Plantilla = bd.PLANTILLAS.First(Function(x) x.CODIGO = "190")
                Dim L190 As New List(Of norbeno.Modelo190.DatosModelo190)
                L190.Add(DatosModelo190)
                Comun.MuestraImpresos(bd, Plantilla.IDPLANTILLA, L190, apCL.GrupoDocumentos, zendaVex.Comun.dm.DockController, "", Nothing, False)
            End If

            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            ' Situacion is appended to the error text.
            DXMessageBox.Show(ex.Message & vbNewLine & ex.StackTrace & " " & Situacion, "Error")
        End Try

    End Sub

End Class
