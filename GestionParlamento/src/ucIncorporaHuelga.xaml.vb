' Provides a toolbar action, hosted by an ApCabLin container, that loads a strike text file into a
' normal payroll chosen from a combo box. When the container raises Cargado, the standard save,
' delete, new and state items are hidden and one custom button is added.
' EstableceOrigenDatosAuxiliares fills the combo from the context created by ObtieneContexto, so
' that call must come first. Clicking the button opens a chosen file, passes it to
' AccionesNominas.IncorporaHuelgas on a separate connection and then saves that connection.
Imports zendaVex
Imports DevExpress.Xpf.Bars
Imports bdParlamento
Imports norbeno.Datos
Imports System.IO
Imports DevExpress.Xpf.Core

Public Class ucIncorporaHuelga
    Implements IApCabLin

    ''' <summary>
    ''' Assigned only in ObtieneContexto, and both ObtienePermisos and
    ''' EstableceOrigenDatosAuxiliares read it, so they fail if called before ObtieneContexto.
    ''' </summary>
    Dim bd As parlamentoEntities

    ''' <summary>
    ''' WithEvents lets apCL_Cargado handle the Cargado event of whichever container
    ''' EstableceApCabLin stores here.
    ''' </summary>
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
        ' Permissions are looked up under a fixed key for the container's current user id.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Return ""
    End Function

    Private Sub apCL_Cargado() Handles apCL.Cargado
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
        ' The item goes into Items first because the link added below finds its item through
        ' BarItemName.
        apCL.ContenedorCL.BarraBotones.Items.Add(btCalcularIT)
        ' Crear el ItemLink y agregarlo a la barra
        Dim link As New BarButtonItemLink With {
                .Name = "ilSaldoDePrestamos",
                 .BarItemName = btCalcularIT.Name
                }

        apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Add(link)

        ' Asignar el evento Click
        AddHandler btCalcularIT.ItemClick, AddressOf IncorporaHuelga_ItemClick

    End Sub
    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        ' Only payrolls whose type enumeration code is "TIPONOM.N" are offered, newest year first,
        ' then by month and description.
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
            ' With nothing selected the parse throws, and the catch block shows the message
            ' instead of opening the dialog.
            Dim idNomina As Integer = Integer.Parse(cbNomina.EditValue)

            ' A fresh connection is used instead of bd, so only changes made through this context
            ' are saved at the end.
            Dim bd1 = Utilidades.NuevaConexion(Comun.dcn.BasesDatos(0))

            Dim OPFD As New Microsoft.Win32.OpenFileDialog
            ' ShowDialog returns a nullable Boolean; cancelling gives False and nothing is
            ' imported.
            If OPFD.ShowDialog Then

                Using fichero As IO.TextReader = File.OpenText(OPFD.FileName)

                ' Each message the import reports is shown to the user through this callback.
                AccionesNominas.IncorporaHuelgas(bd1, idNomina, fichero, Sub(t) System.Windows.MessageBox.Show(t))
                DevExpress.Xpf.Core.DXMessageBox.Show("Se han incorporado huelgas", 0)

                fichero.Close()
                End Using

                ' Runs after the file is closed; if the import throws, the catch block skips this
                ' save.
                bd1.SaveChanges()

            End If

        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")

        End Try

    End Sub

End Class
