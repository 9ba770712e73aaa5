' Merges data into stored OpenXml templates with the DevExpress RichEditControl mail merge, then
' prints the result or turns it into a PDF file or PDF bytes. It also builds the record lists used
' as merge data sources. The database overloads load a template row by code or id, reject an empty
' file and pass its bytes to private overloads. Those call FusionaPlantillaConDatos, rewind the
' returned stream, reload it into a new RichEditControl and print or export it. The wait splash
' screen is the shared state: the merge opens it if needed and closes it in its Finally block, so
' the print and PDF steps reopen it for their own stage. The ObtieneCC functions query the entity
' context and return lists of formatted strings for certificates, bank letters and the Modelo 111
' totals.
Imports System.IO
Imports bdParlamento
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.API.Native
Imports System.Globalization
Imports norbeno.Extensiones

Namespace CombinacionCorrespondencia

Public Class Utilidades
    ''' <summary>
    ''' Returns the merged document as an OpenXml MemoryStream. Its position is left at the end
    ''' after writing, which is why every caller seeks back to 0 before reloading it. Plantilla must
    ''' hold OpenXml bytes, and Datos is any object the mail merge accepts as a data source.
    ''' </summary>
    Friend Shared Function FusionaPlantillaConDatos(ByVal Plantilla() As Byte, Datos As Object) As MemoryStream
        Try
            ' The splash is opened only when none is showing, so a splash the caller already
            ' opened is reused instead of being opened twice.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive = False Then Comun.MuestraEspera()
            DevExpress.Xpf.Core.DXSplashScreen.SetState("Fusionando datos ...")

            'Descomprimimos/preparamos el paquete de modelos con el fichero que corresponda.
            Using re As New RichEditControl()
            re.LoadDocument(New MemoryStream(Plantilla), DocumentFormat.OpenXml)
            Dim mfd As MailMergeOptions = re.CreateMailMergeOptions()
            mfd.DataSource = Datos
            ' NewSection gives each data record its own section, so N records yield one document
            ' holding N merged copies of the template.
            mfd.MergeMode = MergeMode.NewSection
            Dim ReDocument As New MemoryStream
            re.MailMerge(mfd, ReDocument, DocumentFormat.OpenXml)
            Return ReDocument
            End Using


        Catch ex As Exception
            ' Rethrows with the same message and keeps the original as InnerException, so callers
            ' only see the plain Exception type.
            Throw New Exception(ex.Message, ex)
        Finally
            ' This also runs on success, so no splash is showing when the function returns.
            ' Callers that want a splash during printing or export must reopen it.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive = True Then DevExpress.Xpf.Core.DXSplashScreen.Close()
        End Try
    End Function

    ''' <summary>
    ''' Looks up the template by CODIGO. First throws if no row matches, and because this overload
    ''' has no handler, lookup errors reach the caller unwrapped.
    ''' </summary>
    Friend Shared Sub ImprimePlantillaFusionada(ByVal bd As parlamentoEntities, ByVal Plantilla As String, Datos As Object, ImpresoraPredeterminada As Boolean)


        ' OverwriteChanges makes the query replace any cached PLANTILLAS entity in this context
        ' with the database values, so a template saved elsewhere is used in its current form.
        bd.PLANTILLAS.MergeOption = System.Data.Entity.Core.Objects.MergeOption.OverwriteChanges
        Dim plt As PLANTILLAS = (From x In bd.PLANTILLAS Where x.CODIGO = Plantilla).First

        ' An unlinked, null or zero-byte file is rejected before any merge or splash work starts.
        ' OrElse short-circuits, so FICHEROS is not read when IDFICHERO is Nothing.
        If plt.IDFICHERO Is Nothing OrElse plt.FICHEROS.FICHERO Is Nothing OrElse plt.FICHEROS.FICHERO.Length = 0 Then
            Throw New Exception("Error. La plantilla " + plt.DESCRIPCION + " está vacía. Modifíquela e inténtelo de nuevo.")
        End If
        ImprimePlantillaFusionada(plt.FICHEROS.FICHERO, Datos, ImpresoraPredeterminada)

    End Sub

    ''' <summary>
    ''' Uses the same lookup and emptiness check as the print overloads, but by IDPLANTILLA, and
    ''' writes the merged result to the PDF path FicheroPDFDestino.
    ''' </summary>
    Friend Shared Sub PlantillaFusionadaAPDF(ByVal bd As parlamentoEntities, idPlantilla As Long, Datos As Object, FicheroPDFDestino As String)


        bd.PLANTILLAS.MergeOption = System.Data.Entity.Core.Objects.MergeOption.OverwriteChanges
        Dim plt As PLANTILLAS = (From x In bd.PLANTILLAS Where x.IDPLANTILLA = idPlantilla).First

        If plt.IDFICHERO Is Nothing OrElse plt.FICHEROS.FICHERO Is Nothing OrElse plt.FICHEROS.FICHERO.Length = 0 Then
            Throw New Exception("Error. La plantilla " + plt.DESCRIPCION + " está vacía. Modifíquela e inténtelo de nuevo.")
        End If
        PlantillaFusionadaAPDF(plt.FICHEROS.FICHERO, Datos, FicheroPDFDestino)

    End Sub

    ''' <summary>
    ''' Unlike the print and byte-array paths, this path does not reopen the splash, so the export
    ''' runs with no wait screen.
    ''' </summary>
    Private Shared Sub PlantillaFusionadaAPDF(ByVal Plantilla() As Byte, Datos As Object, FicheroPDFDestino As String)
        Try
            Dim ReDocument As MemoryStream = FusionaPlantillaConDatos(Plantilla, Datos)
            ReDocument.Seek(0, SeekOrigin.Begin)
            Using re As New RichEditControl()
            re.LoadDocument(ReDocument, DocumentFormat.OpenXml)
            ' The merge's Finally block has normally closed the splash already; this guard only
            ' closes one that is still active.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive = True Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            re.ExportToPdf(FicheroPDFDestino)
            End Using

        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub


    ''' <summary>
    ''' This is the print entry point keyed by IDPLANTILLA instead of CODIGO; otherwise it behaves
    ''' the same.
    ''' </summary>
    Friend Shared Sub ImprimePlantillaFusionada(ByVal bd As parlamentoEntities, ByVal idPlantilla As Long, Datos As Object, ImpresoraPredeterminada As Boolean)


        bd.PLANTILLAS.MergeOption = System.Data.Entity.Core.Objects.MergeOption.OverwriteChanges
        Dim plt As PLANTILLAS = (From x In bd.PLANTILLAS Where x.IDPLANTILLA = idPlantilla).First

        If plt.IDFICHERO Is Nothing OrElse plt.FICHEROS.FICHERO Is Nothing OrElse plt.FICHEROS.FICHERO.Length = 0 Then
            Throw New Exception("Error. La plantilla " + plt.DESCRIPCION + " está vacía. Modifíquela e inténtelo de nuevo.")
        End If
        ImprimePlantillaFusionada(plt.FICHEROS.FICHERO, Datos, ImpresoraPredeterminada)
    End Sub

    ''' <summary>
    ''' When ImpresoraPredeterminada is True, the document goes straight to the default printer.
    ''' When it is False, the print dialog is shown so the user can choose.
    ''' </summary>
    Private Shared Sub ImprimePlantillaFusionada(ByVal Plantilla() As Byte, Datos As Object, ImpresoraPredeterminada As Boolean)
        Try
            Dim ReDocument As MemoryStream = FusionaPlantillaConDatos(Plantilla, Datos)

            ' Reopened because the merge's Finally block closed the earlier splash.
            Comun.MuestraEspera()
            DevExpress.Xpf.Core.DXSplashScreen.SetState("Imprimiendo ...")
            ReDocument.Seek(0, SeekOrigin.Begin)
            Using re As New RichEditControl()
            re.LoadDocument(ReDocument, DocumentFormat.OpenXml)
            ' Closed before printing so the splash is not shown over the print dialog.
            DevExpress.Xpf.Core.DXSplashScreen.Close()
            If ImpresoraPredeterminada Then
                re.Print()
            Else
                re.ShowPrintDialog()
            End If
            End Using
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        Finally
            ' Covers failures during loading, when the splash opened above is still active.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive = True Then DevExpress.Xpf.Core.DXSplashScreen.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Merges the data, then exports the merged document to PDF in memory. ToArray copies the whole
    ''' buffer whatever the stream position.
    ''' </summary>
    Public Shared Function FusionaPlantillaENPDF(ByVal Plantilla() As Byte, Datos As Object) As Byte()
        Try
            Dim ReDocument As MemoryStream = FusionaPlantillaConDatos(Plantilla, Datos)

            Comun.MuestraEspera()
            DevExpress.Xpf.Core.DXSplashScreen.SetState("Generando PDF ...")
            ReDocument.Seek(0, SeekOrigin.Begin)
            Using re As New RichEditControl()
            re.LoadDocument(ReDocument, DocumentFormat.OpenXml)
            DevExpress.Xpf.Core.DXSplashScreen.Close()
            Dim msPdf As New MemoryStream
            re.ExportToPdf(msPdf)
            Return msPdf.ToArray
            End Using
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        Finally
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive = True Then DevExpress.Xpf.Core.DXSplashScreen.Close()
        End Try
    End Function

    ''Devuelve la combinación de correspondencia a certificados de antigüedad y asistencia a sesiones del mes anterior.
    Public Shared Function ObtieneCCCertificadosParlamento(ByVal ds As List(Of NOMINAS), ByVal bd As parlamentoEntities) As List(Of CombinacionCorrespondenciaCertificadosParlamento)
        ' Builds one certificate record per NOMINAS row. For each period from FECHAINICIO to
        ' FECHAFIN, it groups the plenary sessions into blocks. For each block, it writes into
        ' Cuerpo the session days and the eligible members who attended none of that block's
        ' sessions. Fecha holds the payment date.
        Try

            Dim resultado As New List(Of CombinacionCorrespondenciaCertificadosParlamento)
            Dim arrCodigosDiputadosDeAlta As New List(Of Integer)
            ' Uses the es-ES TextInfo for ToTitleCase. Names are lowered first because ToTitleCase
            ' leaves words that are entirely upper case unchanged.
            Dim TextInfo As System.Globalization.TextInfo = New CultureInfo("es-ES", False).TextInfo

            For Each n In ds

                ' Cleared for each payroll row because eligibility depends on that row's
                ' FECHAINICIO.
                arrCodigosDiputadosDeAlta.Clear()

                'Ids de los diputados de alta a los que hay que enviar carta.
                Dim listadiputadosDeAlta As List(Of PERSONAS) = (From x In bd.PERSONAS Where x.FECHAALTADIETAS IsNot Nothing And (x.FECHABAJADIETAS Is Nothing Or x.FECHABAJADIETAS >= n.FECHAINICIO) Select x).ToList
                ' Eligible members have an allowance start date and an end date that is empty or
                ' not before the period start. A member who left during the period is still
                ' counted.
                For Each ps As PERSONAS In listadiputadosDeAlta
                    arrCodigosDiputadosDeAlta.Add(ps.IDPERSONA)
                Next

                ' This is the working copy of eligible ids, and attendees are removed from it.
                ' arrCodigosDiputadosDeAlta keeps the full list so each new block can be reset
                ' from it.
                Dim arrDiputadosDeAlta As List(Of Integer) = arrCodigosDiputadosDeAlta.ToList

                Dim cb As New CombinacionCorrespondenciaCertificadosParlamento

                ' The session type id comes from its enumeration code, and First throws if the
                ' code is missing. It does not depend on n, yet it is queried again for each row.
                Dim idTipoSesionenPleno As Integer = (From x In bd.ENUMERACIONES Where x.CODIGO = "TIPSES.PL").First.IDENUMERACION

                ' Counts sessions starting from FECHAINICIO to FECHAFIN, both ends included. When
                ' the count is zero, Cuerpo is left unset and only Fecha is filled.
                Dim nSesiones As Integer = (From x In bd.SESIONES Where x.IDTIPO = idTipoSesionenPleno And x.FECHAHORAINICIO >= n.FECHAINICIO And x.FECHAHORAINICIO <= n.FECHAFIN).Count
                If nSesiones > 0 Then
                    'Hay sesiones de Pleno.

                    'Obtenemos las sesiones del mes anteior.
                    Dim listasesiones As List(Of SESIONES) = (From x In bd.SESIONES Where x.IDTIPO = idTipoSesionenPleno And x.FECHAHORAINICIO >= n.FECHAINICIO And x.FECHAHORAINICIO <= n.FECHAFIN).ToList.OrderBy(Function(x) x.FECHAHORAINICIO).ToList


                    ' The first session opens the first block. Later sessions join it while they
                    ' start no more than 2 days after this date.
                    Dim FechaPrimeraAsistenciaSeguida As Date = listasesiones.First.FECHAHORAINICIO.Value

                    Dim ListSesionesPrimerasAsistencias As New List(Of Integer)


                    'Buscamos las primeras asistencias seguidas.
                    Dim nSesIn As Integer = 0

                    ' Sessions are walked in start order. Block length is measured from the
                    ' block's first session, not from the previous session. For example, sessions
                    ' on days 3, 5 and 6 give the blocks {3, 5} and {6}, because 6 − 3 = 3 days,
                    ' which is more than 2.
                    For Each s As SESIONES In listasesiones

                        nSesIn += 1

                        ' A session at the block start, or within 2 days of it, goes to the Else
                        ' branch and joins the current block. Otherwise, the current block is
                        ' written out before s opens a new one.
                        If s.FECHAHORAINICIO <> FechaPrimeraAsistenciaSeguida And s.FECHAHORAINICIO.Value.Subtract(FechaPrimeraAsistenciaSeguida).TotalDays > 2 Then

                            If ListSesionesPrimerasAsistencias.Count > 1 Then '"s" en sesiones.
                                ' The plural wording is used when the block has more than one day.
                                cb.Cuerpo = cb.Cuerpo + " a la sesión de Pleno  celebrada los días "
                            Else
                                cb.Cuerpo = cb.Cuerpo + " a la sesión de Pleno  celebrada el día "
                            End If

                            Dim nDiaPri As Integer = 0
                            ' Days are separated by spaces, with " y " before the last one when
                            ' there are several. Days 3, 4 and 5 give " 3 4 y 5", and a single day
                            ' 3 gives " 3".
                            For Each dia As Integer In ListSesionesPrimerasAsistencias.ToList
                                nDiaPri += 1
                                If nDiaPri = ListSesionesPrimerasAsistencias.Count AndAlso nDiaPri > 1 Then
                                    'Si este es el último elemento de la lista, en lugar de poner una coma ponemos " y " delante.
                                    cb.Cuerpo = cb.Cuerpo + " y " + dia.ToString
                                Else
                                    cb.Cuerpo = cb.Cuerpo + " " + dia.ToString
                                End If
                            Next
                            ' The day list ends with the month and year of the period start, so
                            ' every block is dated in the month of FECHAINICIO.
                            cb.Cuerpo = cb.Cuerpo + " de " + n.FECHAINICIO.Value.MesCastellano.ToLower + " de " + n.FECHAINICIO.Value.Year.ToString + ", asistieron todos los Diputados/as con derecho a percibir indemnizaciones por gastos de locomoción"

                            ' " menos " is added only when someone missed every session of the
                            ' block.
                            If arrDiputadosDeAlta.Count > 0 Then
                                cb.Cuerpo = cb.Cuerpo + " menos "
                            End If

                            Dim nP As Integer = 0

                            'Añadimos los que no han tenido asistencias.
                            For Each p As Integer In arrDiputadosDeAlta.ToList
                                nP += 1
                                ' Runs one query per absent member to fetch the name. TRATAMIENTO
                                ' must contain a capital D, because Substring(-1) throws when
                                ' IndexOf finds none.
                                Dim ps As PERSONAS = (From x In bd.PERSONAS Where x.IDPERSONA = CInt(p)).First

                                ' Names are separated by ", ". For the last of several names,
                                ' Length − 2 cuts the previous trailing ", " and " y " replaces
                                ' it. Absentees X and Y give "X y Y; ", and a single absentee X
                                ' gives "  X; ".
                                If nP = arrDiputadosDeAlta.Count Then
                                    'Si este es el último elemento de la lista, en lugar de poner una coma ponemos " y " delante.
                                    If nP > 1 Then
                                        cb.Cuerpo = cb.Cuerpo.Substring(0, cb.Cuerpo.Length - 2) + " y " + ps.TRATAMIENTO.Substring(ps.TRATAMIENTO.IndexOf("D")) + " " + TextInfo.ToTitleCase(ps.NOMBRE.ToLower) + " " + TextInfo.ToTitleCase(ps.APELLIDOS.ToLower) + "; "
                                    Else
                                        cb.Cuerpo = cb.Cuerpo + "  " + ps.TRATAMIENTO.Substring(ps.TRATAMIENTO.IndexOf("D")) + " " + TextInfo.ToTitleCase(ps.NOMBRE.ToLower) + " " + TextInfo.ToTitleCase(ps.APELLIDOS.ToLower) + "; "
                                    End If

                                Else
                                    cb.Cuerpo = cb.Cuerpo + ps.TRATAMIENTO.Substring(ps.TRATAMIENTO.IndexOf("D")) + " " + TextInfo.ToTitleCase(ps.NOMBRE.ToLower) + " " + TextInfo.ToTitleCase(ps.APELLIDOS.ToLower) + ", "
                                End If
                            Next

                            ' nSesIn already counts s. This branch resets the absentees and
                            ' opens the next block with s's day and attendance, also when s is
                            ' the last session.
                            If nSesiones >= nSesIn Then
                                ' ToList builds a new copy, so the removals below never change
                                ' arrCodigosDiputadosDeAlta.
                                arrDiputadosDeAlta = arrCodigosDiputadosDeAlta.ToList
                                ListSesionesPrimerasAsistencias = New List(Of Integer)
                                FechaPrimeraAsistenciaSeguida = s.FECHAHORAINICIO.Value
                                ListSesionesPrimerasAsistencias.Add(s.FECHAHORAINICIO.Value.Day)

                                ' Attendees of s who are in the freshly reset list are removed;
                                ' ids not in the list are skipped.
                                For Each diputado As ASISTENCIASSESIONES In s.ASISTENCIASSESIONES
                                    Dim nH As Boolean = arrDiputadosDeAlta.Any(Function(x) x = diputado.IDPERSONA)
                                    If nH Then
                                        'Si ha asistido lo quitamos de la lista.
                                        Dim idAsistente As Integer = arrDiputadosDeAlta.Where(Function(x) x = diputado.IDPERSONA).First
                                        arrDiputadosDeAlta.Remove(idAsistente)
                                    End If
                                Next

                            End If
                        Else
                            'Es una primera asistencia seguida.
                            ListSesionesPrimerasAsistencias.Add(s.FECHAHORAINICIO.Value.Day)
                            ' Attending any one session of the block is enough to keep a member
                            ' off that block's absentee list.
                            For Each diputado As ASISTENCIASSESIONES In s.ASISTENCIASSESIONES

                                Dim nH As Boolean = arrDiputadosDeAlta.Any(Function(x) x = diputado.IDPERSONA)
                                If nH Then
                                    'Si ha asistido lo quitamos de la lista.
                                    Dim idAsistente As Integer = arrDiputadosDeAlta.Where(Function(x) x = diputado.IDPERSONA).First
                                    arrDiputadosDeAlta.Remove(idAsistente)
                                End If
                            Next
                        End If


                    Next

                    ' After the loop, nSesIn equals the number of sessions walked, so this writes
                    ' the last block, which is still open. Its text begins " y a la sesión" even
                    ' when it is the only block, because Cuerpo is then still empty.
                    If nSesiones = nSesIn Then

                        If ListSesionesPrimerasAsistencias.Count > 1 Then
                            cb.Cuerpo = cb.Cuerpo + " y a la sesión de Pleno celebrada los días "
                        Else
                            cb.Cuerpo = cb.Cuerpo + " y a la sesión de Pleno celebrada el día "
                        End If

                        ' Applies the same day-list and absentee formatting as inside the loop to
                        ' the final block.
                        Dim nDiaFin As Integer = 0
                        For Each dia As Integer In ListSesionesPrimerasAsistencias.ToList
                            nDiaFin += 1
                            If nDiaFin = ListSesionesPrimerasAsistencias.Count AndAlso nDiaFin > 1 Then
                                'Si este es el último elemento de la lista, en lugar de poner una coma ponemos " y " delante.
                                cb.Cuerpo = cb.Cuerpo + " y " + dia.ToString
                            Else
                                cb.Cuerpo = cb.Cuerpo + " " + dia.ToString
                            End If
                        Next
                        cb.Cuerpo = cb.Cuerpo + " de " + n.FECHAINICIO.Value.MesCastellano.ToLower + " de " + n.FECHAINICIO.Value.Year.ToString + ", asistieron todos los Diputados/as con derecho a percibir indemnizaciones por gastos de locomoción"
                        If arrDiputadosDeAlta.Count > 0 Then
                            cb.Cuerpo = cb.Cuerpo + " menos "
                        End If

                        Dim nPermanente2 As Integer = 0
                        For Each p As Integer In arrDiputadosDeAlta.ToList
                            nPermanente2 += 1
                            Dim ps As PERSONAS = (From x In bd.PERSONAS Where x.IDPERSONA = CInt(p)).First

                            If nPermanente2 = arrDiputadosDeAlta.Count Then
                                'Si este es el último elemento de la lista, en lugar de poner una coma ponemos " y " delante.
                                If nPermanente2 > 1 Then
                                    cb.Cuerpo = cb.Cuerpo.Substring(0, cb.Cuerpo.Length - 2) + " y " + ps.TRATAMIENTO.Substring(ps.TRATAMIENTO.IndexOf("D")) + " " + TextInfo.ToTitleCase(ps.NOMBRE.ToLower) + " " + TextInfo.ToTitleCase(ps.APELLIDOS.ToLower) + "; "
                                Else
                                    cb.Cuerpo = cb.Cuerpo + "  " + ps.TRATAMIENTO.Substring(ps.TRATAMIENTO.IndexOf("D")) + " " + TextInfo.ToTitleCase(ps.NOMBRE.ToLower) + " " + TextInfo.ToTitleCase(ps.APELLIDOS.ToLower) + "; "
                                End If
                            Else
                                cb.Cuerpo = cb.Cuerpo + ps.TRATAMIENTO.Substring(ps.TRATAMIENTO.IndexOf("D")) + " " + TextInfo.ToTitleCase(ps.NOMBRE.ToLower) + " " + TextInfo.ToTitleCase(ps.APELLIDOS.ToLower) + ", "
                            End If
                        Next

                    End If

                End If


                ' Formats the payment date as the day, the month text in lower case, " de " and
                ' the year. FECHAPAGO must have a value, or .Value throws.
                cb.Fecha = n.FECHAPAGO.Value.Day.ToString + " " + n.FECHAPAGO.Value.MesCastellano.ToLower + " de " + n.FECHAPAGO.Value.Year.ToString

                ' One record is added per payroll row, whether or not any sessions were found.
                resultado.Add(cb)

            Next

            Return resultado

        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Function

    ''Devuelve la combinación de correspondencia para el banco.
    Public Shared Function ObtieneCCCartasBanco(ByVal ds As List(Of NOMINAS), ByVal bd As parlamentoEntities, ByVal Esliquidacion As Boolean, ByVal TotalLiquido As Double, ByVal TipoPersona As String, ByVal FechaEmision As Date, ByVal FechaEjecucion As Date, ByVal Iban As String) As List(Of CombinacionCorrespondenciaCartaAlBanco)
        ' Builds a single bank-letter record from the arguments. ds is read only for its first
        ' row, so an empty list makes ds(0) throw, and the error is rewrapped below.
        Try

            Dim resultado As New List(Of CombinacionCorrespondenciaCartaAlBanco)

            Dim cb As New CombinacionCorrespondenciaCartaAlBanco

            ' Liquidations use one fixed text whatever TipoPersona is. Otherwise the TIPPER code
            ' picks the text, and any other code falls back to the general staff text.
            If Esliquidacion Then
                cb.TipoPersonal = "indemnizaciones de diputados "
            Else
                Select Case TipoPersona
                    Case "TIPPER.ALTOCARGO"
                        cb.TipoPersonal = " diputados de este Parlamento de Welbeno"
                    Case "TIPPER.DIPASIG"
                        cb.TipoPersonal = " asignaciones temporales de este Parlamento de Welbeno"
                    Case "TIPPER.OF"
                        cb.TipoPersonal = " personal de la Oficina Brinetix contra el Fraude y la Corrupción"
                    Case Else
                        cb.TipoPersonal = " personal de este Parlamento de Welbeno"
                End Select

            End If

            cb.FechaEmision = FechaEmision.Day.ToString() + " " + FechaEmision.MesCastellano.ToLower + " de " + FechaEmision.Year.ToString()
            ' The execution date holds only the day and month, with no year.
            cb.FechaEjecucion = FechaEjecucion.Day.ToString() + " " + FechaEjecucion.MesCastellano.ToLower
            ' The amount in words comes from the AEurosEnLetras extension and is upper-cased. The
            ' figure uses "n2": two decimals with the current culture's separators.
            cb.ImporteLetra = TotalLiquido.AEurosEnLetras.ToUpper
            cb.ImporteNumero = TotalLiquido.ToString("n2")
            ' The month of the first row's FECHAINICIO is joined to its AÑO, both taken from
            ' ds(0).
            cb.MesNomina = ds(0).FECHAINICIO.Value.MesCastellano.ToUpper() + " de " + ds(0).AÑO.ToString
            cb.Iban = Iban
            resultado.Add(cb)

            Return resultado

        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Builds one record of formatted totals from the given DEVENGOS rows. It counts distinct
    ''' perceptors, base amounts and withheld amounts for keys A, F, G and L, plus in-kind income.
    ''' </summary>
    Public Shared Function ObtieneCCCModelo111(ByVal bd As parlamentoEntities, ByVal dvs As List(Of DEVENGOS), ByVal Año As Integer, ByVal mes As Integer) As List(Of CombinacionCorrespondenciaModelo111)
        Try

            ' Each key id is resolved from its enumeration code. First throws if a code is
            ' missing, and the error is rewrapped below.
            Dim IdClavDev111a As Integer = bd.ENUMERACIONES.First(Function(X) X.CODIGO = "CLAVDEV.A").IDENUMERACION
            Dim IdClavDev111f As Integer = bd.ENUMERACIONES.First(Function(X) X.CODIGO = "CLAVDEV.F").IDENUMERACION
            Dim IdClavDev111g As Integer = bd.ENUMERACIONES.First(Function(X) X.CODIGO = "CLAVDEV.G").IDENUMERACION
            Dim IdClavDev111l As Integer = bd.ENUMERACIONES.First(Function(X) X.CODIGO = "CLAVDEV.L").IDENUMERACION


            ' Used only for the month text. Año and mes must form a valid date, or the constructor
            ' throws.
            Dim fechaMes As New Date(Año, mes, 1)
            Dim resultado As New CombinacionCorrespondenciaModelo111
            Dim arrResultado As New List(Of CombinacionCorrespondenciaModelo111)
            ' The record is added before it is filled. The list holds the same object, so the
            ' later assignments show up in the returned list.
            arrResultado.Add(resultado)

            'Perceptores.
            resultado.PerceptoresClaveA = (From x In dvs Where x.IDCLAVE = IdClavDev111a AndAlso x.PERCEPCIONESINTEGRAS > 0).GroupBy(Function(x) x.IDPERCEPTOR).Count.ToString("N0")
            resultado.PerceptoresClaveF = (From x In dvs Where x.IDCLAVE = IdClavDev111f).GroupBy(Function(x) x.IDPERCEPTOR).Count.ToString("N0")
            resultado.PerceptoresClaveG = (From x In dvs Where x.IDCLAVE = IdClavDev111g).GroupBy(Function(x) x.IDPERCEPTOR).Count.ToString("N0")
            resultado.PerceptoresClaveL = (From x In dvs Where x.IDCLAVE = IdClavDev111l).GroupBy(Function(x) x.IDPERCEPTOR).Count.ToString("N0")
            ' The in-kind count covers perceptors with any row whose VALORACION is non-zero,
            ' whatever their key.
            resultado.PerceptoresRendimientosEspecie = (From x In dvs Where x.VALORACION <> 0).GroupBy(Function(x) x.IDPERCEPTOR).Count.ToString("N0")
            ' The A+F count is derived by parsing the two N0 strings just written and adding them.
            resultado.PerceptoresClaveAF = (Integer.Parse(resultado.PerceptoresClaveA) + Integer.Parse(resultado.PerceptoresClaveF)).ToString("N0")

            'Bases.

            'Parlamento.
            Dim ImporteClaveA As Decimal? = (From x In dvs Where x.IDCLAVE = IdClavDev111a).Sum(Function(x) x.PERCEPCIONESINTEGRAS)
            Dim ImporteClaveF As Decimal? = (From x In dvs Where x.IDCLAVE = IdClavDev111f).Sum(Function(x) x.PERCEPCIONESINTEGRAS)
            Dim ImporteClaveG As Decimal? = (From x In dvs Where x.IDCLAVE = IdClavDev111g).Sum(Function(x) x.PERCEPCIONESINTEGRAS)
            Dim ImporteClaveL As Decimal? = (From x In dvs Where x.IDCLAVE = IdClavDev111l).Sum(Function(x) x.PERCEPCIONESINTEGRAS)
            ' The in-kind base sums VALORACION over all rows without filtering by key.
            Dim ImporteRendimientosEnEspecie As Decimal? = dvs.Sum(Function(x) x.VALORACION)

            ' IIf returns Object, so this addition is late-bound and its result is converted to
            ' Double before it is formatted with N2.
            Dim ImporteParlamentoClaveAF As Double = IIf(ImporteClaveA.HasValue, ImporteClaveA.Value, 0) + IIf(ImporteClaveF.HasValue, ImporteClaveF, 0)

            ' Bases are formatted with N2, and the literal "0" is the fallback when a sum has no
            ' value.
            resultado.BaseClaveA = IIf(ImporteClaveA.HasValue, ImporteClaveA.Value.ToString("N2"), "0")
            resultado.BaseClaveF = IIf(ImporteClaveF.HasValue, ImporteClaveF.Value.ToString("N2"), "0")
            resultado.BaseClaveG = IIf(ImporteClaveG.HasValue, ImporteClaveG.Value.ToString("N2"), "0")
            resultado.BaseClaveL = IIf(ImporteClaveL.HasValue, ImporteClaveL.Value.ToString("N2"), "0")
            resultado.BaseClaveAF = ImporteParlamentoClaveAF.ToString("N2")
            resultado.BaseRendimientosEspecie = IIf(ImporteRendimientosEnEspecie.HasValue, ImporteRendimientosEnEspecie.Value.ToString("N2"), "0")


            'Cuota a ingresar.

            'Parlamento.
            Dim ImporteCuotaClaveA As Decimal? = (From x In dvs Where x.IDCLAVE = IdClavDev111a).Sum(Function(x) x.RETENCIONES)
            Dim ImporteCuotaClaveF As Decimal? = (From x In dvs Where x.IDCLAVE = IdClavDev111f).Sum(Function(x) x.RETENCIONES)
            Dim ImporteCuotaClaveG As Decimal? = (From x In dvs Where x.IDCLAVE = IdClavDev111g).Sum(Function(x) x.RETENCIONES)
            Dim ImporteCuotaClaveL As Decimal? = (From x In dvs Where x.IDCLAVE = IdClavDev111l).Sum(Function(x) x.RETENCIONES)
            ' The in-kind withholding sums INGRESOSACUENTAEFECTUADOS over all rows.
            Dim ImporteCuotaRendimientosEnEspecie As Decimal? = dvs.Sum(Function(x) x.INGRESOSACUENTAEFECTUADOS)

            Dim ImporteCuotaParlamentoClaveAF As Double = IIf(ImporteCuotaClaveA.HasValue, ImporteCuotaClaveA.Value, 0) + IIf(ImporteCuotaClaveF.HasValue, ImporteCuotaClaveF, 0)

            resultado.CuotaClaveA = IIf(ImporteCuotaClaveA.HasValue, ImporteCuotaClaveA.Value.ToString("N2"), "0")
            resultado.CuotaClaveF = IIf(ImporteCuotaClaveF.HasValue, ImporteCuotaClaveF.Value.ToString("N2"), "0")
            resultado.CuotaClaveG = IIf(ImporteCuotaClaveG.HasValue, ImporteCuotaClaveG.Value.ToString("N2"), "0")
            resultado.CuotaClaveAF = ImporteCuotaParlamentoClaveAF.ToString("N2")
            resultado.CuotaRendimientosEspecie = IIf(ImporteCuotaRendimientosEnEspecie.HasValue, ImporteCuotaRendimientosEnEspecie.Value.ToString("N2"), "0")

            ' The total is the A, F and G withholdings plus the in-kind payments on account; the L
            ' amount is not included. A Decimal? sum is Nothing when any term is Nothing, and then
            ' "0" is used.
            resultado.TotalParlamento = IIf((ImporteCuotaClaveA + ImporteCuotaClaveF + ImporteCuotaClaveG + ImporteCuotaRendimientosEnEspecie).HasValue, (ImporteCuotaClaveA + ImporteCuotaClaveF + ImporteCuotaClaveG + ImporteCuotaRendimientosEnEspecie).Value.ToString("N2"), "0")


            ' The month text from the MesCastellano extension is used as returned and joined to
            ' the year with a hyphen.
            resultado.Mes = fechaMes.MesCastellano + "-" + Año.ToString

            Return arrResultado

        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Function

End Class

End Namespace
