Imports zendaVex
Imports bdParlamento
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Docking
Imports System.IO
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid

''' <summary>
''' Edit form for one HORASMES record, served to the ApCabLin host through IApCabLin, with the
''' record's compensation days in a grid and the employee's photo beside it.
''' </summary>
Public Class ucHoraMensual
    Implements IApCabLin
    ''' <summary>
    ''' Set only in ObtieneContexto; queries, permissions and printing all go through this one
    ''' context, so entities loaded here stay tracked by it.
    ''' </summary>
    Private bd As parlamentoEntities
    ''' <summary>
    ''' Optional employee key passed with the record key to
    ''' RegistrosControlHorario.ObtieneHoraMensual; Nothing is passed on unchanged.
    ''' </summary>
    Friend IDPERSONA As Integer?
    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to whichever ApCabLin is assigned; until
    ''' EstableceApCabLin runs, no handler is attached and members that read apCL.DataContext would
    ''' throw.
    ''' </summary>
    Private WithEvents apCL As ApCabLin
    Private Sub ucpersona_ValidarControl(sender As Object, e As ValidationEventArgs, ByRef ev As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
    End Sub

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Hora mensual"
        End Get
    End Property
    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            ' Key column name; ObtieneTituloPestaña shows the same key value at the start of the
            ' tab title.
            Return "IDHORAMES"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "HORASMES"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        ' Reassigning a WithEvents field detaches the handlers from the previous host and attaches
        ' them to this one.
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' Every other member uses bd, so this must run before permissions, data or printing.
        bd = NuevaConexion(dcn.BasesDatos(0), NivelLogs.Normal, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        Dim p As Permisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
        ' Creating records is turned off here whatever the stored permissions allow.
        p.Nuevos = False
        Return p
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim h As HORASMES = apCL.DataContext
        ' This needs PERSONAS loaded. For example, record 15 gives "15 NOMBRE APELLIDOS".
        Return h.IDHORAMES & " " & h.PERSONAS.NOMBRE & " " & h.PERSONAS.APELLIDOS

    End Function

    Private Sub apCL_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
    End Sub

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        Dim lenumeraciones = (From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPPER").ToList

    End Sub
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        ' The same call serves both an existing key and Nothing, with IDPERSONA passed alongside
        ' either way.
        Dim HORASMES As bdParlamento.HORASMES = RegistrosControlHorario.ObtieneHoraMensual(bd, ValorCampoIndice, IDPERSONA)
        If ValorCampoIndice IsNot Nothing Then
            ' Hidden keeps their layout space, so the form does not shift between months.
            ' A new record skips this block and leaves the fields as they were.
            If RegistrosControlHorario.MuestraSaldosSemestre(HORASMES) Then
                saldosemestre.Visibility = Windows.Visibility.Visible
                saldosemestrehorasrecuperables.Visibility = Windows.Visibility.Visible
                saldoadetraer.Visibility = Windows.Visibility.Visible
            Else
                saldosemestre.Visibility = Windows.Visibility.Hidden
                saldosemestrehorasrecuperables.Visibility = Windows.Visibility.Hidden
                saldoadetraer.Visibility = Windows.Visibility.Hidden
            End If
        End If
        ' The grid and photo are bound before apCL gets the record, so both are filled when the
        ' record is shown.
        gcDiasCompensacion.ItemsSource = HORASMES.DIASCOMPENSACION
        ' The photo control binds to the employee, the same PERSONAS object whose image bytes
        ' btRotar_Click replaces.
        Foto.DataContext = HORASMES.PERSONAS
        apCL.DataContext = HORASMES
        Return HORASMES
    End Function

    Private Sub btRotar_Click(sender As Object, e As Windows.RoutedEventArgs)
        ' Takes the record currently bound in apCL; its employee must be loaded, and the photo
        ' bytes sit in FICHEROS.FICHERO.
        Dim ph As bdParlamento.PERSONAS = CType(apCL.DataContext, HORASMES).PERSONAS
        If ph.FICHEROS IsNot Nothing Then
            If ph.FICHEROS.FICHERO IsNot Nothing Then
                Try
                    Using img As Drawing.Image = Drawing.Image.FromStream(New MemoryStream(ph.FICHEROS.FICHERO))
                        ' Each click turns the picture 90 degrees clockwise, so four clicks bring
                        ' back the first orientation.
                        img.RotateFlip(Drawing.RotateFlipType.Rotate90FlipNone)
                        Dim stream As New MemoryStream
                        ' Re-encoded as PNG whatever the stored format was, so after one rotation
                        ' the stored bytes are PNG.
                        img.Save(stream, Drawing.Imaging.ImageFormat.Png)
                        ' The new bytes replace the old ones on the tracked entity; this method
                        ' does not save the context.
                        ph.FICHEROS.FICHERO = stream.ToArray
                    End Using
                Catch ex As Exception
                    DXMessageBox.Show(ex.Message, "Error")
                End Try
            End If
        End If
    End Sub

    Private Sub apCL_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer) Handles apCL.ImprimirPlantilla
        Dim Personas As New List(Of bdParlamento.PERSONAS)
        ' Reads the record currently bound in apCL, the one ObtieneDataContext set, so it needs a
        ' loaded record with its employee.
        Dim h As HORASMES = apCL.DataContext
        Personas.Add(h.PERSONAS)
        ' Templates are printed for a list holding only this record's employee.
        Comun.MuestraImpresos(bd, idPlantilla, Personas, apCL.GrupoDocumentos, dm.DockController, "", Nothing, False)
    End Sub
End Class
