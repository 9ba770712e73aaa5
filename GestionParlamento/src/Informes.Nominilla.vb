' Produces one person's payslip or liquidation PDF and stores it on an SFTP server. A stored
' report layout is chosen by kind and year, loaded, and bound to the single payslip. It is then
' filled with parameters: year-to-date base, IRPF and social security, personal data, form of
' address, job, seniority, contribution bases, loan status and IRPF base. The PDF goes to a folder
' by kind, year and month, named by period and person. With Masdeunanominilla set, a PDF already
' at that path gets the new one appended after it.
Imports Renci.SshNet

Partial Public Class Informes

    ''' <summary>
    ''' Each parameter is looked up by name with First, so the chosen layout must define every
    ''' parameter on the path taken, or the method throws. personas supplies the name, personal data
    ''' and earlier payslips; nominaper supplies the current figures and lines.
    ''' </summary>
    Public Shared Sub GeneraNominilla(nominaper As bdParlamento.NOMINATRABAJADORCABECERA, personas As bdParlamento.PERSONAS, bd As bdParlamento.parlamentoEntities, nominaDescripcion As String, AñoMes As Integer, Tipo As String, sftp As SftpClient, Masdeunanominilla As Boolean)

        Dim Nomina As bdParlamento.PLANTILLAS
        Dim nombreNomina As String
        Dim xtraReport2 As New DevExpress.XtraReports.UI.XtraReport
        Try
            ' OverwriteChanges makes the template query return the layout now in the database even
            ' when the context already holds that PLANTILLAS row.
            bd.PLANTILLAS.MergeOption = System.Data.Entity.Core.Objects.MergeOption.OverwriteChanges

            ' Tipo "Nomina" picks RECNOMPER, or RECNOMPERA for payslips of years before 2025 (for
            ' example AÑONOMINA 2024). Any other Tipo picks the liquidation layout RECLIQDIP.
            If Tipo = "Nomina" Then
                Nomina = bd.PLANTILLAS.Where(Function(x) x.CODIGO = "RECNOMPER").First
                If nominaper.AÑONOMINA < 2025 Then Nomina = bd.PLANTILLAS.Where(Function(x) x.CODIGO = "RECNOMPERA").First
            Else
                Nomina = bd.PLANTILLAS.Where(Function(x) x.CODIGO = "RECLIQDIP").First
            End If

            ' The stored file is the layout as UTF-8 text; it is written back into a memory stream
            ' so that FromStream can load it as a report.
            nombreNomina = Text.Encoding.UTF8.GetString(Nomina.FICHEROS.FICHERO)

            Using sw As New IO.StreamWriter(New IO.MemoryStream)
                sw.Write(nombreNomina)
                sw.Flush()
                xtraReport2 = DevExpress.XtraReports.UI.XtraReport.FromStream(sw.BaseStream, True)
            End Using

            Dim List As New List(Of bdParlamento.NOMINATRABAJADORCABECERA)
            List.Add(nominaper)

            ' The report is bound to a list holding only this payslip, so its data fields come
            ' from this payslip alone.
            xtraReport2.DataSource = List

            Dim situacionnominaACUMULADA As Integer = bd.ENUMERACIONES.Where(Function(x) x.CODIGO = "SITNOM.ACUMULADA").First.IDENUMERACION
            Dim nominatipoN As Integer = bd.ENUMERACIONES.Where(Function(x) x.CODIGO = "TIPONOM.N").First.IDENUMERACION
            Dim nominatipoI As Integer = bd.ENUMERACIONES.Where(Function(x) x.CODIGO = "TIPONOM.I").First.IDENUMERACION
            Dim nominatipoS As Integer = bd.ENUMERACIONES.Where(Function(x) x.CODIGO = "TIPONOM.S").First.IDENUMERACION

            Dim nominasbase = bd.NOMINAS.Where(Function(x) x.AÑO = nominaper.NOMINAS.AÑO And x.IDTIPO = nominatipoN).ToList
            Dim nominasnoHabi = bd.NOMINAS.Where(Function(x) x.IDSITUACIONNOMINA = situacionnominaACUMULADA And (x.IDTIPO = nominatipoN Or x.IDTIPO = nominatipoI) And x.AÑO = nominaper.NOMINAS.AÑO And x.MES < nominaper.NOMINAS.MES).Select(Function(c) c.IDNOMINAS).ToList
            Dim nominasespecies = bd.NOMINAS.Where(Function(x) x.IDSITUACIONNOMINA = situacionnominaACUMULADA And x.IDTIPO = nominatipoS And x.AÑO = nominaper.NOMINAS.AÑO And x.MES < nominaper.NOMINAS.MES).Select(Function(c) c.IDNOMINAS).ToList

            Dim NominasS = bd.NOMINAS.OrderBy(Function(c) c.MES).Where(Function(x) (x.IDSITUACIONNOMINA <> situacionnominaACUMULADA Or x.IDSITUACIONNOMINA = 0) And x.IDTIPO = nominatipoN And x.AÑO = nominaper.NOMINAS.AÑO).Select(Function(c) c.IDNOMINAS).ToList

            ' Sums over those of the person's payslips whose payroll is in the earlier accumulated
            ' set; payslips of payrolls not yet accumulated are left out.
            Dim brutobase As Double = (From n In personas.NOMINATRABAJADORCABECERA
                             Where nominasnoHabi.Contains(n.NOMINAS.IDNOMINAS)).Sum(Function(x) x.TOTALDEVENGADO)

            Dim brutoIRPF As Double = (From n In personas.NOMINATRABAJADORCABECERA
                             Where nominasnoHabi.Contains(n.NOMINAS.IDNOMINAS)).Sum(Function(x) x.TOTALIRPF)
            Dim brutoSS As Double = (From n In personas.NOMINATRABAJADORCABECERA
                           Where nominasnoHabi.Contains(n.NOMINAS.IDNOMINAS)).Sum(Function(x) x.TOTALSEGURIDADSOCIAL)

            Dim brutoespecie As Double = (From n In personas.NOMINATRABAJADORCABECERA
                                Where nominasespecies.Contains(n.NOMINAS.IDNOMINAS)).Sum(Function(x) x.TOTALPAGOESPECIE)


            ' Each year-to-date total is the earlier sum plus the current payslip. Example:
            ' earlier months with TOTALDEVENGADO 2000 and 2100 and this payslip at 2050 give
            ' BASEIRPFACUMULADA 6150; IRPF and social security add up the same way.
            CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "BASEIRPFACUMULADA").First, DevExpress.XtraReports.Parameters.Parameter).Value = brutobase + CDbl(nominaper.TOTALDEVENGADO)
            CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "RETENCIONIRPFACU").First, DevExpress.XtraReports.Parameters.Parameter).Value = brutoIRPF + CDbl(nominaper.TOTALIRPF)
            CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "SEGUSOCACUMULADA").First, DevExpress.XtraReports.Parameters.Parameter).Value = brutoSS + CDbl(nominaper.TOTALSEGURIDADSOCIAL)

            CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "apellidos").First, DevExpress.XtraReports.Parameters.Parameter).Value = personas.APELLIDOS
            CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "nombre").First, DevExpress.XtraReports.Parameters.Parameter).Value = personas.NOMBRE
            CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "afiliacion").First, DevExpress.XtraReports.Parameters.Parameter).Value = personas.NUMEROAFILIACIONMUTUA
            CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "nif").First, DevExpress.XtraReports.Parameters.Parameter).Value = personas.NIF

            ' The form of address is set in three steps, and the last one that applies wins.
            Dim tratamientos = CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "tratamientos").First, DevExpress.XtraReports.Parameters.Parameter)
            Dim Generosexo = bd.ENUMERACIONES.Where(Function(x) x.IDENUMERACION = personas.IDSEXO).First.DESCRIPCION

            ' Taken from the sex enumeration: MUJER gives "Dña. ", and any other description gives
            ' "D. ".
            If Generosexo = "MUJER" Then tratamientos.Value = "Dña. " Else tratamientos.Value = "D. "

            ' Outside ordinary payslips, the person's TRATAMIENTO replaces the gender form.
            If Tipo <> "Nomina" Then
                tratamientos.Value = personas.TRATAMIENTO
            End If


            Debug.WriteLine(personas.APELLIDOS)

            ' VB string comparison treats Nothing as empty, so the gender form survives only when
            ' TRATAMIENTO is exactly one space. Any other value, empty or Nothing included,
            ' replaces it for both kinds.
            If personas.TRATAMIENTO <> " " Then tratamientos.Value = personas.TRATAMIENTO


            CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "FECHADEALTA").First, DevExpress.XtraReports.Parameters.Parameter).Value = personas.FECHAALTA
            CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "nomina").First, DevExpress.XtraReports.Parameters.Parameter).Value = nominaDescripcion
            Dim descripcionPuestoTrabajo As DevExpress.XtraReports.Parameters.Parameter = CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "descripcionPuestoTrabajo").First, DevExpress.XtraReports.Parameters.Parameter)

            ' With posts on record, the post with the latest FECHAINICIO gives the job
            ' description. A payslip with IDFICHERONOMINA instead takes the description of the job
            ' type whose id equals that value. A person with no post is shown as DIPUTADO-A.
            If personas.PUESTOSTRABAJO.Any Then
                Dim tipoPuesto = personas.PUESTOSTRABAJO.OrderBy(Function(x) x.FECHAINICIO).Last.IDTIPOPUESTOTRABAJO
                descripcionPuestoTrabajo.Value = bd.TIPOSPUESTOSTRABAJO.Where(Function(x) x.IDTIPOPUESTO = tipoPuesto).First.DESCRIPCION
                If nominaper.IDFICHERONOMINA.HasValue Then
                    descripcionPuestoTrabajo.Value = bd.TIPOSPUESTOSTRABAJO.Where(Function(x) x.IDTIPOPUESTO = nominaper.IDFICHERONOMINA).First.DESCRIPCION
                End If
            Else
                descripcionPuestoTrabajo.Value = "DIPUTADO-A"
            End If

            Dim cumplimientoTrienio As DevExpress.XtraReports.Parameters.Parameter = CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "cumplimientoTrienio").First, DevExpress.XtraReports.Parameters.Parameter)
            Dim fechacumplimientotrienio As DevExpress.XtraReports.Parameters.Parameter = CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "fechacumplimientotrienio").First, DevExpress.XtraReports.Parameters.Parameter)

            ' Without a trienio date, both the label and the date are blanked, so the layout shows
            ' nothing in that place.
            If personas.FECHACUMPLIMIENTOTRIENIO IsNot Nothing Then
                cumplimientoTrienio.Value = "F.CUMPL.TRIENIO:"
                fechacumplimientotrienio.Value = personas.FECHACUMPLIMIENTOTRIENIO
            Else
                cumplimientoTrienio.Value = ""
                fechacumplimientotrienio.Value = ""
            End If

            Dim Trienios As DevExpress.XtraReports.Parameters.Parameter = CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "Trienios").First, DevExpress.XtraReports.Parameters.Parameter)

            ' The trienio text is built only when the person has some trienio. Each group adds its
            ' administration and parliament counts and appears only if the total is non-zero.
            ' Example: A1 with 1+1 and C1 with 0+1 give "TRIENIOS: A1:2 C1:1 ".
            If personas.TRIENIOSADMINISTRACIONA1 +
        personas.TRIENIOSADMINISTRACIONA2 +
        personas.TRIENIOSADMINISTRACIONB +
        personas.TRIENIOSADMINISTRACIONC1 +
        personas.TRIENIOSADMINISTRACIONC2 +
        personas.TRIENIOSADMINISTRACIONE +
        personas.TRIENIOSPARLAMENTOA1 +
        personas.TRIENIOSPARLAMENTOA2 +
        personas.TRIENIOSPARLAMENTOB +
        personas.TRIENIOSPARLAMENTOC1 +
        personas.TRIENIOSPARLAMENTOC2 +
        personas.TRIENIOSPARLAMENTOC2 +
        personas.TRIENIOSPARLAMENTOE <> 0 Then
                Trienios.Value = "TRIENIOS: "
                If personas.TRIENIOSADMINISTRACIONA1 + personas.TRIENIOSPARLAMENTOA1 <> 0 Then
                    Trienios.Value = Trienios.Value & "A1:" & (personas.TRIENIOSADMINISTRACIONA1 + personas.TRIENIOSPARLAMENTOA1).ToString & " "
                End If
                If personas.TRIENIOSADMINISTRACIONA2 + personas.TRIENIOSPARLAMENTOA2 <> 0 Then
                    Trienios.Value = Trienios.Value & "A2:" & (personas.TRIENIOSADMINISTRACIONA2 + personas.TRIENIOSPARLAMENTOA2).ToString & " "
                End If
                If personas.TRIENIOSADMINISTRACIONB + personas.TRIENIOSPARLAMENTOB <> 0 Then
                    Trienios.Value = Trienios.Value & "B:" & (personas.TRIENIOSADMINISTRACIONB + personas.TRIENIOSPARLAMENTOB).ToString & " "
                End If
                If personas.TRIENIOSADMINISTRACIONC1 + personas.TRIENIOSPARLAMENTOC1 <> 0 Then
                    Trienios.Value = Trienios.Value & "C1:" & (personas.TRIENIOSADMINISTRACIONC1 + personas.TRIENIOSPARLAMENTOC1).ToString & " "
                End If
                If personas.TRIENIOSADMINISTRACIONC2 + personas.TRIENIOSPARLAMENTOC2 <> 0 Then
                    Trienios.Value = Trienios.Value & "C2:" & (personas.TRIENIOSADMINISTRACIONC2 + personas.TRIENIOSPARLAMENTOC2).ToString & " "
                End If
                If personas.TRIENIOSADMINISTRACIONE + personas.TRIENIOSPARLAMENTOE <> 0 Then
                    Trienios.Value = Trienios.Value & "E:" & (personas.TRIENIOSADMINISTRACIONE + personas.TRIENIOSPARLAMENTOE).ToString & " "
                End If
            End If

            ' Quinquenios and sexenios are appended when their flags are set, whether or not any
            ' trienio text was written.
            If personas.QUINQUENIO Then Trienios.Value = Trienios.Value & " QUINQUENIOS: " & personas.NUMEROQUINQUENIO
            If personas.SEXENIOS Then Trienios.Value = Trienios.Value & " SEXENIOS: " & personas.NUMEROSEXENIO

            ' Each of the three contribution blocks matches its concept description exactly and
            ' fills its numbered parameters from the first matching line: the description, IMPORTE
            ' as base and CANTIDAD as percentage. A block with no matching line leaves its
            ' parameters as the layout has them.
            Dim cotizacion As Integer = nominaper.NOMINATRABAJADORLINEA.Where(Function(x) x.DESCRIPCIONCONCEPTO = "COTIZACION SEGURIDAD SOCIAL").Count
            If cotizacion <> 0 Then
                Dim SS As bdParlamento.NOMINATRABAJADORLINEA
                Dim bcot1 As DevExpress.XtraReports.Parameters.Parameter
                Dim porcentajecot1 As DevExpress.XtraReports.Parameters.Parameter
                Dim concepteditta1 As DevExpress.XtraReports.Parameters.Parameter
                SS = nominaper.NOMINATRABAJADORLINEA.Where(Function(x) x.DESCRIPCIONCONCEPTO = "COTIZACION SEGURIDAD SOCIAL").First

                bcot1 = CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "BaseCot1").First, DevExpress.XtraReports.Parameters.Parameter)
                porcentajecot1 = CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "PorBaseCot1").First, DevExpress.XtraReports.Parameters.Parameter)

                concepteditta1 = CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "ConBaseCot1").First, DevExpress.XtraReports.Parameters.Parameter)


                concepteditta1.Value = SS.DESCRIPCIONCONCEPTO
                bcot1.Value = SS.IMPORTE
                porcentajecot1.Value = SS.CANTIDAD

            End If

            ' Second block, vocational training, filling BaseCot2, PorBaseCot2 and ConBaseCot2.
            Dim cotizacionFORMACION As Integer = nominaper.NOMINATRABAJADORLINEA.Where(Function(x) x.DESCRIPCIONCONCEPTO = "COTIZACION FORMACION PROFESIONAL").Count
            If cotizacionFORMACION <> 0 Then
                Dim FORMACION As bdParlamento.NOMINATRABAJADORLINEA
                Dim bcot2 As DevExpress.XtraReports.Parameters.Parameter
                Dim porcentajecot2 As DevExpress.XtraReports.Parameters.Parameter
                Dim concepteditta2 As DevExpress.XtraReports.Parameters.Parameter
                FORMACION = nominaper.NOMINATRABAJADORLINEA.Where(Function(x) x.DESCRIPCIONCONCEPTO = "COTIZACION FORMACION PROFESIONAL").First

                bcot2 = CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "BaseCot2").First, DevExpress.XtraReports.Parameters.Parameter)
                porcentajecot2 = CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "PorBaseCot2").First, DevExpress.XtraReports.Parameters.Parameter)

                concepteditta2 = CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "ConBaseCot2").First, DevExpress.XtraReports.Parameters.Parameter)

                concepteditta2.Value = FORMACION.DESCRIPCIONCONCEPTO
                bcot2.Value = FORMACION.IMPORTE
                porcentajecot2.Value = FORMACION.CANTIDAD
            End If
            ' Third block, unemployment, filling the parameters numbered 3.
            Dim cotizacionDEMPLEO As Integer = nominaper.NOMINATRABAJADORLINEA.Where(Function(x) x.DESCRIPCIONCONCEPTO = "COTIZACION DESEMPLEO").Count

            If cotizacionDEMPLEO <> 0 Then
                Dim DEMPLEO As bdParlamento.NOMINATRABAJADORLINEA
                Dim concepteditta3 As DevExpress.XtraReports.Parameters.Parameter
                Dim bcot3 As DevExpress.XtraReports.Parameters.Parameter
                Dim porcentajecot3 As DevExpress.XtraReports.Parameters.Parameter
                DEMPLEO = nominaper.NOMINATRABAJADORLINEA.Where(Function(x) x.DESCRIPCIONCONCEPTO = "COTIZACION DESEMPLEO").First

                bcot3 = CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "BaseCot3").First, DevExpress.XtraReports.Parameters.Parameter)
                porcentajecot3 = CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "PorBaseCot3").First, DevExpress.XtraReports.Parameters.Parameter)

                concepteditta3 = CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "ConBaseCot3").First, DevExpress.XtraReports.Parameters.Parameter)

                concepteditta3.Value = DEMPLEO.DESCRIPCIONCONCEPTO
                bcot3.Value = DEMPLEO.IMPORTE
                porcentajecot3.Value = DEMPLEO.CANTIDAD
            End If

            ' Loan figures are filled only when a line's description contains PRESTAMOS and, in
            ' the period of AñoMes, this person has an amortization on a loan with a positive
            ' balance.
            Dim NominaPRESTAMOS As Integer = nominaper.NOMINATRABAJADORLINEA.Where(Function(x) x.DESCRIPCIONCONCEPTO.Contains("PRESTAMOS")).Count
            If NominaPRESTAMOS <> 0 Then

                Dim ImportePrestamo = CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "ImportePrestamo").First, DevExpress.XtraReports.Parameters.Parameter)
                Dim AmortizacionPrestamo = CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "AmortizacionPrestamo").First, DevExpress.XtraReports.Parameters.Parameter)
                Dim SaldoPrestamo = CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "SaldoPrestamo").First, DevExpress.XtraReports.Parameters.Parameter)
                ' AñoMes is read as yyyymm, so 202403 gives year 2024 and month 3. It needs at
                ' least six digits for these Substring calls.
                Dim añoprestamo As Integer = CInt(AñoMes.ToString.Substring(0, 4))
                Dim mesprestamo As Integer = CInt(AñoMes.ToString.Substring(4, 2))

                If (From n In bd.AMORTIZACIONESPRESTAMOS
                    Where n.PRESTAMOS.IDPERSONA = nominaper.IDPERSONA And
                n.AÑO = añoprestamo And
                n.MES = mesprestamo And
                n.PRESTAMOS.SALDO > 0).Count <> 0 Then
                    ' When several amortizations match, the first one the query returns supplies
                    ' the loan amount, the amount repaid and the remaining balance.
                    Dim result = (From n In bd.AMORTIZACIONESPRESTAMOS
                                  Where n.PRESTAMOS.IDPERSONA = nominaper.IDPERSONA And
                n.AÑO = añoprestamo And
                n.MES = mesprestamo And
                n.PRESTAMOS.SALDO > 0).First

                    ImportePrestamo.Value = result.PRESTAMOS.IMPORTE
                    AmortizacionPrestamo.Value = result.CANTIDADAMORTIZADA
                    SaldoPrestamo.Value = result.SALDORESTANTE

                End If
            End If

            'INGRESO SOLIDARIO
            Dim APORTACIONSOLIDARIA As Integer = nominaper.NOMINATRABAJADORLINEA.Where(Function(x) x.DESCRIPCIONCONCEPTO.Substring(0, 4) = "IRPF").Count
            ' Lines whose description begins with IRPF count here, and Substring(0, 4) needs every
            ' line's description to have at least four characters. BaseIrpf sums the IMPORTE of
            ' those lines with non-zero CANTIDAD: lines of 1200 (CANTIDAD 15) and 300 (CANTIDAD 0)
            ' give 1200.
            If APORTACIONSOLIDARIA <> 0 Then

                Dim ImporteIrpf = CType((From p As DevExpress.XtraReports.Parameters.Parameter In xtraReport2.Parameters Where p.Name = "BaseIrpf").First, DevExpress.XtraReports.Parameters.Parameter)
                ImporteIrpf.Value = nominaper.NOMINATRABAJADORLINEA.Where(Function(x) x.DESCRIPCIONCONCEPTO.Substring(0, 4) = "IRPF" AndAlso x.CANTIDAD <> 0).Sum(Function(x) x.IMPORTE)
            End If

            Dim stream As New System.IO.MemoryStream
            Dim streamfinal As New System.IO.MemoryStream

            ' The whole report is rendered to PDF in memory before any SFTP work starts.
            xtraReport2.ExportToPdf(stream)

            'PROCESO SPARK
            Dim Path As String = "nominas/ordinarias/"
            ' Only Tipo exactly "Liquidacion" goes under nominas/dietas/; "Nomina" and any other
            ' value go under nominas/ordinarias/.
            If Tipo = "Liquidacion" Then
                Path = "nominas/dietas/"
            End If
            ' Each folder level is created only when missing, one level at a time: the base
            ' folder, then the four-digit year, then the two-digit month.
            If Not sftp.Exists(Path) Then
                sftp.CreateDirectory(Path)
            End If
            Path = Path & nominaper.AÑONOMINA.ToString & "/"
            If Not sftp.Exists(Path) Then
                sftp.CreateDirectory(Path)
            End If
            Path = Path & nominaper.MESNOMINA.ToString.PadLeft(2, "0"c) & "/"
            If Not sftp.Exists(Path) Then sftp.CreateDirectory(Path)
            ' The name is the year, the zero-padded month, a hyphen and the person id: March 2024
            ' for person 517 gives nominas/ordinarias/2024/03/202403-517.pdf.
            Dim ficheroSpark As String = Path & nominaper.AÑONOMINA.ToString & nominaper.MESNOMINA.ToString.PadLeft(2, "0"c) & "-" & nominaper.IDPERSONA.ToString & ".pdf"
            ' Rewound because ExportToPdf leaves the position at the end. ToArray below reads the
            ' whole buffer regardless, but the plain upload reads from the current position.
            stream.Seek(0, IO.SeekOrigin.Begin)

            ' With Masdeunanominilla set and a file already at that path, the stored PDF is
            ' downloaded and placed first, the new one after it, and the joined result is uploaded
            ' to the same path. Otherwise the new PDF is uploaded alone.
            If sftp.Exists(ficheroSpark) And Masdeunanominilla Then
                Dim arraypdf(1)() As Byte
                Dim ms3 As New System.IO.MemoryStream
                sftp.DownloadFile(ficheroSpark, ms3)

                arraypdf(1) = stream.ToArray()
                arraypdf(0) = ms3.ToArray()
                Dim concateno() As Byte = TSpdfUtils.pdf.UnePdfs(arraypdf, True, True, Nothing, True).ToArray
                sftp.UploadFile(New System.IO.MemoryStream(concateno), ficheroSpark)
            Else
                sftp.UploadFile(stream, ficheroSpark)
            End If
        Catch ex As Exception

            ' Rethrows with the same message and keeps the original as the inner exception.
            Throw New Exception(ex.Message, ex)
        Finally
            ' Disposes the loaded report and swallows any error from doing so, so it cannot
            ' replace the outcome above.
            Try
                xtraReport2.Dispose()
            Catch
            End Try
        End Try
    End Sub

End Class
