' Builds the pay-transparency report for one payroll run (NOMINAS). For each person with a
' TIPPER.ALTOCARGO header, it sums that person's payroll lines per general concept and takes
' deductions and net pay from their first header. It then adds, with no amounts, every other
' person of the current legislature still active at the run's start. All amounts are held as "N2"
' strings in DetalleTransparencia and later parsed back with Decimal.Parse or Double.Parse, so the
' whole method relies on one current culture. When the chosen template's code contains TRAWEB,
' each person is rendered alone to RTF and uploaded over SFTP into a year/month folder that is
' emptied first; otherwise the list goes to MuestraTransparencia for display.
Imports System.IO
Imports bdParlamento
Imports DevExpress.Pdf
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraRichEdit
Imports Microsoft.VisualBasic.FileIO
Imports Oracle.ManagedDataAccess.Client
Imports Renci.SshNet

Partial Public Class Informes
    ''' <summary>Transparencia's on-screen branch, kept apart so that Transparencia names no WPF type and runs where WPF cannot load (tests).</summary>
    Private Shared Sub MuestraTransparencia(bd As parlamentoEntities, idPlantilla As Integer, Transparencia As List(Of ResumenTransparencia), GrupoDocumentos As Object, dc As Object)
        ' Reached only from Transparencia when the chosen template's code does not contain
        ' "TRAWEB", with the single-summary list already complete.
        Comun.MuestraImpresos(bd, idPlantilla, Transparencia, GrupoDocumentos, dc, "", Nothing, True)
    End Sub

    ''' <summary>
    ''' Expects PLANTILLAS rows coded TRAWEB and TRAWEBSE, the named CONCEPTOSGENERALES rows and the
    ''' LEGACT.NUM enumeration; a missing one makes First throw, and the catch at the end rewraps
    ''' it.
    ''' </summary>
    Public Shared Sub Transparencia(ByVal bd As parlamentoEntities, ByVal n As NOMINAS, ByVal idPlantilla As Integer, ByVal GrupoDocumentos As Object, ByVal dc As Object, ByVal fecha As Date, ByVal Directorio As String)
        Try
            Dim Transparencia As New List(Of ResumenTransparencia)
            Dim Detalle As New DetalleTransparencia
            Dim Resumen As ResumenTransparencia = New ResumenTransparencia
            ' The TRAWEB id is given to people with at least one extra-pay concept; the TRAWEBSE
            ' id is the default set on every person in the grouped loop.
            Dim idPlantillaTrawebSecreto As Integer = bd.PLANTILLAS.First(Function(x) x.CODIGO = "TRAWEB").IDPLANTILLA
            Dim idPlantillaTrawebSE As Integer = bd.PLANTILLAS.First(Function(x) x.CODIGO = "TRAWEBSE").IDPLANTILLA
            ' Proceeds when any header is flagged as a deputy liquidation or the run's description
            ' contains INCIDENCIA; otherwise only a message is shown.
            If n.NOMINATRABAJADORCABECERA.Where(Function(x) x.ESLIQUIDACIONDIPUTADO).Count > 0 OrElse n.DESCRIPCION.Contains("INCIDENCIA") Then

                Resumen.Descripcion = n.DESCRIPCION
                ' Several headers of the same person collapse into one group, so each person
                ' yields exactly one detail row, visited in ascending IDPERSONA order.
                Dim DiputadosAC As IEnumerable(Of IGrouping(Of Integer, NOMINATRABAJADORCABECERA)) = n.NOMINATRABAJADORCABECERA.Where(Function(x) x.TIPOPERSONA.CODIGO = "TIPPER.ALTOCARGO").OrderBy(Function(l) l.IDPERSONA).GroupBy(Function(L) L.IDPERSONA)
                For Each p As IGrouping(Of Integer, NOMINATRABAJADORCABECERA) In DiputadosAC.OrderBy(Function(pi) pi.Key)

                    Detalle = New DetalleTransparencia
                    Dim Persona As PERSONAS = bd.PERSONAS.First(Function(x) x.IDPERSONA = p.Key)
                    Detalle.Nombre = Persona.APELLIDOSNOMBRE
                    ' Default template; the SUELDO EXTRA, OTROS.COMPLEMENTOS.EXTRA, TAE and
                    ' QUINQUENIOSEXTRA blocks below overwrite it with the TRAWEB id when any of
                    ' those lines exist.
                    Detalle.IdPlantilla = idPlantillaTrawebSE
                    ' RetribucionesBasicas TRAWEB
                    If n.NOMINATRABAJADORCABECERA.Any(Function(x) x.IDPERSONA = p.Key) Then
                        ' Takes every header of this person in the run, not only the
                        ' TIPPER.ALTOCARGO ones, so the concept sums below span all of them.
                        Dim Diputado As IEnumerable(Of NOMINATRABAJADORCABECERA) = n.NOMINATRABAJADORCABECERA.Where(Function(x) x.IDPERSONA = p.Key)
                        Dim idconceptoSueldo As Decimal
                        ' Each block below follows the same pattern: look up the concept id by its
                        ' trimmed NOMBRE (once per person), and set the field only if at least one
                        ' line carries it, leaving the field unset otherwise.
                        idconceptoSueldo = bd.CONCEPTOSGENERALES.First(Function(x) x.NOMBRE.Trim = "SUELDO").IDCONCEPTOSGENERALES
                        If Diputado.SelectMany(Function(x) x.NOMINATRABAJADORLINEA).Where(Function(x) x.IDCONCEPTOGENERAL = idconceptoSueldo).Count > 0 Then
                            ' Sums TOTALRETRIBUCIONES across the lines of all headers, e.g. SUELDO
                            ' lines of 2000 and 150 on two headers give 2150 formatted with two
                            ' decimals and group separators.
                            Detalle.RetribucionesBasicas = Diputado.SelectMany(Function(x) x.NOMINATRABAJADORLINEA).Where(Function(x) x.IDCONCEPTOGENERAL = idconceptoSueldo).Sum(Function(x) x.TOTALRETRIBUCIONES).ToString("N2")
                        End If

                        ' ExtraRetribucionesBasicas TRAWEBSE
                        Dim idconceptoSueldoExtra As Decimal
                        idconceptoSueldoExtra = bd.CONCEPTOSGENERALES.First(Function(x) x.NOMBRE.Trim = "SUELDO EXTRA").IDCONCEPTOSGENERALES
                        If Diputado.SelectMany(Function(x) x.NOMINATRABAJADORLINEA).Where(Function(x) x.IDCONCEPTOGENERAL = idconceptoSueldoExtra).Count > 0 Then
                            Detalle.ExtraRetribucionesBasicas = Diputado.SelectMany(Function(x) x.NOMINATRABAJADORLINEA).Where(Function(x) x.IDCONCEPTOGENERAL = idconceptoSueldoExtra).Sum(Function(x) x.TOTALRETRIBUCIONES).ToString("N2")
                            ' Any extra-pay line switches this person to the TRAWEB template.
                            Detalle.IdPlantilla = idPlantillaTrawebSecreto
                        End If

                        ' ComplementoMensual TRAWEB
                        Dim idconceptoComplementoMensual As Decimal
                        idconceptoComplementoMensual = bd.CONCEPTOSGENERALES.First(Function(x) x.NOMBRE.Trim = "OTROS.COMPLEMENTOS").IDCONCEPTOSGENERALES
                        If Diputado.SelectMany(Function(x) x.NOMINATRABAJADORLINEA).Where(Function(x) x.IDCONCEPTOGENERAL = idconceptoComplementoMensual).Count > 0 Then
                            Detalle.ComplementoMensual = Diputado.SelectMany(Function(x) x.NOMINATRABAJADORLINEA).Where(Function(x) x.IDCONCEPTOGENERAL = idconceptoComplementoMensual).Sum(Function(x) x.TOTALRETRIBUCIONES).ToString("N2")
                        End If

                        ' ExtraComplementoMensual TRAWEBSE
                        Dim idconceptoComplementoMensualExtra As Decimal
                        idconceptoComplementoMensualExtra = bd.CONCEPTOSGENERALES.First(Function(x) x.NOMBRE.Trim = "OTROS.COMPLEMENTOS.EXTRA").IDCONCEPTOSGENERALES
                        If Diputado.SelectMany(Function(x) x.NOMINATRABAJADORLINEA).Where(Function(x) x.IDCONCEPTOGENERAL = idconceptoComplementoMensualExtra).Count > 0 Then
                            Detalle.ExtraComplementoMensual = Diputado.SelectMany(Function(x) x.NOMINATRABAJADORLINEA).Where(Function(x) x.IDCONCEPTOGENERAL = idconceptoComplementoMensualExtra).Sum(Function(x) x.TOTALRETRIBUCIONES).ToString("N2")
                            Detalle.IdPlantilla = idPlantillaTrawebSecreto
                        End If

                        ' Trienios TRAWEB
                        Dim idconceptoTrienios As Decimal
                        idconceptoTrienios = bd.CONCEPTOSGENERALES.First(Function(x) x.NOMBRE.Trim = "TRIA").IDCONCEPTOSGENERALES
                        If Diputado.SelectMany(Function(x) x.NOMINATRABAJADORLINEA).Where(Function(x) x.IDCONCEPTOGENERAL = idconceptoTrienios).Count > 0 Then
                            Detalle.Trienios = Diputado.SelectMany(Function(x) x.NOMINATRABAJADORLINEA).Where(Function(x) x.IDCONCEPTOGENERAL = idconceptoTrienios).Sum(Function(x) x.TOTALRETRIBUCIONES).ToString("N2")
                        End If
                        ' Trienios TRAWEB SE
                        Dim idconceptoAtrTrienios As Decimal
                        idconceptoAtrTrienios = bd.CONCEPTOSGENERALES.First(Function(x) x.NOMBRE.Trim = "ATRTRI").IDCONCEPTOSGENERALES
                        If Diputado.SelectMany(Function(x) x.NOMINATRABAJADORLINEA).Where(Function(x) x.IDCONCEPTOGENERAL = idconceptoAtrTrienios).Count > 0 Then
                            ' ATRTRI is added into Trienios by parsing the already formatted TRIA
                            ' string back, e.g. TRIA 1234.50 plus ATRTRI 100 gives 1334.50; with
                            ' no TRIA line the start value is 0.
                            Detalle.Trienios = (If(String.IsNullOrEmpty(Detalle.Trienios), 0D, Decimal.Parse(Detalle.Trienios)) + Diputado.SelectMany(Function(x) x.NOMINATRABAJADORLINEA).Where(Function(x) x.IDCONCEPTOGENERAL = idconceptoAtrTrienios).Sum(Function(x) x.TOTALRETRIBUCIONES)).ToString("N2")
                        End If

                        ' ExtraTrienios TRAWEBSE
                        Dim idconceptotra As Decimal
                        idconceptotra = bd.CONCEPTOSGENERALES.First(Function(x) x.NOMBRE.Trim = "TAE").IDCONCEPTOSGENERALES
                        If Diputado.SelectMany(Function(x) x.NOMINATRABAJADORLINEA).Where(Function(x) x.IDCONCEPTOGENERAL = idconceptotra).Count > 0 Then
                            ' TAE lines go into ExtraTrienios, not into Trienios.
                            Detalle.ExtraTrienios = Diputado.SelectMany(Function(x) x.NOMINATRABAJADORLINEA).Where(Function(x) x.IDCONCEPTOGENERAL = idconceptotra).Sum(Function(x) x.TOTALRETRIBUCIONES).ToString("N2")
                            Detalle.IdPlantilla = idPlantillaTrawebSecreto
                        End If
                        ' Sexenios TRAWEB
                        Dim idconceptoSex As Decimal
                        idconceptoSex = bd.CONCEPTOSGENERALES.First(Function(x) x.NOMBRE.Trim = "SEXENIOS").IDCONCEPTOSGENERALES
                        If Diputado.SelectMany(Function(x) x.NOMINATRABAJADORLINEA).Where(Function(x) x.IDCONCEPTOGENERAL = idconceptoSex).Count > 0 Then
                            Detalle.Sexenios = Diputado.SelectMany(Function(x) x.NOMINATRABAJADORLINEA).Where(Function(x) x.IDCONCEPTOGENERAL = idconceptoSex).Sum(Function(x) x.TOTALRETRIBUCIONES).ToString("N2")
                        End If

                        ' Quinquenios TRAWEB
                        Dim idconceptoQuin As Decimal
                        idconceptoQuin = bd.CONCEPTOSGENERALES.First(Function(x) x.NOMBRE.Trim = "QUINQUENIOS").IDCONCEPTOSGENERALES
                        If Diputado.SelectMany(Function(x) x.NOMINATRABAJADORLINEA).Where(Function(x) x.IDCONCEPTOGENERAL = idconceptoQuin).Count > 0 Then
                            Detalle.Quinquenios = Diputado.SelectMany(Function(x) x.NOMINATRABAJADORLINEA).Where(Function(x) x.IDCONCEPTOGENERAL = idconceptoQuin).Sum(Function(x) x.TOTALRETRIBUCIONES).ToString("N2")
                        End If

                        ' ExtraQuinquenios TRAWEBSE
                        Dim idconceptoQuinExtra As Decimal
                        idconceptoQuinExtra = bd.CONCEPTOSGENERALES.First(Function(x) x.NOMBRE.Trim = "QUINQUENIOSEXTRA").IDCONCEPTOSGENERALES
                        If Diputado.SelectMany(Function(x) x.NOMINATRABAJADORLINEA).Where(Function(x) x.IDCONCEPTOGENERAL = idconceptoQuinExtra).Count > 0 Then
                            Detalle.ExtraQuinquenios = Diputado.SelectMany(Function(x) x.NOMINATRABAJADORLINEA).Where(Function(x) x.IDCONCEPTOGENERAL = idconceptoQuinExtra).Sum(Function(x) x.TOTALRETRIBUCIONES).ToString("N2")
                            Detalle.IdPlantilla = idPlantillaTrawebSecreto
                        End If
                        ' Gross pay and the social-security total come from the first header only,
                        ' in the run's collection order, unlike the concept sums that span all
                        ' headers.
                        Detalle.TotalIntegro = Diputado.First.TOTALDEVENGADO.ToString("N2")
                        Detalle.DedSegSocMutDerPas = Diputado.First.TOTALSEGURIDADSOCIAL.ToString("N2")
                        ' With MUTUA as social security the whole total goes to DedSegSoc,
                        ' otherwise to DedMutDerPas; when neither mutual fund is social security,
                        ' DedSegSoc stays unset.
                        If Diputado.First.MUTUA.DESCRIPCION = "SEGURIDAD SOCIAL" Then
                            Detalle.DedSegSoc = Diputado.First.TOTALSEGURIDADSOCIAL.ToString("N2")
                        End If
                        If Not Diputado.First.MUTUA.DESCRIPCION = "SEGURIDAD SOCIAL" Then
                            Detalle.DedMutDerPas = Diputado.First.TOTALSEGURIDADSOCIAL.ToString("N2")
                        End If
                        ' A second fund that is social security also puts the whole total in
                        ' DedSegSoc, so both fields can hold it until the split below.
                        If Diputado.First.IDMUTUA2 IsNot Nothing Then
                            If Diputado.First.MUTUA2.DESCRIPCION = "SEGURIDAD SOCIAL" Then
                                Detalle.DedSegSoc = Diputado.First.TOTALSEGURIDADSOCIAL.ToString("N2")
                            End If
                        End If
                        If Diputado.First.IDMUTUA2 IsNot Nothing Then
                            If (Diputado.First.MUTUA.DESCRIPCION = "SEGURIDAD SOCIAL") Xor (Diputado.First.MUTUA2.DESCRIPCION = "SEGURIDAD SOCIAL") Then
                                ' When exactly one of the two mutual funds is social security, only the
                                ' lines of the first header whose concept text contains
                                ' "MUTUALIDAD" or "DERECHOS" count as mutual deductions. Their sum
                                ' is taken out of DedSegSoc. For example, a total of 500,00 with
                                ' 120,00 of such lines gives DedSegSoc 380,00 and DedMutDerPas
                                ' 120,00.
                                Detalle.DedMutDerPas = CDec(Diputado.First.NOMINATRABAJADORLINEA.Where(Function(x) (x.DESCRIPCIONCONCEPTO.Contains("MUTUALIDAD")) Or (x.DESCRIPCIONCONCEPTO.Contains("DERECHOS"))).Sum(Function(x) x.IMPORTE)).ToString("N2")
                                ' DedSegSoc always has a value here, because under Xor exactly one
                                ' of the two assignments above has run.
                                Detalle.DedSegSoc = (Double.Parse(Detalle.DedSegSoc) - Double.Parse(Detalle.DedMutDerPas)).ToString("N2")
                            End If
                        End If
                        ' IRPF is taken from the first header, like the other totals.
                        Detalle.DedIrpf = Diputado.First.TOTALIRPF.ToString("N2")
                        ' Uses the full DedSegSocMutDerPas total, not the split fields, e.g. IRPF
                        ' 300.00 plus 500.00 gives 800.00.
                        Detalle.TotalDeduciones = (Double.Parse(Detalle.DedIrpf) + Double.Parse(Detalle.DedSegSocMutDerPas)).ToString("N2")
                        ' Continuing the example, a gross of 3000.00 gives a net of 2200.00.
                        Detalle.TotalNeto = (Double.Parse(Detalle.TotalIntegro) - Double.Parse(Detalle.TotalDeduciones)).ToString("N2")
                    End If
                    ' The person id is what the legislature pass and the upload loop match on.
                    Detalle.idPersona = p.Key
                    Resumen.Detalles.Add(Detalle)
                Next
                ' The current legislature is found through the numeric value stored under
                ' enumeration LEGACT.NUM.
                Dim NumeroLegislatura As Decimal = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "LEGACT.NUM").VALORNUMERICO1
                Dim Legislatura As LEGISLATURAS = bd.LEGISLATURAS.First(Function(x) x.NUMERO = NumeroLegislatura)
                ' Keeps members with no end date or one on or after the run's FECHAINICIO, i.e.
                ' still in office at some point of the period.
                For Each p As PERSONASLEGISLATURAS In bd.PERSONASLEGISLATURAS.Where(Function(x) x.IDLEGISLATURA = Legislatura.IDLEGISLATURA And (x.FECHAFIN Is Nothing Or x.FECHAFIN >= n.FECHAINICIO)).ToList
                    ' Persona aún no registrada
                    If Not Resumen.Detalles.Any(Function(y) y.idPersona = p.IDPERSONA) Then
                        ' Checking against the growing Detalles list also stops a person listed
                        ' twice in the legislature from being added twice.
                        Detalle = New DetalleTransparencia
                        ' Nombre
                        Detalle.Nombre = p.PERSONAS.APELLIDOSNOMBRE
                        Detalle.idPersona = p.PERSONAS.IDPERSONA
                        ' These filler rows carry no amounts and use the caller's template.
                        Detalle.IdPlantilla = idPlantilla
                        Resumen.Detalles.Add(Detalle)
                    End If
                Next
                Resumen.Fecha = fecha
                Transparencia.Add(Resumen)
                Dim Codigo As String = bd.PLANTILLAS.First(Function(x) x.IDPLANTILLA = idPlantilla).CODIGO
                ' Matches both TRAWEB and TRAWEBSE codes.
                If Codigo.Contains("TRAWEB") Then
                    Dim Plantilla As PLANTILLAS = bd.PLANTILLAS.First(Function(x) x.IDPLANTILLA = idPlantilla)
                    ' The lowered description is copied into every single-person summary below.
                    Resumen.Descripcion = Resumen.Descripcion.ToLower

                    ' Opens the waiting screen that SetState updates per person and the Finally
                    ' block closes.
                    Comun.MuestraEspera()

                    ' CONECTAR SERVIDOR SFTP
                    Dim sftpClient As SftpClient = Nothing
                    Try
                    ' The client is assigned inside the Try so the Finally can release it even if
                    ' Connect fails.
                    sftpClient = bdParlamento.Utilidades.ConectaServidorSftp(bd)
                    sftpClient.Connect()

                    ' BORRAR TODOS LOS DOC RELACIONADOS CON EL MES.
                    Dim MesPDF As String
                    ' The folder is the two-digit month with an "I" suffix for incidence runs,
                    ' e.g. month 3 gives "03" or "03I", keeping incidence files apart from the
                    ' ordinary month.
                    MesPDF = n.MES.ToString.PadLeft(2, "0")
                    If n.DESCRIPCION.Contains("INCIDENCIA") Then
                        MesPDF = MesPDF & "I"
                    End If
                    ' The month folder is emptied first, so people no longer in the report leave
                    ' no stale file behind.
                    If sftpClient.Exists("retribuciones_diputados/" & n.AÑO.ToString & "/" & MesPDF) Then
                        For Each doc As Sftp.SftpFile In sftpClient.ListDirectory("retribuciones_diputados/" & n.AÑO.ToString & "/" & MesPDF).ToList
                            ' ListDirectory returns the "." and ".." entries, which cannot be
                            ' deleted as files.
                            If doc.Name <> "." And doc.Name <> ".." Then
                                sftpClient.DeleteFile(doc.FullName)
                            End If
                        Next
                    End If

                    ' Iterates the only summary built above, covering grouped and filler persons
                    ' alike.
                    For Each d As DetalleTransparencia In Transparencia.First.Detalles.ToList
                        ' Details whose person has no PERSONAS row are skipped.
                        Dim Diputado As Boolean = bd.PERSONAS.Any(Function(x) x.IDPERSONA = d.idPersona)
                        If Diputado = True Then
                            ' Each person is rendered with the template stored on their detail,
                            ' which may be TRAWEB, TRAWEBSE or the caller's template.
                            Plantilla = bd.PLANTILLAS.First(Function(x) x.IDPLANTILLA = d.IdPlantilla)
                            Dim DiputadoSolo As PERSONAS = bd.PERSONAS.First(Function(x) x.IDPERSONA = d.idPersona)
                            DevExpress.Xpf.Core.DXSplashScreen.SetState("Generando PDF tranparencia. " & DiputadoSolo.APELLIDOSNOMBRE)
                            ' A one-detail summary makes the report render only this person.
                            Dim TransparenciaSolo As New List(Of ResumenTransparencia)
                            Dim ResumenSolo As New ResumenTransparencia
                            ResumenSolo.Detalles.Add(d)
                            TransparenciaSolo.Add(ResumenSolo)
                            ResumenSolo.Fecha = Transparencia.First.Fecha
                            ResumenSolo.Descripcion = Transparencia.First.Descripcion
                            Dim Report As New XtraReport
                            ' The report layout is stored as bytes in the template's file record
                            ' and is read as UTF-8 text before loading.
                            Dim s As String = System.Text.Encoding.UTF8.GetString(Plantilla.FICHEROS.FICHERO)
                            Using sw = New StreamWriter(New MemoryStream())
                                sw.Write(s)
                                sw.Flush()
                                Report = XtraReport.FromStream(sw.BaseStream, True)
                            End Using

                            Report.DataSource = TransparenciaSolo
                            Dim file As New MemoryStream
                            ' The export leaves the stream positioned at its end.
                            Report.ExportToRtf(file)

                            ' The file name is built from surname, name and NIF.
                            Dim Nombre As String = DiputadoSolo.APELLIDOS & "_" & DiputadoSolo.NOMBRE & "_" & DiputadoSolo.NIF & ".rtf"
                            ' Each level is created separately, since an SFTP directory is created
                            ' one level at a time.
                            If Not sftpClient.Exists("retribuciones_diputados/") Then
                                sftpClient.CreateDirectory("retribuciones_diputados/")
                            End If
                            If Not sftpClient.Exists("retribuciones_diputados/" & n.AÑO.ToString) Then
                                sftpClient.CreateDirectory("retribuciones_diputados/" & n.AÑO.ToString)
                            End If
                            If Not sftpClient.Exists("retribuciones_diputados/" & n.AÑO.ToString & "/" & MesPDF) Then
                                sftpClient.CreateDirectory("retribuciones_diputados/" & n.AÑO.ToString & "/" & MesPDF)
                            End If
                            ' Rewinding is required; without it the upload would read from the end
                            ' and send an empty file.
                            file.Seek(0, SeekOrigin.Begin)
                            sftpClient.UploadFile(file, "retribuciones_diputados/" & n.AÑO.ToString & "/" & MesPDF & "/" & Nombre)
                        End If
                    Next
                    Finally
                        ' Runs on success and on failure, so the connection is not left open.
                        If sftpClient IsNot Nothing Then
                            If sftpClient.IsConnected Then
                                sftpClient.Disconnect()
                            End If
                            sftpClient.Dispose()
                        End If
                        ' Closes the waiting screen even when an upload throws.
                        If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                            DevExpress.Xpf.Core.DXSplashScreen.Close()
                        End If
                    End Try
                Else
                    MuestraTransparencia(bd, idPlantilla, Transparencia, GrupoDocumentos, dc)
                End If
            Else
                ' Opens a waiting screen when none is active, so the unconditional Close after the
                ' message has one to close.
                If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                    Comun.MuestraEspera()
                End If
                DevExpress.Xpf.Core.DXMessageBox.Show("No existe Liquidaciones Calculadas")
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
        Catch ex As Exception
            ' Rethrows with the same message and the original as InnerException, but as a plain
            ' Exception type.
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

End Class
