Imports System.Windows.Controls
Imports zendaVex
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Editors
Imports bdParlamento
Imports System.Data.Objects
Imports DevExpress.Spreadsheet

Public Class ucAntiguedad
    Implements IApCabLin


    Private bd As parlamentoEntities
    Private WithEvents apCL As ApCabLin
    Friend _idNomina As Integer
    Private ObtieneDataContextEstablecido As Boolean

    Friend _NominaLiquidacion As String
    Private comparacion As ComparadorNomina


    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Antigüedad"
        End Get
    End Property


    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return ""
        End Get
    End Property


    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return ""
        End Get
    End Property


    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub


    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As ObjectContext Implements IApCabLin.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.SinLogs, "", "")

        Return bd
    End Function


    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos

        ' Uses bd, so ObtieneContexto must have run first.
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

        Dim btn As New BarButtonItem()
        btn.Name = "btCalcular"
        btn.Glyph = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v23.2;component/GrayScaleImages/Arrows/Next_16x16.png"))
        btn.Hint = "CalculaAntigüedad"
        btn.IsEnabled = True
        apCL.ContenedorCL.BarraBotones.Items.Add(btn)

        Dim ilBorrar As New BarButtonItemLink()
        ilBorrar.Name = "ilCalcular"
        ilBorrar.BarItemName = btn.Name
        apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Add(ilBorrar)

        AddHandler btn.ItemClick, AddressOf Me.Calcular_ItemClick


    End Sub

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

        deFechaBaseCalculo.EditValue = DateSerial(Year(Now), Month(Now), Now.Day)

    End Sub


    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext


    End Function

    Private Sub Calcular_ItemClick(sender As Object, e As ItemClickEventArgs)
        Try

            ' If the template row is missing, First throws and the Catch shows the error.
            Dim fich As Byte() = bd.PLANTILLAS.First(Function(x) x.CODIGO = "ANTIGUEDAD").FICHEROS.FICHERO
            Dim Excel As New Workbook

            ' The stored template must be in .xls format.
            Excel.LoadDocument(fich, DocumentFormat.Xls)
            Excel.Worksheets(0).Name = "ANTIGUEDAD"

            Dim fechaBase As Date = deFechaBaseCalculo.EditValue
            Dim tipoFuncionario = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.FUNCIONARIO").IDENUMERACION
            Dim tipoInterino = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.INTERINO").IDENUMERACION
            ' And binds tighter than Or, so the four listed NIFs are included whatever their type,
            ' trienio date or leave date. They still need FECHACUMPLIMIENTOTRIENIO and
            ' FECHANACIMIENTO set, because both are read with .Value below.
            Dim lp = bd.PERSONAS.Where(Function(x) (x.IDTIPO = tipoFuncionario Or x.IDTIPO = tipoInterino) And x.FECHACUMPLIMIENTOTRIENIO.HasValue And Not x.FECHABAJA.HasValue Or x.NIF = "00000001R" Or x.NIF = "00000002W" Or x.NIF = "00000003A" Or x.NIF = "00000004G").OrderBy(Function(x) x.APELLIDOS + x.NOMBRE).ToList

            ' Rows up to 10 belong to the template, so data starts at row 11.
            Dim i As Integer = 10
            i += 1
            For Each it In lp
                ' The next trienio falls due three years after the current one began, so this is
                ' the start of the current trienio.
                Dim fechaTrienio = it.FECHACUMPLIMIENTOTRIENIO.Value.AddYears(-3)
                Dim migNumTrienios As Integer
                migNumTrienios = it.TRIENIOSADMINISTRACIONA1 + it.TRIENIOSADMINISTRACIONA2 + it.TRIENIOSADMINISTRACIONB + it.TRIENIOSADMINISTRACIONC1 + it.TRIENIOSADMINISTRACIONC2 + it.TRIENIOSADMINISTRACIONE + it.TRIENIOSPARLAMENTOA1 + it.TRIENIOSPARLAMENTOA2 + it.TRIENIOSPARLAMENTOB + it.TRIENIOSPARLAMENTOC1 + it.TRIENIOSPARLAMENTOC2 + it.TRIENIOSPARLAMENTOE
                ' Earlier trienios from every body and group are turned into years, e.g. 2 + 1
                ' trienios become 9 years.
                migNumTrienios = migNumTrienios * 3


                ' Seniority start moved back by the earlier service, e.g. a trienio start year of
                ' 20 with 9 prior years becomes year 11.
                Dim FechaTrienioIncluyendoServiciosPrevios = fechaTrienio.AddYears(-migNumTrienios)

                ' Only year and month count; the day of month is ignored. A negative month borrows
                ' a year: base month 3, start month 11, 14 years apart gives 13 years and 4
                ' months.
                Dim mesAntiguedad As Integer = fechaBase.Month - FechaTrienioIncluyendoServiciosPrevios.Month
                Dim anoAntiguedad As Integer = fechaBase.Year - FechaTrienioIncluyendoServiciosPrevios.Year

                If mesAntiguedad < 0 Then
                    anoAntiguedad = anoAntiguedad - 1
                    mesAntiguedad = 12 + mesAntiguedad
                End If

                Excel.Worksheets(0).Cells("A" + i.ToString).Value = it.NIF
                Excel.Worksheets(0).Cells("B" + i.ToString).Value = it.APELLIDOSNOMBRE
                Excel.Worksheets(0).Cells("C" + i.ToString).Value = it.SEXO.DESCRIPCION
                Excel.Worksheets(0).Cells("D" + i.ToString).Value = it.FECHANACIMIENTO.Value
                Excel.Worksheets(0).Cells("E" + i.ToString).Value = FechaTrienioIncluyendoServiciosPrevios
                Excel.Worksheets(0).Cells("F" + i.ToString).Value = anoAntiguedad
                Excel.Worksheets(0).Cells("G" + i.ToString).Value = mesAntiguedad

                i += 1

            Next

            'Proceso la salida de datos
            Dim ruta As String = "C:\tmp"
            ' Cancelling the dialog leaves the default folder in place.
            Dim fol As New System.Windows.Forms.FolderBrowserDialog
            If fol.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ruta = fol.SelectedPath
            End If
            ' Any earlier ANTIGUEDAD.xls in the folder is overwritten.
            IO.File.WriteAllBytes(ruta + "\ANTIGUEDAD.xls", Excel.SaveDocument(DocumentFormat.Xls))

            Process.Start(ruta + "\ANTIGUEDAD.xls")

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

End Class
