' Adds a send action to the ApCabLin host that reads a spreadsheet of fund applicants and turns it
' into letters and queued e-mails. The host first calls EstableceApCabLin and ObtieneContexto,
' which store the host and the database context that every later step reuses. The Cargado event
' then replaces the standard toolbar buttons with a single send button. Clicking it opens a file
' picker and either hands the loaded workbook to EnvioFondoSocial.EnviaCartasFondoSocial or, when
' cbEnvioAdEx is checked, walks the first worksheet row by row, storing a merged PDF in FICHEROS
' and adding a matching CORREOS row for each filled row.
Imports System.Windows.Media.Imaging
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Editors
Imports GestionParlamento.CombinacionCorrespondencia
Imports GestionParlamento.RenderizadorComentarios
Imports Microsoft.Win32
Imports norbeno.LogicaNegocio
Imports zendaVex

Public Class ucEnvioFondoProvisional
    Implements IApCabLin

    ''' <summary>
    ''' Set only by ObtieneContexto, so permissions and the send handler both depend on the host
    ''' calling it before either runs.
    ''' </summary>
    Dim bd As bdParlamento.parlamentoEntities
    ''' <summary>
    ''' Declared WithEvents so apCL_Cargado is wired to the host's Cargado event as soon as
    ''' EstableceApCabLin assigns it.
    ''' </summary>
    Private WithEvents apCL As ApCabLin

    Friend _idNomina As Integer
    Dim ObtieneDataContextEstablecido As Boolean

    Friend _NominaLiquidacion As String


    Dim comparacion As ComparadorNomina

    Public ReadOnly Property Titulo As String Implements zendaVex.IApCabLin.Titulo
        Get
            Return "Envío fondo provisional"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements zendaVex.IApCabLin.CampoIndice
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements zendaVex.IApCabLin.NombreTablaBase
        Get
            Return ""
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements zendaVex.IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements zendaVex.IApCabLin.ObtieneContexto
        ' Opens the first database of the client connection with query-level logging and keeps
        ' that same context in bd for later use.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.Consultas, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As zendaVex.Permisos Implements zendaVex.IApCabLin.ObtienePermisos
        ' Needs both bd and apCL already set, since it reads the current user's id from the host.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements zendaVex.IApCabLin.ObtieneTituloPestaña
        Return ""
    End Function

    ''' <summary>
    ''' The screen has no records to save, delete or create, so those buttons and the status item
    ''' are hidden and only the send button is added.
    ''' </summary>
    Private Sub apCL_Cargado() Handles apCL.Cargado
        apCL.ContenedorCL.btGuardar.IsVisible = False
        apCL.ContenedorCL.btEliminar.IsVisible = False
        apCL.ContenedorCL.btNuevo.IsVisible = False
        apCL.ContenedorCL.siEstado.IsVisible = False

        Dim btEnvioFondoProvisional As New BarButtonItem

        btEnvioFondoProvisional.Name = "btEnvioFondoProvisional"
        btEnvioFondoProvisional.Glyph = New BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v23.2;component/GrayScaleImages/Arrows/Next_16x16.png"))
        btEnvioFondoProvisional.Hint = "Envio Fondo Provisional"
        btEnvioFondoProvisional.IsEnabled = True
        ' The item must be in the bar manager's Items before a link can refer to it.
        apCL.ContenedorCL.BarraBotones.Items.Add(btEnvioFondoProvisional)

        Dim ilEnvioFondoProvisional As New BarButtonItemLink
        ilEnvioFondoProvisional.Name = "ilEnvioFondoProvisional"
        ' The link finds its item by name, so this must match the button's Name exactly.
        ilEnvioFondoProvisional.BarItemName = btEnvioFondoProvisional.Name
        apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Add(ilEnvioFondoProvisional)

        AddHandler btEnvioFondoProvisional.ItemClick, AddressOf EnvioFondoProvisional_ItemClick
    End Sub
    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements zendaVex.IApCabLin.EstableceOrigenDatosAuxiliares

    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements zendaVex.IApCabLin.ObtieneDataContext


    End Function

    Private Sub EnvioFondoProvisional_ItemClick(sender As Object, e As ItemClickEventArgs)

        ' Unchecked sends the loaded workbook and the form's date and send-mode values to
        ' EnvioFondoSocial; checked runs the row-by-row processing below.
        If cbEnvioAdEx.EditValue = False Then
            Dim dlg As New Microsoft.Win32.OpenFileDialog


            Dim result = dlg.ShowDialog()
            ' ShowDialog returns a nullable Boolean, so a cancelled or closed dialog skips all
            ' work.
            If result = True Then
                Dim diccionario As System.IO.TextReader = System.IO.File.OpenText(dlg.FileName)
                diccionario.Close()
                Dim casa As String = ""
                Dim key As String = ""
                Dim fileData As Byte() = System.IO.File.ReadAllBytes(dlg.FileName)

                Dim workbook As DevExpress.Spreadsheet.Workbook = New DevExpress.Spreadsheet.Workbook()

                ' The bytes are always parsed as xlsx, whatever the chosen file's extension.
                workbook.LoadDocument(fileData, DevExpress.Spreadsheet.DocumentFormat.Xlsx)


                EnvioFondoSocial.EnviaCartasFondoSocial(bd, workbook, txtDiaInicio.EditText, txtDiaFin.EditText, txtDiaEscrito.EditText, cbEnvioReal.EditValue, cbEnvioDefi.EditValue)

            End If
        Else

            Dim dlg As New Microsoft.Win32.OpenFileDialog


            Dim result = dlg.ShowDialog()
            If result = True Then
                Dim diccionario As System.IO.TextReader = System.IO.File.OpenText(dlg.FileName)
                diccionario.Close()
                Dim casa As String = ""
                Dim key As String = ""
                Dim fileData As Byte() = System.IO.File.ReadAllBytes(dlg.FileName)

                Dim workbook As DevExpress.Spreadsheet.Workbook = New DevExpress.Spreadsheet.Workbook()

                workbook.LoadDocument(fileData, DevExpress.Spreadsheet.DocumentFormat.Xlsx)


                ' First throws if no matching row exists, so all three lookups must succeed before
                ' any row is processed. They run once, outside the loop.
                Dim CORFONDEFECTO As String = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CORFON.DEFECTO").DESCRIPCION

                Dim fondoprovisional = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPFIC.FONDOPRO").IDENUMERACION
                Dim IDCta = bd.CUENTASCORREO.First(Function(x) x.CODIGO = "COMISION").IDCUENTA


                ' Row 1 is treated as a header. Example: a used range of 10 rows gives i from 2 to
                ' 13, and rows whose column A is blank are skipped.
                For i = 2 To workbook.Worksheets(0).GetUsedRange().RowCount + 3

                    If workbook.Worksheets(0).Cells("A" & i.ToString.Trim).Value.ToString.Trim = "" Then

                    Else

                        ' A fresh one-item list per row means each merged PDF holds the letter for
                        ' a single applicant.
                        Dim listadoCertificados As New List(Of CombinacionCorrespondenciaCartaFondoSocialAdEx)
                        Dim ti = New System.Globalization.CultureInfo("es-ES", False).TextInfo


                        Dim itemCarta = New CombinacionCorrespondenciaCartaFondoSocialAdEx

                        listadoCertificados.Add(itemCarta)
                        itemCarta.Tratamiento_corto = workbook.Worksheets(0).Cells("A" & i.ToString.Trim).Value.ToString
                        itemCarta.DNI = workbook.Worksheets(0).Cells("B" & i.ToString.Trim).Value.ToString
                        itemCarta.NOMBRE_APELLIDOS = workbook.Worksheets(0).Cells("C" & i.ToString.Trim).Value.ToString
                        itemCarta.Ayuda_General = workbook.Worksheets(0).Cells("E" & i.ToString.Trim).Value.ToString
                        itemCarta.Ayuda_Descendientes = workbook.Worksheets(0).Cells("F" & i.ToString.Trim).Value.ToString
                        itemCarta.Ayuda_Discapacitados = workbook.Worksheets(0).Cells("G" & i.ToString.Trim).Value.ToString
                        itemCarta.Ayuda_Excepcional = workbook.Worksheets(0).Cells("H" & i.ToString.Trim).Value.ToString
                        itemCarta.Ayuda_personal_con_discapacidad = workbook.Worksheets(0).Cells("i" & i.ToString.Trim).Value.ToString
                        itemCarta.Admitido_general = workbook.Worksheets(0).Cells("K" & i.ToString.Trim).Value.ToString
                        itemCarta.texto_exclusion_general = workbook.Worksheets(0).Cells("L" & i.ToString.Trim).Value.ToString
                        itemCarta.Admitido_descendientes = workbook.Worksheets(0).Cells("M" & i.ToString.Trim).Value.ToString
                        itemCarta.texto_exclusion_descendientes = workbook.Worksheets(0).Cells("N" & i.ToString.Trim).Value.ToString
                        itemCarta.Admitidos_discapacitados = workbook.Worksheets(0).Cells("O" & i.ToString.Trim).Value.ToString
                        itemCarta.texto_exclusion_discapacitados = workbook.Worksheets(0).Cells("P" & i.ToString.Trim).Value.ToString
                        itemCarta.admitido_excepcional = workbook.Worksheets(0).Cells("Q" & i.ToString.Trim).Value.ToString
                        itemCarta.texto_exclusion_excepcional = workbook.Worksheets(0).Cells("R" & i.ToString.Trim).Value.ToString
                        itemCarta.admitido_personal_con_discapacidad = workbook.Worksheets(0).Cells("S" & i.ToString.Trim).Value.ToString
                        itemCarta.texto_exclusión_personal_con_discapacida = workbook.Worksheets(0).Cells("T" & i.ToString.Trim).Value.ToString
                        itemCarta.DiaInicio = workbook.Worksheets(0).Cells("U" & i.ToString.Trim).Value.ToString
                        itemCarta.DiaFin = workbook.Worksheets(0).Cells("V" & i.ToString.Trim).Value.ToString
                        itemCarta.DiaEscrito = workbook.Worksheets(0).Cells("W" & i.ToString.Trim).Value.ToString
                        Dim email As String = workbook.Worksheets(0).Cells("X" & i.ToString.Trim).Value.ToString
                        ' With cbEnvioReal unchecked, the mail goes to the column Y address
                        ' instead of column X.
                        If cbEnvioReal.EditValue = False Then email = workbook.Worksheets(0).Cells("Y" & i.ToString.Trim).Value.ToString

                        Dim Plantilla = bd.PLANTILLAS.Where(Function(x) x.CODIGO = "CARFONREPR").First


                        Dim fusion(7) As Byte
                        ' The returned PDF bytes replace the array declared on the line above.
                        fusion = CombinacionCorrespondencia.Utilidades.FusionaPlantillaENPDF(Plantilla.FICHEROS.FICHERO, listadoCertificados)

                        ' The mail template is stored as UTF-8 bytes. Its $CUERPO$ placeholder is
                        ' replaced below with the fixed message text.
                        Dim computedHtml = System.Text.Encoding.UTF8.GetString(bd.PLANTILLAS.Where(Function(x) x.CODIGO = "CUNOMI").First.FICHEROS.FICHERO)
                        Dim Fichero As New bdParlamento.FICHEROS()
                        Fichero.FICHERO = fusion
                        Fichero.IDTIPO = fondoprovisional
                        Fichero.NOMBREFICHERO = "Relación provisional de admitido_excluido.pdf"
                        Fichero.DESCRIPCION = "CARTA RELACIÓN PROVISIONAL DE ADMITIDO/EXCLUIDO EN CADA MODALIDAD"

                        ' The applicant's name is stored on the file row so each generated PDF can
                        ' be told apart.
                        Fichero.OBSERVACIONES = itemCarta.NOMBRE_APELLIDOS
                        bd.FICHEROS.AddObject(Fichero)
                        ' Saving here inserts the file so its generated IDFICHERO is available to
                        ' the mail row that points to it.
                        bd.SaveChanges()

                        Dim nuevocorreoENVIOINDIVIDUAL As New bdParlamento.CORREOS
                        With nuevocorreoENVIOINDIVIDUAL

                            .ASUNTO = "Relación provisional de ADMITIDO/EXCLUIDO en cada modalidad de ayuda solicitada (Fondo de Acción Social 2025)"
                            .CUERPO = computedHtml.Replace("$CUERPO$", "Adjunto remitimos relación provisional de ADMITIDO/EXCLUIDO en cada modalidad de ayuda solicitada (Fondo de Acción Social 2025)")

                            .RUTAFICHEROADJUNTO = ""
                            .DESTINATARIO = email
                            .REMITENTE = "comisionfondosocial@camara.example"

                            .CODIGOAPLICACION = "CORREOSFONDOSOCIAL"
                            ' Links the mail to the PDF just saved instead of a path, which is why
                            ' RUTAFICHEROADJUNTO is left empty.
                            .IDFICHEROADJUNTO = Fichero.IDFICHERO

                            .IDCUENTA = IDCta
                            ' Now is local machine time.
                            .FECHACREACION = Now

                        End With
                        ' Mails are only added to the context here and are persisted together by
                        ' the final SaveChanges. If a later row throws, files saved for earlier
                        ' rows stay in the database while their pending mails are not written.
                        bd.CORREOS.AddObject(nuevocorreoENVIOINDIVIDUAL)


                    End If
                Next


                bd.SaveChanges()

            End If

        End If

    End Sub

End Class
