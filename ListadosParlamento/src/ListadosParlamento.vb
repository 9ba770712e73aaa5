' Prepares data for staff listings and renders report templates to PDF. ObtieneHorasExtras and
' ObtieneDatosVacAsPrCon put their results in the free-text LibreAlfabetico fields of PERSONAS
' objects, so a report layout can show them without new types. ObtienePDF loads a stored
' XtraReport layout, fills its parameters, binds whatever data source the caller passes (such as
' these lists) and exports the result as a PDF stream. The first two methods read entity
' navigation properties or query the parlamentoEntities context. They write nothing back through
' it.
Imports DevExpress.XtraReports.UI
Imports System.Data.Entity
Imports bdParlamento

Public Class ListadosParlamento

    ''' <summary>
    ''' Changes each person in lp as a side effect. LibreAlfabetico1 gets the overtime (HORASASUMAR)
    ''' for records in the range, and LibreAlfabetico2 gets the total of HORASASUMAR_D over all of
    ''' that person's records, with no date filter. The return value is the flat list of overtime
    ''' records from every person whose start falls between FechaInicio and FechaFin.
    ''' </summary>
    Public Shared Function ObtieneHorasExtras(lp As List(Of PERSONAS), FechaInicio As Date, FechaFin As Date) As List(Of HORASEXTRAS)
        Try

            For Each p In lp
                Dim vTieneExtras = p.HORASEXTRAS.Any(Function(x)
                                                         Return x.FECHAHORAINICIO >= FechaInicio AndAlso x.FECHAHORAINICIO <= FechaFin
                                                     End Function)
                Dim vTicksExtras As Long = 0
                If vTieneExtras Then
                    ' This filter compares calendar dates and ignores the time of day.
                    ' HORASASUMAR.Value requires every matching record to have a value set.
                    vTicksExtras = p.HORASEXTRAS.Where(Function(x) (x.FECHAHORAINICIO.HasValue AndAlso x.FECHAHORAINICIO.Value.Date >= FechaInicio.Date) And (x.FECHAHORAINICIO.HasValue AndAlso x.FECHAHORAINICIO.Value.Date <= FechaFin.Date)).Sum(Function(x) x.HORASASUMAR.Value.Ticks)
                End If

                Dim tsExtras = New TimeSpan(vTicksExtras)

                ' The sign is added by hand because Fix truncates toward zero. For -30 minutes,
                ' Fix(-0.5) is 0, and without the prefix the result would read "00:30" instead of
                ' "-00:30". Hours are not wrapped at 24, so 27h30 gives "27:30".
                If tsExtras.TotalMinutes < 0 Then
                    p.LibreAlfabetico1 = "-" & Fix(Math.Abs(tsExtras.TotalHours)).ToString.PadLeft(2, "0") & ":" & Math.Abs(tsExtras.Minutes).ToString.PadLeft(2, "0")
                Else
                    p.LibreAlfabetico1 = Fix(Math.Abs(tsExtras.TotalHours)).ToString.PadLeft(2, "0") & ":" & Math.Abs(tsExtras.Minutes).ToString.PadLeft(2, "0")
                End If

                ' HORASASUMAR_D is treated as a tick count. This sum covers every overtime record
                ' of the person, not only those in the range.
                Dim tsAlmacen = New TimeSpan(p.HORASEXTRAS.Sum(Function(x) x.HORASASUMAR_D))

                If tsAlmacen.TotalMinutes < 0 Then
                    p.LibreAlfabetico2 = "-" & Fix(Math.Abs(tsAlmacen.TotalHours)).ToString.PadLeft(2, "0") & ":" & Math.Abs(tsAlmacen.Minutes).ToString.PadLeft(2, "0")
                Else
                    p.LibreAlfabetico2 = Fix(Math.Abs(tsAlmacen.TotalHours)).ToString.PadLeft(2, "0") & ":" & Math.Abs(tsAlmacen.Minutes).ToString.PadLeft(2, "0")
                End If
            Next

            ' This filter compares full timestamps, unlike the date-only comparison used for the
            ' total above.
            Return lp.SelectMany(Function(x) x.HORASEXTRAS).Where(Function(x) x.FECHAHORAINICIO >= FechaInicio AndAlso x.FECHAHORAINICIO <= FechaFin).ToList
        Catch ex As Exception
            ' Only the message is kept. The original exception type and stack trace are lost to
            ' callers.
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds one report row per person for year Anno. Each row is a new PERSONAS object:
    ''' LibreAlfabetico10 holds the name, ASISTENCIAS holds the matching records, and
    ''' LibreAlfabetico1 to LibreAlfabetico9 hold days and hours taken, allowed and remaining. Anno
    ''' needs at least four digits because the last two are taken with Substring(2, 2).
    ''' </summary>
    Public Shared Function ObtieneDatosVacAsPrCon(bd As parlamentoEntities, Anno As Integer, lp As List(Of PERSONAS)) As List(Of PERSONAS)
        Try

            Dim VACodigo As String = Anno.ToString

            Dim vIDAltoCargo = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.ALTOCARGO").IDENUMERACION

            Dim lePer = New List(Of PERSONAS)

            ' The four incidence types are chosen by codes built from the year. Anno 2023 gives
            ' "VA23", "AP23", "23CONC" and "23CFAU". First throws if any of them is missing from
            ' the database, which stops the whole listing.
            Dim vpINCOCOVacas = bd.INCIDENCIASCONTROLHORARIO.First(Function(x) x.CODIGO = ("VA" & VACodigo.Substring(2, 2)))
            Dim vpINCOCOAsPri = bd.INCIDENCIASCONTROLHORARIO.First(Function(x) x.CODIGO = ("AP" & VACodigo.Substring(2, 2)))
            Dim vpINCOCOConc = bd.INCIDENCIASCONTROLHORARIO.First(Function(x) x.CODIGO = (VACodigo.Substring(2, 2) & "CONC"))
            Dim vpINCOCOCFAU = bd.INCIDENCIASCONTROLHORARIO.First(Function(x) x.CODIGO = (VACodigo.Substring(2, 2) & "CFAU"))

            For Each p In lp

                Dim tVac = New PERSONAS
                tVac.LibreAlfabetico10 = p.APELLIDOSNOMBRE


                Dim leAPri = New List(Of ASISTENCIAS)
                Dim leAPriLab = New List(Of ASISTENCIAS)
                Dim leVac = New List(Of ASISTENCIAS)
                Dim leVacLab = New List(Of ASISTENCIAS)
                Dim leConc = New List(Of ASISTENCIAS)
                Dim leCFAU = New List(Of ASISTENCIAS)

                ' Records are matched only by person and incidence type, with no date filter. The
                ' year restriction therefore comes entirely from the year-coded incidences.
                Dim vTieneAPri = bd.ASISTENCIAS.Any(Function(x) x.IDINCIDENCIACONTROLHORARIO = vpINCOCOAsPri.IDINCIDENCIA And _
                                                                x.IDPERSONA = p.IDPERSONA)

                Dim vTieneVacas = bd.ASISTENCIAS.Any(Function(x) x.IDINCIDENCIACONTROLHORARIO = vpINCOCOVacas.IDINCIDENCIA And _
                                                                  x.IDPERSONA = p.IDPERSONA)

                Dim vTieneConc = bd.ASISTENCIAS.Any(Function(x) x.IDINCIDENCIACONTROLHORARIO = vpINCOCOConc.IDINCIDENCIA And _
                                                                x.IDPERSONA = p.IDPERSONA)

                Dim vTieneCFAU = bd.ASISTENCIAS.Any(Function(x) x.IDINCIDENCIACONTROLHORARIO = vpINCOCOCFAU.IDINCIDENCIA And _
                                                                x.IDPERSONA = p.IDPERSONA)


                If vTieneAPri Then

                    leAPri = bd.ASISTENCIAS.Where(Function(x) x.IDINCIDENCIACONTROLHORARIO = vpINCOCOAsPri.IDINCIDENCIA And _
                                                              x.IDPERSONA = p.IDPERSONA).ToList

                    For Each v In leAPri
                        ' A day is non-working if it falls on a Saturday or Sunday or if a FIESTAS
                        ' row has the same date. Such days are left out of both the count and the
                        ' row's ASISTENCIAS. This runs one FIESTAS query per record.
                        Dim vEsFestivo = v.FECHAOCURRENCIA.Value.DayOfWeek = DayOfWeek.Sunday Or _
                                         v.FECHAOCURRENCIA.Value.DayOfWeek = DayOfWeek.Saturday Or _
                                         bd.FIESTAS.Where(Function(x) x.FECHA = v.FECHAOCURRENCIA).Count > 0

                        If Not vEsFestivo Then
                            tVac.ASISTENCIAS.Add(v)
                            leAPriLab.Add(v)
                        End If
                    Next

                End If

                If vTieneVacas Then

                    leVac = bd.ASISTENCIAS.Where(Function(x) x.IDINCIDENCIACONTROLHORARIO = vpINCOCOVacas.IDINCIDENCIA And _
                                                             x.IDPERSONA = p.IDPERSONA).ToList

                    For Each v In leVac

                        Dim vEsFestivo = v.FECHAOCURRENCIA.Value.DayOfWeek = DayOfWeek.Sunday Or _
                                         v.FECHAOCURRENCIA.Value.DayOfWeek = DayOfWeek.Saturday Or _
                                         bd.FIESTAS.Where(Function(x) x.FECHA = v.FECHAOCURRENCIA).Count > 0

                        If Not vEsFestivo Then
                            tVac.ASISTENCIAS.Add(v)
                            leVacLab.Add(v)
                        End If
                    Next

                End If

                ' CONC and CFAU records are attached without the working-day filter. Only their
                ' hours are used in the totals below.
                If vTieneConc Then
                    leConc = bd.ASISTENCIAS.Where(Function(x) x.IDINCIDENCIACONTROLHORARIO = vpINCOCOConc.IDINCIDENCIA And _
                                                              x.IDPERSONA = p.IDPERSONA).ToList
                    For Each a In leConc
                        tVac.ASISTENCIAS.Add(a)
                    Next
                End If

                If vTieneCFAU Then
                    leCFAU = bd.ASISTENCIAS.Where(Function(x) x.IDINCIDENCIACONTROLHORARIO = vpINCOCOCFAU.IDINCIDENCIA And _
                                                              x.IDPERSONA = p.IDPERSONA).ToList
                    For Each c In leCFAU
                        tVac.ASISTENCIAS.Add(c)
                    Next
                End If


                ' Base allowances come from the incidence definitions. .Value throws if a limit is
                ' not set. NUMEROMAXOCURRENCIASHORAS is used as a TimeSpan further down.
                Dim vDIAsDefault = vpINCOCOVacas.NUMEROMAXOCURRENCIASDIAS.Value
                Dim vDIAsDefaultAPri = vpINCOCOAsPri.NUMEROMAXOCURRENCIASDIAS.Value
                Dim vHORASDefault = vpINCOCOConc.NUMEROMAXOCURRENCIASHORAS.Value

                ' For Anno 2023 and a FECHACUMPLIMIENTOTRIENIO in 2024, this gives 2023 - (2024 -
                ' 3) = 2. The result is floored at 0, and a person without that date gets 0.
                Dim vAñosDesdeUltimoTrienio = CInt(If(p.FECHACUMPLIMIENTOTRIENIO.HasValue, Math.Max(0, CDbl(VACodigo) - (p.FECHACUMPLIMIENTOTRIENIO.Value.Year - 3)), 0))

                Dim vNumeroTrienios = p.TRIENIOSADMINISTRACIONA1 + p.TRIENIOSADMINISTRACIONA2 +
                                      p.TRIENIOSADMINISTRACIONC1 + p.TRIENIOSADMINISTRACIONC2 +
                                        p.TRIENIOSADMINISTRACIONE +
                                      p.TRIENIOSPARLAMENTOA1 + p.TRIENIOSPARLAMENTOA2 +
                                    p.TRIENIOSPARLAMENTOC1 + p.TRIENIOSPARLAMENTOC2 +
                                     p.TRIENIOSPARLAMENTOE

                Dim vLibresTotal = vDIAsDefaultAPri
                Dim vDiasTotal = vDIAsDefault
                ' Each trienio counts 3, plus vAñosDesdeUltimoTrienio. Six trienios and vAñosDesdeUltimoTrienio 2 give 20,
                ' which clears only the > 15 threshold, so one extra holiday day. Above 30 the
                ' four steps add 4 days at most.
                Dim vAñosServicio = vNumeroTrienios * 3 + vAñosDesdeUltimoTrienio
                ' Personal days get +2 from six trienios on, plus one more for each trienio from
                ' the eighth. For example, 7 trienios add 2 and 9 trienios add 2 + 2 = 4.
                If vNumeroTrienios > 5 Then vLibresTotal = vLibresTotal + 2
                If vNumeroTrienios >= 8 Then vLibresTotal = vLibresTotal + (vNumeroTrienios - 7)
                If vAñosServicio > 15 Then vDiasTotal = vDiasTotal + 1
                If vAñosServicio > 20 Then vDiasTotal = vDiasTotal + 1
                If vAñosServicio > 25 Then vDiasTotal = vDiasTotal + 1
                If vAñosServicio > 30 Then vDiasTotal = vDiasTotal + 1

                ' Fields 1 to 3 hold working vacation days taken, days allowed and days remaining.
                ' Fields 4 to 6 hold the same three values for personal days. The remaining value
                ' goes negative when more days were taken than allowed.
                tVac.LibreAlfabetico1 = leVacLab.Count.ToString
                tVac.LibreAlfabetico2 = vDiasTotal.ToString
                tVac.LibreAlfabetico3 = (vDiasTotal - leVacLab.Count).ToString
                tVac.LibreAlfabetico4 = leAPriLab.Count.ToString
                tVac.LibreAlfabetico5 = vLibresTotal.ToString
                tVac.LibreAlfabetico6 = (vLibresTotal - leAPriLab.Count).ToString

