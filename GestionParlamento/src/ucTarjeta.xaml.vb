' Edits a single card record (TARJETAS) on behalf of a host object that raises the events this
' class handles. The host must call ObtieneContexto first, because it creates the shared context
' bd that the loading, permission, save and delete code all use. ObtieneDataContext then loads or
' creates the card and binds it. Saving routes personal cards and master cards to different
' helpers. The card number is captured in AntesEliminar so that DespuesEliminar can still pass it
' to EliminaTarjeta.
Imports System.Windows
Imports zendaVex
Imports DevExpress.Xpf.Bars
Imports bdParlamento

Public Class ucTarjeta
    Implements IApCabLin

    ''' <summary>
    ''' Set only by ObtieneContexto. Every query and save here reads it, so calling any of those
    ''' methods before ObtieneContexto has nothing to work with.
    ''' </summary>
    Private bd As parlamentoEntities
    Private WithEvents apCL As ApCabLin
    ''' <summary>
    ''' Owner used only when a new card is created: a value makes a personal card and Nothing makes
    ''' a master card. Friend lets code in the same assembly set it before ObtieneDataContext runs.
    ''' </summary>
    Friend IDPERSONA As Integer?
    ''' <summary>
    ''' The only link between AntesEliminar and DespuesEliminar; it is written before deletion and
    ''' read after it.
    ''' </summary>
    Private NumeroTarjeta As String

    Private Sub apCL_AntesEliminar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable) Handles apCL.AntesEliminar
        ' The number is captured here so that DespuesEliminar can pass it to EliminaTarjeta.
        NumeroTarjeta = CType(apCL.DataContext, TARJETAS).NUMEROTARJETA
    End Sub

    Private Sub apCL_DespuesGuardar(sender As Object, e As ItemClickEventArgs, Cancelar As Boolean) Handles apCL.DespuesGuardar
        Dim ta As TARJETAS = apCL.DataContext
        ' A personal card is stored through its person, so all of that person's cards go through
        ' AlmacenaPersonasTarjetas. A master card is stored on its own.
        If ta.IDPERSONA IsNot Nothing Then
            ' Si es una tarjeta de una persona
            AlmacenaPersonasTarjetas(bd, ta.PERSONAS)
        Else
            ' Si es una tarjeta maestra
            AlmacenaTarjetaMaestra(bd, ta)
        End If
    End Sub

    Private Sub ucpersona_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ev As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
    End Sub

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Tarjeta"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "IDTARJETA"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "TARJETAS"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' Only the first database in the connection data is used. The same context is kept in bd
        ' and returned to the host.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Normal, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Looks up permissions under the key "AP.CONTROLHORARIO" for the host's current user,
        ' querying through bd.
        Return Comun.ObtienePermisos(bd, "AP.CONTROLHORARIO", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim ta As TARJETAS = apCL.DataContext

        ' A personal card's tab shows the card number followed by name fields of its person; a
        ' master card shows only the number.
        If ta.IDPERSONA IsNot Nothing Then
            Return ta.NUMEROTARJETA & " " & ta.PERSONAS.NOMBRE & " " & ta.PERSONAS.NOMBRE
        Else
            Return ta.NUMEROTARJETA
        End If
    End Function

    Private Sub apCL_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
    End Sub

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim r As TARJETAS
        ' Nothing means a new card. With IDPERSONA = 5, the card is linked to person 5, and First
        ' throws if that person does not exist; without IDPERSONA it becomes a master card.
        If ValorCampoIndice Is Nothing Then
            r = New TARJETAS()
            If IDPERSONA IsNot Nothing Then
                r.IDPERSONA = IDPERSONA
                r.PERSONAS = bd.PERSONAS.First(Function(x) x.IDPERSONA = IDPERSONA)
                r.ESMAESTRA = False
            Else
                r.ESMAESTRA = True
            End If
        Else
            Dim idTarjeta As Integer = CInt(ValorCampoIndice)
            ' First throws if no card has this id.
            r = (From ta In bd.TARJETAS Where ta.IDTARJETA = idTarjeta).First
        End If
        ' For a new master card PERSONAS is Nothing, so Foto gets no person.
        Foto.DataContext = r.PERSONAS
        apCL.DataContext = r
        Return r
    End Function

    Private Sub btRotar_Click(sender As Object, e As RoutedEventArgs)
        Dim per As PERSONAS = CType(apCL.DataContext, TARJETAS).PERSONAS

        ' Runs only when the person has stored image bytes. Those bytes are replaced by the image
        ' rotated 90 degrees clockwise and re-encoded as PNG.
        If per IsNot Nothing AndAlso per.FICHEROS IsNot Nothing AndAlso per.FICHEROS.FICHERO IsNot Nothing Then
            Try
                Using msOrigen As New System.IO.MemoryStream(per.FICHEROS.FICHERO)
                    Using objImage = CType(System.Drawing.Image.FromStream(msOrigen), Drawing.Image)
                        objImage.RotateFlip(Drawing.RotateFlipType.Rotate90FlipNone)
                        Using ms = New IO.MemoryStream
                            objImage.Save(ms, Drawing.Imaging.ImageFormat.Png)
                            per.FICHEROS.FICHERO = ms.ToArray
                        End Using
                    End Using
                End Using
            Catch ex As Exception
                ' The bytes are assigned only after the rotated image saves successfully, so any
                ' failure here leaves the stored image unchanged.
                DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
            End Try
        End If
    End Sub

    Private Sub apCL_ImprimirPlantilla(sender As Object, e As ItemClickEventArgs, idPlantilla As Integer) Handles apCL.ImprimirPlantilla
        Dim ld As New List(Of PERSONAS)
        ' The template is printed for a one-item list holding the card's person.
        ld.Add(CType(apCL.DataContext, TARJETAS).PERSONAS)

        MuestraImpresos(bd, idPlantilla, ld, apCL.GrupoDocumentos, dm.DockController, "", Nothing, False)
    End Sub

    Private Sub apCL_DespuesEliminar(sender As Object) Handles apCL.DespuesEliminar
        ' Uses the number captured in AntesEliminar, because the card's data is read before the
        ' deletion happens.
        Comun.EliminaTarjeta(bd, NumeroTarjeta)
    End Sub
End Class
