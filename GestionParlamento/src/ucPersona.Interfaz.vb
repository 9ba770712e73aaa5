' Lets a user control act as an IApCabLin page over PERSONAS records keyed on IDPERSONA, supplying
' a data context, permissions and a tab title. It also downloads a payslip PDF over SFTP and
' exports the payroll grid to xlsx. EstableceApCabLin and ObtieneContexto must run first, because
' the other methods read the fields they set.
Imports System.Windows
Imports bdParlamento
Imports DevExpress.Xpf.Grid
Imports DevExpress.Utils
Imports DevExpress.Xpf.Core
Imports zendaVex
Imports norbeno
Imports norbeno.Datos
Imports Renci.SshNet


Partial Public Class ucPersona
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin

    Public ReadOnly Property CampoIndice As String Implements zendaVex.IApCabLin.CampoIndice
        Get
            Return "IDPERSONA"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements zendaVex.IApCabLin.NombreTablaBase
        Get
            Return "PERSONAS"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    ''' <summary>
    ''' Connects only to the first database listed in dcn and keeps the context in bd, which
    ''' ObtienePermisos and ImprimirNomina later use.
    ''' </summary>
    Public Overloads Function ObtieneContexto(dcn As DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0))
        Return bd
    End Function

    Private Sub gcHistoricoRegul_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles gcHistoricoRegul.MouseDoubleClick
    End Sub

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Looks up permissions under the fixed key "AP.PERSONAL" for the user held by the ApCabLin
        ' given to EstableceApCabLin.
        Return Comun.ObtienePermisos(bd, "AP.PERSONAL", apCL.dsc.idUsuario)
    End Function

    Public Overloads Function ObtieneTituloPestaña() As String Implements zendaVex.IApCabLin.ObtieneTituloPestaña
        ' Assumes the DataContext is a PERSONAS record, so the title is the first name, a space,
        ' then the surname.
        Dim P As PERSONAS = apCL.DataContext
        Return P.NOMBRE + " " + P.APELLIDOS
    End Function

    Private Sub ucPersona_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    End Sub

    Private Sub ImprimirNomina(sender As Object, e As RoutedEventArgs)
        ' Acts on the grid's current row, so a row must be current before this handler runs.
        Dim Nomina As NOMINATRABAJADORCABECERA = gcNominas.CurrentItem

        Dim ListaEnumeraciones As List(Of ENUMERACIONES) = (From n In bd.ENUMERACIONES Select n).ToList
        Dim Fichero As String = norbeno.Utilidades.ObtieneFicheroAleatorio("pdf")

        Dim Servidor As SftpClient = bdParlamento.Utilidades.ConectaServidorSftp(bd)
        Servidor.Connect()

        ' The remote path is folder/year/two-digit month/year+month-person.pdf. For example, month
        ' 3 and person 57 give .../03/<year>03-57.pdf.
        Dim RutaFichero As String = "nominas/ordinarias/"

        If Nomina.ESLIQUIDACIONDIPUTADO Then
            RutaFichero = "nominas/dietas/"
        End If

        RutaFichero = RutaFichero + Nomina.AÑONOMINA.ToString + "/"
        RutaFichero = RutaFichero + Nomina.MESNOMINA.ToString.PadLeft(2, "0"c) + "/"

        Dim NombreArchivoOrigen As String = RutaFichero + Nomina.AÑONOMINA.ToString + Nomina.MESNOMINA.ToString.PadLeft(2, "0"c) + "-" + Nomina.IDPERSONA.ToString + ".pdf"

        ' The payslip is downloaded only when the file exists and the payroll is marked to
        ' generate one. Otherwise, the message tells those two cases apart.
        If Servidor.Exists(NombreArchivoOrigen) And Nomina.NOMINAS.GENERANOMINILLA Then
            Dim FicheroNomina As String = norbeno.Utilidades.ObtieneFicheroAleatorio("pdf")
            Dim fs As New IO.FileStream(FicheroNomina, IO.FileMode.Create)

            Try
                Servidor.DownloadFile(NombreArchivoOrigen, fs)
            Finally
                Servidor.Disconnect()
                fs.Close()
            End Try

            Process.Start(FicheroNomina)
        Else
            Servidor.Disconnect()
            If Nomina.NOMINAS.GENERANOMINILLA Then
                DXMessageBox.Show("NÓMINA NO EXISTENTE, GENÉRELA")
            Else
                DXMessageBox.Show("ESTA NÓMINA NO GENERA RECIBO")
            End If

        End If
    End Sub

    Private Sub ExportarAExcel(sender As Object, e As RoutedEventArgs)
        ' The focused row only names the file. The export writes the selected rows, because
        ' PrintSelectedRowsOnly is set, and that setting stays on the view afterwards.
        Dim Nomina As NOMINATRABAJADORCABECERA = gcNominas.GetFocusedRow

        Dim NombreFicheroAExportar As String
        Dim AñoNomina As Integer = Nomina.AÑONOMINA

        NombreFicheroAExportar = "Nómina Año " & AñoNomina & " " + Nomina.PERSONAS.APELLIDOSNOMBRE

        Dim sfd As New Microsoft.Win32.SaveFileDialog()

        sfd.FileName = NombreFicheroAExportar + ".xlsx"
        sfd.Filter = "Archivo xlsx|*.xlsx"
        sfd.DefaultExt = ".xlsx"
        If sfd.ShowDialog = True Then
            gcNominas.View.PrintSelectedRowsOnly = True
            gcNominas.View.ExportToXlsx(sfd.FileName)
            Process.Start(sfd.FileName)
        End If

    End Sub
End Class
