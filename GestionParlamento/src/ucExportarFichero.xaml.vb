' A user control hosted by ApLineas that lets the user choose a payroll, a file type and a person
' type, then generate and save an export text file. The host hands over its ApLineas through
' EstableceApLin, and when that object raises Cargado the control adds its export button to the
' host's toolbar. The bd context is assigned only in ObtieneContexto, so that call must come
' before EstableceDataContext, ObtienePermisos or an export, all of which read bd. Clicking the
' button runs the payroll generation first, then asks for a file path and writes the file.
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Xpf
Imports zendaVex

Public Class ucExportarFichero
    Implements IApLineas

    ''' <summary>
    ''' When set before EstableceDataContext runs, this payroll id is preselected in the origin
    ''' combo.
    ''' </summary>
    Friend idnomina? As Integer
    Private bd As bdParlamento.parlamentoEntities
    ''' <summary>
    ''' WithEvents lets the Cargado and Enlazar handlers attach as soon as EstableceApLin assigns
    ''' this field.
    ''' </summary>
    Private WithEvents apLineas As ApLineas

    ''' <summary>
    ''' Runs once the host has loaded and adds the export button to the host container's toolbar.
    ''' </summary>
    Private Sub apLineas_Cargado() Handles apLineas.Cargado

        'Botones
        Dim BtAccion = New Bars.BarButtonItem With {.Name = "btExportarFicheros",
                                       .Glyph = New Media.Imaging.BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v23.2;component/GrayScaleImages/Arrows/Next_16x16.png")),
                                       .Hint = "Exportar Fichero",
                                       .IsEnabled = True}

        apLineas.ContenedorL.BarraBotones.Items.Add(BtAccion)

        'Creamos un item en la primera barra del collapsePanel, ligando al control insertado
        Dim bilGenerar = New Bars.BarButtonItemLink With {.Name = "ilGenerar", .BarItemName = BtAccion.Name}
        ' The link finds its button through BarItemName, so it must match the button's Name for
        ' the button to show in the first bar.
        apLineas.ContenedorL.BarraBotones.Bars(0).ItemLinks.Add(bilGenerar)

        AddHandler BtAccion.ItemClick, AddressOf ExportarFichero_ItemClick

    End Sub

    Private Sub ExportarFichero_ItemClick(sender As Object, e As Bars.ItemClickEventArgs)
        Try
            ' The file name below reads the selected payroll, so an export without one is stopped
            ' here with a message.
            If cbNominaOrigen.EditValue Is Nothing Then Throw New Exception("La nómina de origen es obligatoria")

            ' Generation runs before the save dialog opens, so it still takes place if the user
            ' then cancels.
            Calculos.GrabacionFicheroNominas.Generar(bd, CInt(cbNominaOrigen.EditValue))
            Dim NOMINA As bdParlamento.NOMINAS = cbNominaOrigen.SelectedItem
            Dim odlg As New Microsoft.Win32.SaveFileDialog
            ' A payroll for month 3 gives the fixed prefix, then the year, then "03" padded by
            ' PadLeft, then ".txt".
            odlg.FileName = "GESTIONECONOMICA" & NOMINA.AÑO.ToString & NOMINA.MES.ToString.PadLeft(2, "0"c) & ".txt"
            odlg.Filter = "Archivo txt|*.txt"
            odlg.DefaultExt = ".txt"

            ' ShowDialog returns a nullable Boolean, and only True continues; False or Nothing
            ' skips the export.
            If odlg.ShowDialog Then

                Dim bdgrabar As bdParlamento.parlamentoEntities = Nothing
                bdgrabar = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.DETALLADO_DESARROLLO, "", "")

                Dim C1 As String = ""
                Dim C2 As String = ""
                ' The two type combos pass their EditValue unchanged, with no check that anything
                ' is selected.
                FicheroGestionEconomica.ExportaFichero(bd, NOMINA, cbTipoFichero.EditValue, cbTipoPersona.EditValue, odlg.FileName)
                bdgrabar.SaveChanges()
            End If
        Catch ex As Exception
            ' Only the message carries over, into a new plain Exception.
            Throw New Exception(ex.Message)
        End Try
    End Sub

    Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles apLineas.Enlazar

        ' SelectedItems(0) needs at least one selected row in the grid.
        If Defecto Then 'Botón (...) de la celda Grid seleccionada
            Dim IdPersona As Integer = gcNominaTrabajadorCabecera.SelectedItems(0).personas.IDPERSONA
            Dim UcDat = New ucPersona(TipoAplicacionPersona.SOLO_DATOS_PERSONAL, PestañaAAbrir.DEFECTO)
            Dim oVentana = CType(Window.GetWindow(Me), dxwInicio)
            AbrirUcCL(UcDat, oVentana.grupodoc, Nothing, apLineas.dcfg, apLineas.dcn, 0, apLineas.dsc, apLineas.OtrosParametros, IdPersona, True)

        Else 'Enlace de los datos segun la keyfield de la Rejilla (Datos a modificar)

            ' The column name is lowercased first, so the match ignores case.
            Select Case Celda.Column.FieldName.ToLower
                Case "nombrecompleto"
                    Dim Trabajador As bdParlamento.NOMINATRABAJADORCABECERA = Celda.RowData.Row
                    Dim UcDat = New ucPersona(TipoAplicacionPersona.SOLO_DATOS_PERSONAL, PestañaAAbrir.DEFECTO)
                    Dim oVentana = CType(Window.GetWindow(Me), dxwInicio)
                    AbrirUcCL(UcDat, oVentana.grupodoc, Nothing, apLineas.dcfg, apLineas.dcn, 0, apLineas.dsc, apLineas.OtrosParametros, Trabajador.IDPERSONA, True)

            End Select
        End If

    End Sub
    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        apLineas = ApLin
    End Sub

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext

        'Al asignar el DataContext del libro, hay que asignar los que tengan origen en el.
        Dim Pool = bd.NOMINAS
        ' Only payrolls whose enumeration group is TIPONOM are listed, sorted by year newest
        ' first, then by month ascending, then by description.
        Dim TipoNomina = (From n In Pool Where n.ENUMERACIONES1.GRUPOSENUMERACIONES.GRUPO = "TIPONOM" Order By n.AÑO Descending, n.MES, n.ENUMERACIONES.DESCRIPCION).ToList
        cbNominaOrigen.ItemsSource = TipoNomina
        If idnomina.HasValue Then
            cbNominaOrigen.EditValue = idnomina
        End If

        cbTipoFichero.ItemsSource = EnumeracionesApp.Utilidades.ListadoTipoFicherosExportacion
        cbTipoPersona.ItemsSource = EnumeracionesApp.Utilidades.ListadoTipoPersonasExportar

    End Sub

    Public ReadOnly Property NombreTablaBase() As String Implements IApLineas.NombreTablaBase
        Get
            Return ""
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo
        'No existe esta opción.
    End Sub

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDNOMINAS"
    End Function

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        ' Each call opens a new connection on the first database of dcn and replaces bd.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.DETALLADO_DESARROLLO, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        'Permisos de la ventana.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apLineas.dsc.idUsuario)
    End Function

    Public Function ObtieneRejilla() As zendaVex.tsGridControl Implements IApLineas.ObtieneRejilla
        Return gcNominaTrabajadorCabecera
    End Function

    Public ReadOnly Property Titulo() As String Implements IApLineas.Titulo
        Get
            Return "Exportar fichero"
        End Get
    End Property
End Class
