Imports bdParlamento

''' <summary>
''' Job logic of the payroll screens, moved unchanged out of them so it runs without WPF (issue 11):
''' J05 accumulation (ucAcumulaNomina.Acumula), J07/J08 copy of incidences (ucCopiasIncidencias, ucCopiasIncidenciasAPersonas), J09/J10 file imports
''' (ucIncidenciaDesdeFichero, ucIncorporaHuelga: their message boxes come in as Aviso).
''' </summary>
Public Module AccionesNominas

    ''' <summary>J05: marks the chosen payslips of payroll hon accumulated (seniority counters, loan instalments) and closes the payroll when none is left.</summary>
    Public Sub AcumulaNominas(bd As parlamentoEntities, hon As NOMINAS, Lista As List(Of NOMINATRABAJADORCABECERA))
        For Each pp In Lista
            ' Payslips already accumulated are skipped, so neither their counts nor their
            ' loans change a second time.
            If Not pp.ACUMULADA Then
                pp.ACUMULADA = True

                If pp.PERSONAS.FECHACUMPLIMIENTOTRIENIO.HasValue Then
                    ' Only a three-year date inside the payroll's own period, ends included,
                    ' counts, and only on a payroll of type "SEGURIDAD SOCIAL". The date is
                    ' then moved forward, so accumulating again over the same period finds no
                    ' match and does not count twice.
                    If pp.PERSONAS.FECHACUMPLIMIENTOTRIENIO.Value >= hon.FECHAINICIO.Value And pp.PERSONAS.FECHACUMPLIMIENTOTRIENIO.Value <= hon.FECHAFIN.Value And hon.ENUMERACIONES1.DESCRIPCION = "SEGURIDAD SOCIAL" Then
                        Dim categoria As String = bd.ENUMERACIONES.First(Function(x) x.IDENUMERACION = pp.PERSONAS.IDGRUPOFUNCIONARIO).DESCRIPCION.Trim
                        ' Roman group names become letters before the Select Case below.
                        ' Categories with no case there, such as A, C or D, still get their
                        ' date moved but no count raised.
                        If categoria = "I" Then categoria = "A"
                        If categoria = "II" Then categoria = "B"
                        If categoria = "III" Then categoria = "C"
                        If categoria = "IV" Then categoria = "D"
                        If categoria = "V" Then categoria = "E"
                        ' The date moves three years for every matching category, whether or
                        ' not a count is raised below.
                        pp.PERSONAS.FECHACUMPLIMIENTOTRIENIO = DateAdd(DateInterval.Year, 3, pp.PERSONAS.FECHACUMPLIMIENTOTRIENIO.Value)

                        ' Each matching category raises both of its counters by one.
                        Select Case categoria
                            Case "A1"
                                pp.PERSONAS.TRIENIOSPARLAMENTOA1 += 1
                                pp.PERSONAS.TRIENIOSPARLAMENTOA1A += 1
                            Case "A2"
                                pp.PERSONAS.TRIENIOSPARLAMENTOA2 += 1
                                pp.PERSONAS.TRIENIOSPARLAMENTOA2A += 1
                            Case "B"
                                pp.PERSONAS.TRIENIOSPARLAMENTOB += 1
                                pp.PERSONAS.TRIENIOSPARLAMENTOBA += 1
                            Case "C1"
                                pp.PERSONAS.TRIENIOSPARLAMENTOC1 += 1
                                pp.PERSONAS.TRIENIOSPARLAMENTOC1A += 1
                            Case "C2"
                                pp.PERSONAS.TRIENIOSPARLAMENTOC2 += 1
                                pp.PERSONAS.TRIENIOSPARLAMENTOC2A += 1
                            Case "E"
                                pp.PERSONAS.TRIENIOSPARLAMENTOE += 1
                                pp.PERSONAS.TRIENIOSPARLAMENTOEA += 1
                        End Select

                    End If
                End If

                ' Only the first loan with a repayment for this payroll's year and month is
                ' marked, and only its first such repayment, again only on "SEGURIDAD SOCIAL"
                ' payrolls.
                If pp.PERSONAS.PRESTAMOS.Any(Function(x) x.AMORTIZACIONESPRESTAMOS.Any(Function(y) y.AÑO = pp.NOMINAS.AÑO And y.MES = pp.NOMINAS.MES)) And hon.ENUMERACIONES1.DESCRIPCION = "SEGURIDAD SOCIAL" Then
                    Dim Prestamo As bdParlamento.PRESTAMOS = pp.PERSONAS.PRESTAMOS.First(Function(x) x.AMORTIZACIONESPRESTAMOS.Any(Function(y) y.AÑO = pp.NOMINAS.AÑO And y.MES = pp.NOMINAS.MES))
                    Dim Amor As bdParlamento.AMORTIZACIONESPRESTAMOS = Prestamo.AMORTIZACIONESPRESTAMOS.Where(Function(y) y.AÑO = pp.NOMINAS.AÑO And y.MES = pp.NOMINAS.MES).First
                    Amor.AMORTIZADO = True
                End If

            End If

        Next

        bd.SaveChanges()

        'una vez acumulada verifica si es la ultima nomina para cerrarla
        Dim contador As Integer
        ' The count runs against the database after saving. It covers every payslip of the
        ' payroll whatever the type filter, and leaves out deputy settlement rows.
        contador = bd.NOMINATRABAJADORCABECERA.Count(Function(x) x.IDNOMINA = hon.IDNOMINAS And x.ACUMULADA = False And x.ESLIQUIDACIONDIPUTADO = False)
        If contador = 0 Then
            'marca nomina como ya acumulada
            hon.IDSITUACIONNOMINA = bd.ENUMERACIONES.Where(Function(x) x.CODIGO = "SITNOM.ACUMULADA").First.IDENUMERACION
            bd.SaveChanges()
        End If
    End Sub

    Public Sub CopiarIncidencias(bd As parlamentoEntities, IdNominaActual As Integer, IdNominaDestino As Integer, ListaIncidencias As List(Of INCIDENCIAS))
        Try
            Dim NominaDestino = (From N In bd.NOMINAS Where N.IDNOMINAS = IdNominaDestino).First

            ' The selected entities themselves become the new rows. After each save they carry the
            ' destination values, and the next destination re-adds them from there.
            For Each Incidencia In ListaIncidencias
                ' The state change must come before the key and foreign-key edits, because
                ' ObjectContext rejects changes to the key of an Unchanged entity. Marking the
                ' entity Added makes SaveChanges insert a new row, and the source row in the
                ' database is left as it is.
                bd.ObjectStateManager.ChangeObjectState(Incidencia, EntityState.Added)

                ' The IDNOMINACABECERA link is not carried into the copy.
                Incidencia.IDNOMINACABECERA = Nothing
                Incidencia.IDNOMINA = IdNominaDestino
                Incidencia.MESNOMINA = NominaDestino.MES
                Incidencia.AÑONOMINA = NominaDestino.AÑO
                ' The key is reset so the inserted row does not reuse the source entry's key.
                Incidencia.IDINCIDENCIA = 0
            Next

            bd.SaveChanges()

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>J09: incidences of payroll ion (concept ceg) from a ";" file: NIF;quantity;amount[;text;SI/NO normal;SI/NO social security]; the form values as arguments; unknown NIFs go to Aviso. Not saved.</summary>
    Public Function IncorporaIncidencias(bd As parlamentoEntities, reader As IO.TextReader, ion As Integer, nom As NOMINAS, ceg As CONCEPTOSGENERALES, IdConcepto As Object, Texto As Object, NominaNormal As Object,
                                         NominaSeguridadSocial As Object, CotizaSeguridadSocial As Object, SustituyeConcepto As Object, IRPFFicha As Object, Aviso As Action(Of String)) As List(Of INCIDENCIAS)
        Dim incidenciasI As New List(Of INCIDENCIAS)
        Dim linea2 As String = ""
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
                    i.IDCONCEPTONOMINA = IdConcepto
                    ' Every line needs at least three fields; a shorter line throws and
                    ' stops the import. Quantity and amount are converted from text by the
                    ' current culture's rules.
                    i.CANTIDAD = campos(1)
                    i.IMPORTE = campos(2)
                    If Texto IsNot Nothing Then
                        i.TEXTO = Texto
                    End If
                    If NominaNormal IsNot Nothing Then
                        i.NOMINANORMAL = NominaNormal
                    End If
                    If NominaSeguridadSocial IsNot Nothing Then
                        i.NOMINASEGURIDADSOCIAL = NominaSeguridadSocial
                    End If
                    If CotizaSeguridadSocial IsNot Nothing Then
                        i.COTIZASEGURIDADSOCIAL = CotizaSeguridadSocial
                    End If
                    If SustituyeConcepto IsNot Nothing Then
                        i.SUSTITUYECONCEPTO = SustituyeConcepto
                    End If
                    ' IRPFFICHA starts True and only follows the check box when the
                    ' concept has COTIZAIRPF set; for other concepts it stays True.
                    If ceg.COTIZAIRPF = True Then
                        If IRPFFicha = True Then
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
                    Aviso("PERSONA NO ENCONTRADA EN LA BD: " & iop)
                End If
            End If
        End While
        Return incidenciasI
    End Function

    ''' <summary>J10: strike hours of payroll idNomina from a ";" file (NIF in field 2, date in 3, hours in 4); unknown NIFs go to Aviso. Not saved.</summary>
    Public Sub IncorporaHuelgas(bd1 As parlamentoEntities, idNomina As Integer, fichero As IO.TextReader, Aviso As Action(Of String))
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
                    Aviso(nif)

                End If
            End If
        End While
    End Sub

    ''' <summary>
    ''' Copies every listed incidence to one person in one destination payroll, taking month and
    ''' year from that payroll, and saves once.
    ''' </summary>
    Public Sub CopiarIncidenciasAPersonas(bd As bdParlamento.parlamentoEntities, IdNominaActual As Integer, IdNominaDestino As Integer, ListaIncidencias As List(Of bdParlamento.INCIDENCIAS), IDPERSONA As Integer)
        Try
            Dim NominaDestino As bdParlamento.NOMINAS = (From x In bd.NOMINAS
                               Where x.IDNOMINA = IdNominaDestino).First
            For Each Incidencia As bdParlamento.INCIDENCIAS In ListaIncidencias
                ' The state must be Added before the key is reset, since the context rejects key
                ' changes on unchanged tracked entities. The listed objects themselves are
                ' re-added, so after the loop they hold the last destination and person.
                bd.ObjectStateManager.ChangeObjectState(Incidencia, EntityState.Added)
                Incidencia.IDNOMINACABECERA = Nothing
                Incidencia.IDNOMINA = IdNominaDestino
                Incidencia.MESNOMINA = NominaDestino.MES
                Incidencia.AÑONOMINA = NominaDestino.AÑO
                Incidencia.IDINCIDENCIA = 0
                Incidencia.IDPERSONA = IDPERSONA
            Next
            bd.SaveChanges()
        Catch ex As Exception
            ' Only the message reaches the caller, which shows it in an error box.
            Throw New Exception(ex.Message)
        End Try
    End Sub

End Module
