Imports System.Data.Objects
Imports System.Linq
Imports System.Linq.Expressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.LayoutControl
Imports bdParlamento
Imports norbeno.Datos
Imports zendaVex
Imports Microsoft.Win32
Imports System.IO

Public Class ucIncidenciaDesdeFichero
    Implements IApLineas
    Friend idnomina As Integer?
    Private bd As parlamentoEntities
    Private WithEvents ApLineas As zendaVex.ApLineas

    ''' <summary>
    ''' Hides the standard list buttons, leaving the file import as the only action.
    ''' </summary>
    Private Sub apLineas_Cargado() Handles ApLineas.Cargado
        Me.ApLineas.ContenedorL.btImprimirPlantilla.IsVisible = False
        Me.ApLineas.ContenedorL.btAcciones.IsVisible = False
        Me.ApLineas.ContenedorL.btActualizar.IsVisible = False
        Me.ApLineas.ContenedorL.btEliminar.IsVisible = False
        Me.ApLineas.ContenedorL.btInvertir.IsVisible = False
        Me.ApLineas.ContenedorL.btNuevo.IsVisible = False
        Me.ApLineas.ContenedorL.btSeleccionar.IsVisible = False
        Dim redondear As New BarButtonItem With {.Name = "btIncorporacionIncidenciaDesdeFichero", .Glyph = New BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v23.2;component/GrayScaleImages/Arrows/Next_16x16.png")),
            .Hint = "Incorporar Incidencia Desde Fichero", .IsEnabled = True}
        Me.ApLineas.ContenedorL.BarraBotones.Items.Add(redondear)
        ' The link finds its button through BarItemName, so it must match the button's Name.
        Dim ilgenerar As New BarButtonItemLink With {.Name = "ilGenerar", .BarItemName = redondear.Name}
        Me.ApLineas.ContenedorL.BarraBotones.Bars(0).ItemLinks.Add(ilgenerar)
        AddHandler redondear.ItemClick, AddressOf IncorporarIncidenciaDesdeFichero_ItemClick
    End Sub

    Private Sub IncorporarIncidenciaDesdeFichero_ItemClick(sender As Object, e As ItemClickEventArgs)
        Try
            If cbNominaDestino.EditValue Is Nothing Then
                Throw New Exception("La nómina de destino es obligatoria")
            End If
            Dim openFileDlg = New OpenFileDialog()
            Dim result = openFileDlg.ShowDialog()
            If result = True Then
                Dim reader As TextReader = File.OpenText(openFileDlg.FileName)
                Dim linea As String = ""
                Dim linea2 As String = ""
                Dim ion As Integer = Integer.Parse(cbNominaDestino.EditValue)
                ' Year and month of each entry are copied from this payroll.
                Dim nom As NOMINAS = (From x In bd.NOMINAS Where x.IDNOMINAS = ion).First
                Dim incidenciasI As New List(Of INCIDENCIAS)
                ' Only the payroll is checked up front; the concept must also be picked, or the
                ' lookup below fails.
                Dim ioo As Integer = cbConceptos.EditValue
                Dim ceg As CONCEPTOSGENERALES = bd.CONCEPTOSGENERALES.First(Function(x) x.IDCONCEPTOSGENERALES = ioo)
                While linea2 IsNot Nothing
                    linea2 = reader.ReadLine()
                    If linea2 IsNot Nothing Then
                        Dim campos As String() = linea2.Split(";")
                        Dim iop As String = campos(0)
                        ' The staff ID is compared with both sides trimmed. If several people
                        ' share it, First takes one of them.
                        If bd.PERSONAS.Any(Function(x) x.NIF.Trim = iop.Trim) Then
                            Dim per As PERSONAS = (From x In bd.PERSONAS Where x.NIF.Trim = iop.Trim).First
                            Dim i As New INCIDENCIAS
                            i.IDNOMINA = ion
                            i.IRPFFICHA = True
                            i.AÑONOMINA = nom.AÑO
                            i.MESNOMINA = nom.MES
                            i.IDCONCEPTONOMINA = cbConceptos.EditValue
                            ' Every line needs at least three fields; a shorter line throws and
                            ' stops the import. Quantity and amount are converted from text by the
                            ' current culture's rules.
                            i.CANTIDAD = campos(1)
                            i.IMPORTE = campos(2)
                            If texto.EditValue IsNot Nothing Then
                                i.TEXTO = texto.EditValue
                            End If
                            If ceNominaNormal.EditValue IsNot Nothing Then
                                i.NOMINANORMAL = ceNominaNormal.EditValue
                            End If
                            If ceNominaSeguriadSocial.EditValue IsNot Nothing Then
                                i.NOMINASEGURIDADSOCIAL = ceNominaSeguriadSocial.EditValue
                            End If
                            If ceCotizaSeguridadSocial.EditValue IsNot Nothing Then
                                i.COTIZASEGURIDADSOCIAL = ceCotizaSeguridadSocial.EditValue
                            End If
                            If ceSustituyeConcepto.EditValue IsNot Nothing Then
                                i.SUSTITUYECONCEPTO = ceSustituyeConcepto.EditValue
                            End If
                            ' IRPFFICHA starts True and only follows the check box when the
                            ' concept has COTIZAIRPF set; for other concepts it stays True.
                            If ceg.COTIZAIRPF = True Then
                                If ceIRPFFicha.EditValue = True Then
                                    i.IRPFFICHA = True
                                Else
                                    i.IRPFFICHA = False
                                End If
                            End If
                            ' The optional file columns are applied after the form values, so a
                            ' non-empty text in column 4 replaces the form text for that line
                            ' only.
                            If campos.Length > 3 Then
                                If campos(3) <> "" Then
                                    i.TEXTO = campos(3)
                                End If
                            End If
                            If campos.Length > 4 Then
                                If campos(4) <> "" Then
                                    ' Only the exact upper-case "SI" or "NO" change the flag; any
                                    ' other value keeps what the form check box set.
                                    If campos(4) = "SI" Then
                                        i.NOMINANORMAL = True
                                    End If
                                    If campos(4) = "NO" Then
                                        i.NOMINANORMAL = False
                                    End If
                                End If
                            End If
                            If campos.Length > 5 Then
                                If campos(5) <> "" Then
                                    If campos(5) = "SI" Then
                                        i.NOMINASEGURIDADSOCIAL = True
                                    End If
                                    If campos(5) = "NO" Then
                                        i.NOMINASEGURIDADSOCIAL = False
                                    End If
                                End If
                            End If
                            ' Lines whose quantity or amount is zero are dropped silently, with no
                            ' message: "12345678A;0;50" gives 0 × 50 = 0 and adds nothing.
                            If i.CANTIDAD * i.IMPORTE <> 0 Then
                                per.INCIDENCIAS.Add(i)
                                incidenciasI.Add(i)
                            End If
                        Else
                            ' An unknown ID only shows a message; the remaining lines are still
                            ' processed.
                            MessageBox.Show("PERSONA NO ENCONTRADA EN LA BD: " & iop)
                        End If
                    End If
                End While
                ' The grid lists only the entries that passed the non-zero check.
                gcIncidencias.ItemsSource = incidenciasI
                reader.Close()
                ' Nothing is written until the whole file has been read, so an error on any line
                ' saves none of the lines.
                bd.SaveChanges()
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    Private Sub apCL_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles ApLineas.EjecutarAccion
    End Sub

    Public Sub EstableceApLin(ApLin As zendaVex.ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        ' Only payrolls whose type belongs to the "TIPONOM" group are offered, newest first.
        Dim nominasLista = (From n In bd.NOMINAS Where n.ENUMERACIONES1.GRUPOSENUMERACIONES.GRUPO = "TIPONOM" Order By n.AÑO Descending, n.MES Descending, n.ENUMERACIONES.DESCRIPCION).ToList
        cbNominaDestino.ItemsSource = nominasLista
        If idnomina IsNot Nothing Then
            ' Preselects the payroll the caller put in idnomina before this runs.
            cbNominaDestino.EditValue = idnomina
        End If
        Dim conceptos = (From conceptosgenerales In bd.CONCEPTOSGENERALES Order By conceptosgenerales.DESCRIPCION).ToList
        cbConceptos.ItemsSource = conceptos
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "INCIDENCIAS"
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo
    End Sub

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDNOMINAS"
    End Function

    Public Function ObtieneContexto(dcn As DatosConexionCliente) As ObjectContext Implements IApLineas.ObtieneContexto
        ' bd is assigned only here, and the other members use it, so this must run before them.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Errores, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Me.ApLineas.dsc.idUsuario)
    End Function

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gcIncidencias
    End Function

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Incorporar incidencia desde fichero"
        End Get
    End Property
End Class