#Region "CFAU"

                ' Morning and afternoon hours of both CONC and CFAU records are added together as
                ' ticks into one time used. An empty list adds zero.
                Dim tsCfau = New TimeSpan(CLng((leConc.ToList.Sum(Function(y) y.HORASTRABAJADASMAÑANA_D) + _
                                                leConc.ToList.Sum(Function(y) y.HORASTRABAJADASTARDE_D) + _
                                                leCFAU.ToList.Sum(Function(y) y.HORASTRABAJADASMAÑANA_D) + _
                                                leCFAU.ToList.Sum(Function(y) y.HORASTRABAJADASTARDE_D)).Value))

                ' LibreAlfabetico7 holds hours used and LibreAlfabetico8 holds the CONC allowance,
                ' both as hours:minutes with hours not wrapped at 24.
                tVac.LibreAlfabetico7 = Fix(tsCfau.TotalHours).ToString.PadLeft(2, "0") & ":" & tsCfau.Minutes.ToString.PadLeft(2, "0")
                tVac.LibreAlfabetico8 = Fix(vHORASDefault.TotalHours).ToString.PadLeft(2, "0") & ":" & vHORASDefault.Minutes.ToString.PadLeft(2, "0")


                ' The remaining time is the allowance minus the hours used, computed in ticks and
                ' stored in LibreAlfabetico9.
                Dim vrHORAS = New TimeSpan(vHORASDefault.Ticks - tsCfau.Ticks)
                tVac.LibreAlfabetico9 = Fix(vrHORAS.TotalHours).ToString.PadLeft(2, "0") & ":" & vrHORAS.Minutes.ToString.PadLeft(2, "0")
                lePer.Add(tVac)
