Imports zendaVex
Imports DevExpress.Xpf.Bars
Imports bdParlamento
Imports norbeno.Datos
Imports System.IO
Imports DevExpress.Xpf.Core

Public Class ucIncorporaHuelga
    Implements IApCabLin

    Dim bd As parlamentoEntities

    WithEvents apCL As ApCabLin
    Friend _idNomina As Integer
    Dim ObtieneDataContextEstablecido As Boolean
    Friend _NominaLiquidacion As String
    Dim comparacion As ComparadorNomina

    Public ReadOnly Property Titulo As String Implements ITarea.Titulo
        Get
            Return "Incorpora Huelga"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements ITarea.CampoIndice
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements ITarea.NombreTablaBase
        Get
            Return ""
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0))
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Return ""
    End Function

    Private Sub apCL_Cargado() Handles apCL.Cargado
        ' This panel edits no record, so the standard save, delete and new buttons are hidden.
        apCL.ContenedorCL.btGuardar.IsVisible = False
        apCL.ContenedorCL.btEliminar.IsVisible = False
        apCL.ContenedorCL.btNuevo.IsVisible = False
        apCL.ContenedorCL.siEstado.IsVisible = False

        Dim btCalcularIT = New BarButtonItem With {
    .Name = "btSaldoDePrestamos",
    .Glyph = New System.Windows.Media.Imaging.BitmapImage(New System.Uri("pack://application:,,,/DevExpress.Images.v23.2;component/GrayScaleImages/Arrows/Next_16x16.png")),
    .Hint = "CalculaSaldoDePrestamos",
    .IsEnabled = True
}
        apCL.ContenedorCL.BarraBotones.Items.Add(btCalcularIT)
        ' Crear el ItemLink y agregarlo a la barra
        Dim link As New BarButtonItemLink With {
                .Name = "ilSaldoDePrestamos",
                 .BarItemName = btCalcularIT.Name
                }

        ' The button appears only once it is both in Items and linked into the first bar.
        apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Add(link)

        ' Asignar el evento Click
        AddHandler btCalcularIT.ItemClick, AddressOf IncorporaHuelga_ItemClick

    End Sub
    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        ' Only regular payrolls are offered.
        Dim listaNotas = (From n In bd.NOMINAS
                    Where n.ENUMERACIONES1.CODIGO = "TIPONOM.N"
                    Order By n.AÑO Descending, ' Ordenar por AÑO de mayor a menor
                             n.MES, ' Luego, ordenar por MES de menor a mayor
                             n.ENUMERACIONES.DESCRIPCION ' Finalmente, ordenar por DESCRIPCION de menor a mayor
                    ).ToList()

        cbNomina.ItemsSource = listaNotas
    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext

    End Function

    Private Sub IncorporaHuelga_ItemClick(sender As Object, e As ItemClickEventArgs)
        Try
            ' The import requires a chosen payroll; if its id cannot be read, the catch block
            ' shows the error.
            Dim idNomina As Integer = Integer.Parse(cbNomina.EditValue)

            Dim bd1 = Utilidades.NuevaConexion(Comun.dcn.BasesDatos(0))

            Dim OPFD As New Microsoft.Win32.OpenFileDialog
            ' Cancelling the dialog leaves everything unchanged.
            If OPFD.ShowDialog Then

                Dim fichero As IO.TextReader = File.OpenText(OPFD.FileName)

                Dim str As String = ""

                Dim split As String()
                Dim nif As String

                ' str starts as "" so the loop is entered. ReadLine returns Nothing at end of
                ' file.
                While str IsNot Nothing
                    str = fichero.ReadLine

                    If str IsNot Nothing Then
                        split = str.Split(";")

                        ' Each line needs at least four semicolon-separated fields: the tax ID in
                        ' the second, the date in the third and the hours in the fourth. A shorter
                        ' line throws, so the catch block runs and nothing from the file is saved.
                        nif = split(1).Trim

                        ' An unknown tax ID shows one message box per line, and that line is
                        ' skipped.
                        If bd1.PERSONAS.Any(Function(x) x.NIF = nif) Then

                            Dim persona As PERSONAS = bd1.PERSONAS.First(Function(x) x.NIF = nif)
                            ' Only a strike that starts and ends on the file's date is reused. The
                            ' date text is converted to Date implicitly, so it must parse under
                            ' the current culture.
                            If persona.HUELGAS.Any(Function(x) x.FECHAINICIO = split(2) AndAlso x.FECHAFIN = split(2)) Then

                                Dim huelga As HUELGAS = persona.HUELGAS.First(Function(x) x.FECHAINICIO = split(2) AndAlso x.FECHAFIN = split(2))
                                huelga.FECHAINICIO = split(2)
                                huelga.FECHAFIN = split(2)
                                ' Any "2" in the hours field gives 2 hours, otherwise 0. For
                                ' example, "2" gives 2 and "4" gives 0.
                                If split(3).Contains("2") Then
                                    huelga.HORAS = 2
                                Else
                                    huelga.HORAS = 0
                                End If
                                huelga.IDNOMINAAPLICACION = idNomina
                                huelga.IDNOMINAORIGENDATOS = idNomina
                                ' The strike counts for both the regular payroll and social
                                ' security.
                                huelga.NOMINANORMAL = True
                                huelga.NOMINASEGURIDADSOCIAL = True
                            Else

                                Dim nuevahuelga As New HUELGAS()
                                nuevahuelga.FECHAINICIO = split(2)
                                nuevahuelga.FECHAFIN = split(2)
                                If split(3).Contains("2") Then
                                    nuevahuelga.HORAS = 2
                                Else
                                    nuevahuelga.HORAS = 0
                                End If
                                nuevahuelga.IDNOMINAAPLICACION = idNomina
                                nuevahuelga.IDNOMINAORIGENDATOS = idNomina
                                nuevahuelga.NOMINANORMAL = True
                                nuevahuelga.NOMINASEGURIDADSOCIAL = True
                                persona.HUELGAS.Add(nuevahuelga)

                            End If

                        Else
                            System.Windows.MessageBox.Show(nif)

                        End If
                    End If
                End While
                DevExpress.Xpf.Core.DXMessageBox.Show("Se han incorporado huelgas", 0)

                fichero.Close()

                ' All changes are saved together after the whole file is read. An exception on any
                ' line discards the whole import.
                bd1.SaveChanges()

            End If

        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")

        End Try

    End Sub

End Class
