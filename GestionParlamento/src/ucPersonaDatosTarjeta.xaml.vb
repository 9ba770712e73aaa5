' Provides a person-card editor that an ApCabLin host drives. The host calls EstableceApCabLin and
' then ObtieneContexto, which set apCL and bd, and the members that query data read both, so those
' two calls must come first. ObtieneDataContext loads or creates the PERSONAS record and attaches
' an empty photo file when none is linked. The rotate button and the pre-save hook rewrite the
' photo bytes in place, so the normal save persists them. After saving, card data is stored
' through Comun, and printing sends the current person to the chosen template.
Imports bdParlamento.parlamentoEntities
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports System.Windows.Markup
Imports DevExpress.Xpf.Bars
Imports zendaVex
Imports System.Windows
Imports norbeno
Imports bdParlamento

Public Class ucPersonaDatosTarjeta
    Implements IApCabLin
    ''' <summary>
    ''' Assigned only in ObtieneContexto and shared by every query, permission, template, print and
    ''' post-save call below; it is Nothing until the host calls ObtieneContexto.
    ''' </summary>
    Dim bd As parlamentoEntities
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below start receiving AntesGuardar,
    ''' ValidarControl, ImprimirPlantilla and DespuesGuardar once EstableceApCabLin assigns it.
    ''' </summary>
    Private WithEvents apCL As ApCabLin

    Dim mig As New System.Windows.Controls.MenuItem
    Dim mi As New System.Windows.Controls.MenuItem

    Private Sub apCL_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef Errores As Hashtable) Handles apCL.AntesGuardar

        Dim p As PERSONAS = apCL.DataContext
        ' Shrinking happens only when the person has FICHEROS set and the file holds at least
        ' one byte.
        If p.FICHEROS IsNot Nothing Then
            If p.FICHEROS.FICHERO IsNot Nothing Then
                If p.FICHEROS.FICHERO.Length > 0 Then
                    'obtengo la imagen de byte[]
                    Dim iFoto As System.Drawing.Image = System.Drawing.Image.FromStream(New System.IO.MemoryStream(p.FICHEROS.FICHERO))
                    ' The test is strict, so a 1200x800 photo is shrunk because its width exceeds
                    ' 600, while a 600x600 photo is kept with its original bytes and format.
                    If iFoto.Width > 600 Or iFoto.Height > 600 Then
                        Dim iFotoReducida = Imagen.ResizeImage(iFoto,
                            New System.Drawing.Size(600, 600), True)
                        Dim ms As New System.IO.MemoryStream
                        ' Shrunk photos are always re-encoded as JPEG, whatever their original
                        ' format was.
                        iFotoReducida.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
                        ' Replacing the bytes before the save proceeds makes the save write the
                        ' reduced image instead of the original.
                        p.FICHEROS.FICHERO = ms.ToArray 'obtenemos la imagen redimensionada
                        iFotoReducida.Dispose()

                    End If
                    iFoto.Dispose()
                End If
            End If
        End If
    End Sub

    Private Sub ucpersona_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ev As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
    End Sub

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Persona"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "IDPERSONA"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "PERSONAS"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Detallado, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As zendaVex.Permisos Implements IApCabLin.ObtienePermisos
        ' Starts from the permissions the user holds for the AP.ADMINISTRATIVOS code, then always
        ' turns off deleting and creating in this view.
        ObtienePermisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
        ObtienePermisos.Eliminar = False
        ObtienePermisos.Nuevos = False
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim p As PERSONAS = CType(apCL.DataContext, PERSONAS)
        Return p.NOMBRE & " " & p.APELLIDOS
    End Function

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

    End Sub

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        'cargamos las plantillas de impresión
        Dim pp = Comun.ObtienePlantillas(bd, {"GRUPLA.TARJETAVERTICAL"}, False)
        apCL.ContenedorCL.cbPlantillaAImprimir.ItemsSource = pp
        ' The first template is preselected only when the list has items; an empty list leaves the
        ' current selection as it was.
        If pp.Count > 0 Then
            apCL.ContenedorCL.bePlantilla.EditValue = pp.First.idPlantilla
        End If
    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim p As PERSONAS
        If ValorCampoIndice Is Nothing Then
            p = New PERSONAS
        Else
            ' A non-numeric key fails in CInt, and an ID with no matching row makes First throw.
            Dim jfl = CInt(ValorCampoIndice)
            p = (From p1 In bd.PERSONAS
                                    Where p1.IDPERSONA = jfl).First
        End If
        ' When no photo is linked, a fresh FICHEROS row is created whose type is looked up by the
        ' TIPFIC.FOTO code; First throws if that code is missing. The Foto control is rebound only
        ' in this branch.
        If Not p.IDFICHEROFOTO.HasValue Then
            Dim ENUMERACION_FOTO As Integer = (From x In bd.ENUMERACIONES
                                                   Where x.CODIGO = "TIPFIC.FOTO"
                                                   Select x.IDENUMERACION).First
            Dim ff As New FICHEROS With {.DESCRIPCION = "Foto", .IDTIPO = ENUMERACION_FOTO}
            p.FICHEROS = ff
            Foto.DataContext = p
        End If

        Return p

    End Function

    Private Sub btRotar_Click(sender As Object, e As RoutedEventArgs)
        Dim p As PERSONAS = CType(apCL.DataContext, PERSONAS)
        If p.FICHEROS IsNot Nothing Then
            If p.FICHEROS.FICHERO IsNot Nothing Then
                ' Unlike the save hook, an empty byte array is not skipped; FromStream fails on it
                ' and the error lands in the Catch, leaving the bytes unchanged.
                Try
                    'obtengo la imagen de byte[]
                    Dim iFoto As System.Drawing.Image = System.Drawing.Image.FromStream(New System.IO.MemoryStream(p.FICHEROS.FICHERO))
                    'la roto 90 grados
                    iFoto.RotateFlip(System.Drawing.RotateFlipType.Rotate90FlipNone)
                    Dim ms As New System.IO.MemoryStream
                    ' A rotated photo is saved as PNG, so rotating and then saving a large photo
                    ' converts it to JPEG in AntesGuardar.
                    iFoto.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
                    p.FICHEROS.FICHERO = ms.ToArray
                    iFoto.Dispose()
                Catch ex As Exception
                    DXMessageBox.Show(ex.Message, "Error")
                End Try
            End If
        End If
    End Sub

    Private Sub apCL_ImprimirPlantilla(sender As Object, e As ItemClickEventArgs, idPlantilla As Integer) Handles apCL.ImprimirPlantilla
        Dim pp As New List(Of PERSONAS)
        pp.Add(CType(apCL.DataContext, PERSONAS))
        ' The single current person is wrapped in a list because the print routine takes a
        ' collection.
        Comun.MuestraImpresos(bd, idPlantilla, pp, apCL.GrupoDocumentos, zendaVex.Comun.dm.DockController, "", Nothing, False)
    End Sub

    Private Sub apCL_DespuesGuardar(sender As Object, e As ItemClickEventArgs, Cancelar As Boolean) Handles apCL.DespuesGuardar
        ' Runs after the save with the same bd context, so the stored card data reflects the saved
        ' person, including any resized photo.
        Comun.AlmacenaPersonasTarjetas(bd, CType(apCL.DataContext, PERSONAS))
    End Sub
End Class