#End Region
            Next

            Return lePer
        Catch ex As Exception
            ' A bare Throw keeps the original exception and its stack trace.
            Throw

        End Try
    End Function

    ''' <summary>
    ''' Decodes the stored template bytes as UTF-8 text and loads an XtraReport layout from them. It
    ''' then sets the parameters and binds Datasource before exporting to PDF. The caller owns the
    ''' returned MemoryStream.
    ''' </summary>
    Public Shared Function ObtienePDF(pl As PLANTILLAS, Datasource As Object, Optional Parametros As Hashtable = Nothing) As System.IO.MemoryStream
        Dim rep As XtraReport = New XtraReport
        Try
            Dim vstr As String
            vstr = System.Text.Encoding.UTF8.GetString(pl.FICHEROS.FICHERO)
            ' The text is written back into a memory stream so that XtraReport.FromStream can read
            ' it. Flush pushes the buffered text into that stream before the layout is loaded.
            Using writer = New IO.StreamWriter(New IO.MemoryStream)
                writer.Write(vstr)
                writer.Flush()
                Try
                    rep = XtraReport.FromStream(writer.BaseStream, True)
                Catch e As Reflection.ReflectionTypeLoadException
                    Dim message As String = ""
                    For Each exSub As Exception In e.LoaderExceptions
                        message += exSub.Message & vbCrLf
                        If exSub.InnerException IsNot Nothing Then
                            message += exSub.InnerException.Message & vbCrLf
                        End If
                    Next
                    Throw New Exception(message)
                End Try

            End Using

            ' The "Fecha" parameter is optional. First throws when a template lacks it, and the
            ' empty catch lets such templates still render. It is set before the Parametros loop,
            ' so an entry named "Fecha" in the Hashtable overrides it.
            Try
                Dim ParametroPorDefecto As DevExpress.XtraReports.Parameters.Parameter
                ParametroPorDefecto = (From p As DevExpress.XtraReports.Parameters.Parameter In rep.Parameters Where p.Name = "Fecha").First
                ParametroPorDefecto.Value = Now
                ParametroPorDefecto.Visible = False
            Catch eQuepaño As Exception
            End Try

            If Parametros IsNot Nothing Then
                For Each entrada In Parametros

                    ' Hashtable enumeration yields DictionaryEntry items. Each key is matched to a
                    ' report parameter by name. An unknown key only writes to debug output, and
                    ' the loop continues with the next entry.
                    Dim de As DictionaryEntry = entrada

                    Try
                        Dim ParametroCorrespondiente As DevExpress.XtraReports.Parameters.Parameter
                        ParametroCorrespondiente = (From p As DevExpress.XtraReports.Parameters.Parameter In rep.Parameters Where p.Name = de.Key).First
                        ParametroCorrespondiente.Value = de.Value
                    Catch e1 As Exception
                        Debug.Write(e1.Message)

                    End Try
                Next
            End If

            ' The data source is bound after all parameters are set, just before the export runs
            ' the report.
            rep.DataSource = Datasource

            Dim pdfMemo As IO.MemoryStream = New IO.MemoryStream
            rep.ExportToPdf(pdfMemo)
            Return pdfMemo

        Catch ex As Exception
            Throw
        End Try

    End Function

End Class
