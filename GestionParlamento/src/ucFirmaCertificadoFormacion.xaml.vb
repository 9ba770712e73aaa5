' Screen hosted by zendaVex.ApLineas through IApLineas that offers a single action: it takes a
' chosen PDF path and a password and passes them, with the entity context, to
' CertificadosFormacion.SellaFirmaYRegistra, then reports the count it returns. The host must call
' EstableceApLin before EstableceDataContext, ObtienePermisos or any action, because each of those
' dereferences ApLineas. ObtieneContexto assigns the bd field that ObtienePermisos and the action
' both reuse.
Imports DevExpress.Xpf.Core
Imports bdParlamento
Imports norbeno
Imports System.IO
Imports Microsoft.Win32
Imports TSpdf.Kernel.Pdf
Imports TSpdf.Kernel.Pdf.Canvas.Parser
Imports System.Text
Imports zendaVex
Imports System.Security.Cryptography
Imports tsPDFUtilsCore_de.Sellado
Imports System.Windows
Imports Renci.SshNet

Public Class ucFirmaCertificadoFormacion
    Implements zendaVex.IApLineas

    ''' <summary>
    ''' Assigned only in ObtieneContexto; until the host calls it, bd is Nothing and is passed on as
    ''' such.
    ''' </summary>
    Dim bd As parlamentoEntities

    'Implementación de los datos genéricos: Situados aqui porque no se usan en el resto de la aplicacion
    Private WithEvents ApLineas As zendaVex.ApLineas

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Sellado y firmado Certificados Formacion"
        End Get
    End Property


    'Funcion de inserciones 
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            Me.ApLineas.DeshabilitarRefresco = True

            Dim acciones As New List(Of Accion)
            ' Id 1 must match Case 1 in ApLineas_EjecutarAccion, so changing one requires changing
            ' the other.
            acciones.Add(New Accion With {.idAccion = 1, .Descripcion = "Sellar y Firmar Certificados formación"})
            CType(Me.ApLineas.ContenedorL.cbAcciones, DevExpress.Xpf.Editors.Settings.LookUpEditSettingsBase).ItemsSource = acciones
            ' Preselects the first entry, here the only one, so the action can be run without
            ' picking it.
            Me.ApLineas.ContenedorL.beAcciones.EditValue = acciones.First.idAccion
        Catch ex As Exception
            ' Errors are shown here and not passed back to the host.
            MsgBox(ex.Message)
        End Try
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return ""
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo

    End Sub

    Public Sub EstableceApLin(ApLin As zendaVex.ApLineas) Implements IApLineas.EstableceApLin
        Me.ApLineas = ApLin

    End Sub

    'Estas funciones devuelven el contexto y los permisos del usuario.
    Public Function ObtieneContexto(dcn As Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0))
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        ' The stored permissions for "AP.ADMINISTRATIVOS" and the current user are read, then the
        ' create, delete and modify flags are forced off whatever they hold.
        Dim p As Permisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Me.ApLineas.dsc.idUsuario)
        p.Nuevos = False
        p.Eliminar = False
        p.Modificar = False
        Return p
    End Function

    'Funcion de rejillas en pestaña de lineas:

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gcCalculos
    End Function

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Dim i As String = ""

        Return i
    End Function


#Region "Eventos"


    Private Sub RutaDocumentoAdjunto_DefaultButtonClick(sender As Object, e As RoutedEventArgs) Handles Rutaxml.DefaultButtonClick
        Dim openFileDialog1 As OpenFileDialog = New OpenFileDialog()

        openFileDialog1.CheckPathExists = True
        openFileDialog1.Filter = "Archivos PDF|*.pdf"

        ' ShowDialog returns a nullable Boolean; GetValueOrDefault treats no result as False, so
        ' cancelling leaves the current path unchanged.
        If openFileDialog1.ShowDialog().GetValueOrDefault() Then
            Me.Rutaxml.EditValue = openFileDialog1.FileName
        End If
    End Sub

#End Region


    Private Sub ObtieneCalculos()

        Try

            ' Throwing here sends the message to the Catch below, which shows it in a DXMessageBox
            ' titled "Atención"; no processing starts.
            If Me.Rutaxml.EditValue.ToString = "" OrElse Me.pbeContraseña.Text Is Nothing Then Throw New Exception("La ruta pdf y la contraseña son obligatorias.")

            ' The returned string is ignored; ExtraeYSeparaPDF shows its own result messages.
            ExtraeYSeparaPDF(bd, Me.Rutaxml.EditValue.ToString, Me.pbeContraseña.Text)

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Atención")
        End Try

    End Sub

    ''' <summary>
    ''' Splits the PDF into one certificate per page, then stamps, signs, records and uploads each
    ''' page not already on file. On success it returns an empty string;
    ''' after an exception the function returns Nothing.
    ''' </summary>
    Public Shared Function ExtraeYSeparaPDF(bd As parlamentoEntities, RutaPdf As String, password As String) As String

        Try

            ' The splash is closed on both the success path and the Catch path, so it does not
            ' stay open after an error.
            DXSplashScreen.Show(Of SplashScreenJalberen)()
            Dim nombreCurso As String = ""
            Dim contadorInserccionCertificados As Integer = CertificadosFormacion.SellaFirmaYRegistra(bd, RutaPdf, password, nombreCurso)

            DXSplashScreen.Close()
            ' With a count of 3 the message reads "3Certificados incorporados del curso:" followed
            ' by the course name. A count of zero or less selects the "ya incorporado" message.
            If contadorInserccionCertificados > 0 Then
                System.Windows.Forms.MessageBox.Show(contadorInserccionCertificados.ToString & "Certificados incorporados del curso:" & nombreCurso)
            Else
                System.Windows.Forms.MessageBox.Show("Curso:" & nombreCurso & " ya incorporado")

            End If
            Return ""

        Catch ex As Exception
            ' The stack trace is shown along with the message.
            System.Windows.Forms.MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace)
            DXSplashScreen.Close()
        End Try
    End Function



    Private Sub ApLineas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles ApLineas.EjecutarAccion
        ' Any idAccion other than 1 is ignored.
        Select Case idAccion
            Case 1
                ObtieneCalculos()
        End Select
    End Sub


End Class
