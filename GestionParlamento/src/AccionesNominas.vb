Imports bdParlamento
Imports DevExpress.Spreadsheet
Imports System.Drawing

''' <summary>
''' Job logic of the payroll screens, moved unchanged out of them so it runs without WPF:
''' accumulation (ucAcumulaNomina.Acumula), copy of incidences (ucCopiasIncidencias, ucCopiasIncidenciasAPersonas), file imports
''' (ucIncidenciaDesdeFichero, ucIncorporaHuelga: their message boxes come in as Aviso). Later (tests): ucRegularizacionNomina, ucVuelcaProductividad,
''' ucComparaNominas' comparison, ucCalculoProductividad's sheet.
''' </summary>
Public Module AccionesNominas

    ''' <summary>Marks the chosen payslips of payroll hon accumulated (seniority counters, loan instalments) and closes the payroll when none is left.</summary>
    Public Sub AcumulaNominas(bd As parlamentoEntities, hon As NOMINAS, Lista As List(Of NOMINATRABAJADORCABECERA))
        ' Payslips already flagged ACUMULADA are passed over, so a second call with the same list
        ' adds no further triennium and marks no further instalment. Nothing reaches the database
        ' until the SaveChanges after the loop, so a failure part-way leaves every change of the
        ' run pending in bd.
        For Each pp In Lista
            If Not pp.ACUMULADA Then
                pp.ACUMULADA = True

                If pp.PERSONAS.FECHACUMPLIMIENTOTRIENIO.HasValue Then
                    ' A triennium is counted only when the due date lies within the payroll's
                    ' FECHAINICIO to FECHAFIN, both ends included, and hon's ENUMERACIONES1
                    ' description is "SEGURIDAD SOCIAL". Persons with no due date are skipped. And
                    ' does not short-circuit, so whenever a due date exists both hon dates must
                    ' have values, or .Value throws.
                    If pp.PERSONAS.FECHACUMPLIMIENTOTRIENIO.Value >= hon.FECHAINICIO.Value And pp.PERSONAS.FECHACUMPLIMIENTOTRIENIO.Value <= hon.FECHAFIN.Value And hon.ENUMERACIONES1.DESCRIPCION = "SEGURIDAD SOCIAL" Then
                        ' The category is the trimmed description of the ENUMERACIONES row whose
                        ' id is the person's IDGRUPOFUNCIONARIO. First throws if no such row
                        ' exists, which ends the call with nothing saved.
                        Dim categoria As String = bd.ENUMERACIONES.First(Function(x) x.IDENUMERACION = pp.PERSONAS.IDGRUPOFUNCIONARIO).DESCRIPCION.Trim
                        ' Roman-numeral descriptions are mapped to letters before the Select Case,
                        ' so "III" is counted as "C". Descriptions already in letter-and-digit
                        ' form, such as "A2" or "C1", pass through unchanged.
                        If categoria = "I" Then categoria = "A"
                        If categoria = "II" Then categoria = "B"
                        If categoria = "III" Then categoria = "C"
                        If categoria = "IV" Then categoria = "D"
                        If categoria = "V" Then categoria = "E"
                        ' The due date moves three years ahead whatever the category. A due date
                        ' in month 5 of year Y is next counted by the payroll that covers month 5
                        ' of year Y+3. A category with no Case below still gets this advance, but
                        ' no counter.
                        pp.PERSONAS.FECHACUMPLIMIENTOTRIENIO = DateAdd(DateInterval.Year, 3, pp.PERSONAS.FECHACUMPLIMIENTOTRIENIO.Value)

                        ' Each listed category raises two counters by one: the plain counter and
                        ' its A-suffixed pair. For example, a "C1" person gets both
                        ' TRIENIOSPARLAMENTOC1 and TRIENIOSPARLAMENTOC1A incremented.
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

                ' The instalment is matched by the year and month of the payslip's own payroll
                ' (pp.NOMINAS), while the type test is made on hon. Only the first loan with an
                ' instalment that month, and only its first such instalment, is marked AMORTIZADO.
                ' At most one instalment is marked per payslip.
                If pp.PERSONAS.PRESTAMOS.Any(Function(x) x.AMORTIZACIONESPRESTAMOS.Any(Function(y) y.AÑO = pp.NOMINAS.AÑO And y.MES = pp.NOMINAS.MES)) And hon.ENUMERACIONES1.DESCRIPCION = "SEGURIDAD SOCIAL" Then
                    Dim Prestamo As bdParlamento.PRESTAMOS = pp.PERSONAS.PRESTAMOS.First(Function(x) x.AMORTIZACIONESPRESTAMOS.Any(Function(y) y.AÑO = pp.NOMINAS.AÑO And y.MES = pp.NOMINAS.MES))
                    Dim Amor As bdParlamento.AMORTIZACIONESPRESTAMOS = Prestamo.AMORTIZACIONESPRESTAMOS.Where(Function(y) y.AÑO = pp.NOMINAS.AÑO And y.MES = pp.NOMINAS.MES).First
                    Amor.AMORTIZADO = True
                End If

            End If

        Next

        ' The changes are saved before counting because the Count below is a database query.
        ' Without the save it would still see this list's payslips as not accumulated, and the
        ' payroll would not close.
        bd.SaveChanges()

        'una vez acumulada verifica si es la ultima nomina para cerrarla
        Dim contador As Integer
        ' Deputies' liquidation payslips are left out of the count, so pending liquidations do not
        ' keep the payroll open. A result of zero means every ordinary payslip of hon is
        ' accumulated, including those done in earlier calls.
        contador = bd.NOMINATRABAJADORCABECERA.Count(Function(x) x.IDNOMINA = hon.IDNOMINAS And x.ACUMULADA = False And x.ESLIQUIDACIONDIPUTADO = False)
        If contador = 0 Then
            'marca nomina como ya acumulada
            hon.IDSITUACIONNOMINA = bd.ENUMERACIONES.Where(Function(x) x.CODIGO = "SITNOM.ACUMULADA").First.IDENUMERACION
            ' This second save stores only the new IDSITUACIONNOMINA. The First in the line above
            ' throws if the SITNOM.ACUMULADA code is missing, and by then the payslips have
            ' already been saved.
            bd.SaveChanges()
        End If
    End Sub

    ''' <summary>
    ''' Turns the given incidences into new rows of payroll IdNominaDestino. Each entity is switched
    ''' to Added and retargeted, so the source rows stay in the database as they were and the
    ''' in-memory objects become the copies. The list must hold entities tracked by bd, because
    ''' ChangeObjectState works only on objects the state manager knows.
    ''' </summary>
    Public Sub CopiarIncidencias(bd As parlamentoEntities, IdNominaActual As Integer, IdNominaDestino As Integer, ListaIncidencias As List(Of INCIDENCIAS))
        Try
            ' First throws when the destination payroll does not exist. Like any other error in
            ' the block, the Catch rethrows it as a plain Exception that keeps only the message,
            ' losing the original type and stack trace.
            Dim NominaDestino = (From N In bd.NOMINAS Where N.IDNOMINAS = IdNominaDestino).First

            For Each Incidencia In ListaIncidencias
                ' The state change comes before the edits, so the assignments below are recorded
                ' on an entity the context will insert rather than update.
                bd.ObjectStateManager.ChangeObjectState(Incidencia, EntityState.Added)

                ' The copy is detached from the payslip header it had in the source payroll. Its
                ' payroll id, month and year are then taken from the destination.
                Incidencia.IDNOMINACABECERA = Nothing
                Incidencia.IDNOMINA = IdNominaDestino
                Incidencia.MESNOMINA = NominaDestino.MES
                Incidencia.AÑONOMINA = NominaDestino.AÑO
                ' The destination payroll's dates, by which the engine takes the incidence
                Incidencia.FECHAINICIO = NominaDestino.FECHAINICIO
                Incidencia.FECHAFIN = NominaDestino.FECHAFIN
                ' The key is reset so the inserted row does not carry the source row's
                ' IDINCIDENCIA.
                Incidencia.IDINCIDENCIA = 0
            Next

            ' A single SaveChanges inserts all copies together. It runs in one transaction, so a
            ' failure on any copy inserts none.
            bd.SaveChanges()

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>Incidences of payroll ion (concept ceg) from a ";" file: NIF;quantity;amount[;text;SI/NO normal;SI/NO social security]; the form values as arguments; unknown NIFs go to Aviso. Not saved.</summary>
    Public Function IncorporaIncidencias(bd As parlamentoEntities, reader As IO.TextReader, ion As Integer, nom As NOMINAS, ceg As CONCEPTOSGENERALES, IdConcepto As Object, Texto As Object, NominaNormal As Object,
                                         NominaSeguridadSocial As Object, CotizaSeguridadSocial As Object, SustituyeConcepto As Object, IRPFFicha As Object, Aviso As Action(Of String)) As List(Of INCIDENCIAS)
        ' incidenciasI collects, in file order, only the incidences actually created, so the
        ' caller can show or count what the file produced. Unknown NIFs and zero-value lines are
        ' not in it.
        Dim incidenciasI As New List(Of INCIDENCIAS)
        Dim linea2 As String = ""
        ' The loop runs until ReadLine returns Nothing at the end of the reader. An empty line
        ' yields a single empty field and is reported through Aviso like an unknown NIF, unless
        ' some person has a blank NIF.
        While linea2 IsNot Nothing
            linea2 = reader.ReadLine()
            If linea2 IsNot Nothing Then
                ' Fields are split on ";" with no quoting, so a text field that contains ";"
                ' shifts every later field.
                Dim campos As String() = linea2.Split(";")
                Dim iop As String = campos(0)
                ' The NIF is compared trimmed on both sides, so a file value with trailing spaces
                ' still matches. Any followed by First makes two queries per line.
                If bd.PERSONAS.Any(Function(x) x.NIF.Trim = iop.Trim) Then
                    Dim per As PERSONAS = (From x In bd.PERSONAS Where x.NIF.Trim = iop.Trim).First
                    Dim i As New INCIDENCIAS
                    ' ion sets the payroll id, while year, month and dates come from nom, so the
                    ' caller must pass the same payroll in both.
                    i.IDNOMINA = ion
                    ' IRPFFICHA starts True and changes only when concept ceg has COTIZAIRPF set;
                    ' it then follows the IRPFFicha argument.
                    i.IRPFFICHA = True
                    i.AÑONOMINA = nom.AÑO
                    i.MESNOMINA = nom.MES
                    i.IDCONCEPTOSGENERALES = IdConcepto
                    i.FECHAINICIO = nom.FECHAINICIO
                    i.FECHAFIN = nom.FECHAFIN
                    ' Quantity and amount are converted implicitly from text using the current
                    ' culture, so the file's decimal separator must match it. A non-numeric value,
                    ' or a line with fewer than three fields, throws and stops the import.
                    ' Incidences already attached to persons stay pending in bd.
                    i.CANTIDAD = campos(1)
                    i.IMPORTE = campos(2)
                    ' The form values are applied only when they are given (not Nothing). The
                    ' optional file fields read afterwards override TEXTO, NOMINANORMAL and
                    ' NOMINASEGURIDADSOCIAL line by line.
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
                    If ceg.COTIZAIRPF = True Then
                        ' IRPFFicha is an Object compared late-bound with True. Nothing or False
                        ' gives False, so for a concept that pays IRPF with no form value given,
                        ' IRPFFICHA ends False.
                        If IRPFFicha = True Then
                            i.IRPFFICHA = True
                        Else
                            i.IRPFFICHA = False
                        End If
                    End If
                    ' The fourth field overrides the text only when it exists and is not empty. A
                    ' line such as "NIF;1;50;" keeps the form text.
                    If campos.Length > 3 Then
                        If campos(3) <> "" Then
                            i.TEXTO = campos(3)
                        End If
                    End If
                    If campos.Length > 4 Then
                        If campos(4) <> "" Then
                            ' Only the exact strings "SI" and "NO" count: the test is
                            ' case-sensitive and untrimmed, so "si" or "SI " leaves the form value
                            ' in place.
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
                    ' A line is kept only when quantity times amount is not zero; "…;0;150" or
                    ' "…;2;0" creates nothing. Adding the incidence to per.INCIDENCIAS makes bd
                    ' track it through the relationship, so the caller's SaveChanges inserts it.
                    If i.CANTIDAD * i.IMPORTE <> 0 Then
                        per.INCIDENCIAS.Add(i)
                        incidenciasI.Add(i)
                    End If
                Else
                    ' The missing person is reported and the import goes on with the next line.
                    Aviso("PERSONA NO ENCONTRADA EN LA BD: " & iop)
                End If
            End If
        End While
        Return incidenciasI
    End Function

    ''' <summary>Strike hours of payroll idNomina from a ";" file (NIF in field 2, date in 3, hours in 4); unknown NIFs go to Aviso. Not saved.</summary>
    Public Sub IncorporaHuelgas(bd1 As parlamentoEntities, idNomina As Integer, fichero As IO.TextReader, Aviso As Action(Of String))
        Dim str As String = ""

        Dim split As String()
        Dim nif As String

        While str IsNot Nothing
            str = fichero.ReadLine

            If str IsNot Nothing Then
                ' Each line needs at least four ";" fields. Field 0 is not read, field 1 holds the
                ' NIF, field 2 the day and field 3 the hours. A shorter line throws
                ' IndexOutOfRangeException and stops the import, with earlier changes left pending
                ' in bd.
                split = str.Split(";")

                nif = split(1).Trim

                ' Unlike IncorporaIncidencias, only the file side of the NIF is trimmed, so a
                ' stored NIF with spaces is not found and is sent to Aviso.
                If bd1.PERSONAS.Any(Function(x) x.NIF = nif) Then

                    Dim persona As PERSONAS = bd1.PERSONAS.First(Function(x) x.NIF = nif)
                    ' An existing strike is matched as a single-day record whose start and end
                    ' both equal the file's day, with the text converted to a date using the
                    ' current culture. A match is updated in place, so importing the same file
                    ' twice does not duplicate strikes.
                    If persona.HUELGAS.Any(Function(x) x.FECHAINICIO = split(2) AndAlso x.FECHAFIN = split(2)) Then

                        Dim huelga As HUELGAS = persona.HUELGAS.First(Function(x) x.FECHAINICIO = split(2) AndAlso x.FECHAFIN = split(2))
                        ' Reassigning the same day changes nothing. What an update really changes
                        ' are the hours, the payroll links and the two flags.
                        huelga.FECHAINICIO = split(2)
                        huelga.FECHAFIN = split(2)
                        ' Hours become 2 whenever the hours field contains the character "2", and
                        ' 0 otherwise. So "2" or "2,00" give 2, while "1" or an empty field give
                        ' 0.
                        If split(3).Contains("2") Then
                            huelga.HORAS = 2
                        Else
                            huelga.HORAS = 0
                        End If
                        ' The imported payroll is both the payroll the strike applies to and the
                        ' payroll its data came from.
                        huelga.IDNOMINAAPLICACION = idNomina
                        huelga.IDNOMINAORIGENDATOS = idNomina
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
                        ' The new strike is added through the person's HUELGAS collection, so bd
                        ' inserts it when the caller saves.
                        persona.HUELGAS.Add(nuevahuelga)

                    End If

                Else
                    ' Aviso receives the bare trimmed NIF, with no message text around it.
                    Aviso(nif)

                End If
            End If
        End While
    End Sub

    ''' <summary>
    ''' Does the same copy as CopiarIncidencias, but also reassigns each copy to person IDPERSONA.
    ''' Incidences taken from several people therefore all end up on that one person in the
    ''' destination payroll. The entities must be tracked by bd, and only the message of any error
    ''' survives the rethrow.
    ''' </summary>
    Public Sub CopiarIncidenciasAPersonas(bd As bdParlamento.parlamentoEntities, IdNominaActual As Integer, IdNominaDestino As Integer, ListaIncidencias As List(Of bdParlamento.INCIDENCIAS), IDPERSONA As Integer)
        Try
            Dim NominaDestino As bdParlamento.NOMINAS = (From x In bd.NOMINAS
                               Where x.IDNOMINAS = IdNominaDestino).First
            For Each Incidencia As bdParlamento.INCIDENCIAS In ListaIncidencias
                bd.ObjectStateManager.ChangeObjectState(Incidencia, EntityState.Added)
                Incidencia.IDNOMINACABECERA = Nothing
                Incidencia.IDNOMINA = IdNominaDestino
                Incidencia.MESNOMINA = NominaDestino.MES
                Incidencia.AÑONOMINA = NominaDestino.AÑO
                ' The destination payroll's dates, by which the engine takes the incidence
                Incidencia.FECHAINICIO = NominaDestino.FECHAINICIO
                Incidencia.FECHAFIN = NominaDestino.FECHAFIN
                Incidencia.IDINCIDENCIA = 0
                ' The person is set after the state change, so the inserted row carries IDPERSONA
                ' instead of the source person.
                Incidencia.IDPERSONA = IDPERSONA
            Next
            bd.SaveChanges()
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>ucRegularizacionNomina.Regularizar_ItemClick: the incidences regularising payroll IDNominaOrigen against its closing payroll, in IDNominaDestino; saved. Cadena: the worker being processed.</summary>
    Public Function RegularizaNomina(bd As parlamentoEntities, IDNominaOrigen As Integer, IDNominaDestino As Integer, ByRef Cadena As String) As List(Of INCIDENCIAS)
        ' Every incidence created below is added both to bd and to listaincidencias. That list
        ' receives the destination dates at the end and is returned after a single SaveChanges.
        Dim listaincidencias As New List(Of INCIDENCIAS)
        ' Only workers whose IDMUTUA is the "MUT.SS" enumeration are regularised. First throws if
        ' that code, TIPONOM.S, or either concept name below is missing, before anything is
        ' deleted or created.
        Dim idTipoMutualidadSS As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "MUT.SS").IDENUMERACION
        ' listaSSTrabajador holds the origin payroll's ordinary payslips with social security
        ' above zero. They are loaded with their lines and concepts, so the sums below run in
        ' memory.
        Dim listaSSTrabajador As List(Of NOMINATRABAJADORCABECERA) = bd.NOMINATRABAJADORCABECERA.Include("NOMINATRABAJADORLINEA.CONCEPTOSGENERALES").Where(Function(x) x.IDNOMINA = IDNominaOrigen AndAlso (x.ESLIQUIDACIONDIPUTADO = False) AndAlso x.TOTALSEGURIDADSOCIAL > 0 AndAlso x.PERSONAS.IDMUTUA = idTipoMutualidadSS).ToList
        Dim idTipoTipoNominaAdelanto As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPONOM.S").IDENUMERACION
        Dim idConceptoReduccionCuota As Integer = bd.CONCEPTOSGENERALES.First(Function(X) X.NOMBRE = "PREECOITACOM").IDCONCEPTOSGENERALES
        ' Both concept ids are looked up by NOMBRE. idConceptoReduccionCuotaTelevenda decides
        ' whether the per-concept IT part runs. Both ids are left out when the second loop counts
        ' lines.
        Dim idConceptoReduccionCuotaTelevenda As Integer = bd.CONCEPTOSGENERALES.First(Function(X) X.NOMBRE = "PREPORDIRREENIT").IDCONCEPTOSGENERALES

        ' TotalCabeceraImpar and TotalLineasImpar hold the PREPORDIRREENIT amount of the monthly
        ' and the closing payslip of the current worker. Each is reassigned before it is read, so
        ' a value left over from a previous worker is never used.
        Dim TotalCabeceraPar As Double = 0
        Dim TotalCabeceraImpar As Double = 0
        Dim TotalLineasPar As Double = 0
        Dim TotalLineasImpar As Double = 0

        Dim numAnyoDevengoOrigen As Integer
        Dim numMesDevengoOrigen As Integer

        ' nominaorigen is read by IDNominaDestino. Its month, year and dates go on every incidence
        ' created. The origin payroll only supplies the month and year used to find the closing
        ' payslips.
        Dim nominaorigen As NOMINAS = bd.NOMINAS.First(Function(x) x.IDNOMINAS = IDNominaDestino)
        '1ero leo la nomina origen para obtener mes y año origen
        With bd.NOMINAS.First(Function(x) x.IDNOMINAS = IDNominaOrigen)
            numMesDevengoOrigen = .MES
            numAnyoDevengoOrigen = .AÑO
        End With

        ' ''Luego procedo a borrar las incidencias creadas previamente por la regularización
        Dim incidenciasExistentes = bd.INCIDENCIAS.Where(Function(na) (na.IDNOMINA = IDNominaDestino And na.IDNOMINAORIGEN = IDNominaOrigen)).ToList
        ' Incidences an earlier run created for the same origin and destination are deleted first.
        ' Running the regularisation again therefore replaces them instead of adding duplicates.
        ' The deletes are stored only by the final SaveChanges.
        If incidenciasExistentes.Count > 0 Then
            For Each na In incidenciasExistentes
                bd.DeleteObject(na)
            Next
        End If

        ' "RESS" is the concept of the social security difference incidences; First throws if it
        ' does not exist.
        Dim conceptoExport = bd.CONCEPTOSGENERALES.First(Function(x) x.NOMBRE = "RESS")
        'incluimos la incidencia del adelanto S.S.

        'Leo todas las ssTrabajadores de la nómina de cierre
        Dim listaSSTrabajadorCierre As List(Of NOMINATRABAJADORCABECERA) = bd.NOMINATRABAJADORCABECERA.Include("NOMINATRABAJADORLINEA.CONCEPTOSGENERALES").Where(Function(x) x.NOMINAS.IDTIPO = idTipoTipoNominaAdelanto AndAlso x.NOMINAS.MES = numMesDevengoOrigen AndAlso x.NOMINAS.AÑO = numAnyoDevengoOrigen AndAlso x.ESLIQUIDACIONDIPUTADO = False AndAlso x.TOTALSEGURIDADSOCIAL > 0 AndAlso x.PERSONAS.IDMUTUA = idTipoMutualidadSS).ToList

        ' SUMACONCEPTO500IMPORTE is not stored: the band-500 amounts of the month's periods, as the SILTRA file sums them.
        For Each c In listaSSTrabajador.Concat(listaSSTrabajadorCierre)
            ' The closing list holds the payslips of every TIPONOM.S payroll of the origin's month
            ' and year, with the same filters. The band-500 sum is set on both lists before the
            ' loops because incConceptos compares it between the two payslips.
            c.SUMACONCEPTO500IMPORTE = c.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "500").Sum(Function(x) x.IMPORTE)
        Next

        ' listaCierre, importeCierre and importeMensualidad are shared by both loops. They are
        ' reused for different amounts: first the CM deduction totals, then single-concept
        ' retributions.
        Dim listaCierre As List(Of NOMINATRABAJADORCABECERA)
        Dim importeCierre As Double
        Dim importeMensualidad As Double

        For Each cabE In listaSSTrabajador
            ' Cadena is set to the worker before any of their figures are read. If an exception
            ' escapes, the caller still holds, through ByRef, the name of the worker being
            ' processed.
            Cadena = cabE.PERSONAS.APELLIDOSNOMBRE
            If (cabE.PERSONAS.TIPOPERSONALDESCRIPCION.Trim <> "ASIGNACION TEMPORAL") Then 'las asignaciones temporales que se sacan los recibos directamente en el siltra se hacen solo para un trabajador y no hay que buscar las incidencias o la cabecera de la mensualidad
                ' importeMensualidad is the worker's social security deduction on the monthly
                ' payslip: the sum of TOTALDEDUCCIONES over the lines whose concept TIPO is "CM".
                importeMensualidad = cabE.NOMINATRABAJADORLINEA.Where(Function(x) x.CONCEPTOSGENERALES.TIPO = "CM").Sum(Function(x) x.TOTALDEDUCCIONES)
                'Buscamos el trabajador en la nómina de cierre
                listaCierre = listaSSTrabajadorCierre.Where(Function(x) x.IDPERSONA = cabE.IDPERSONA).ToList
                If listaCierre.Count = 0 Then
                    importeCierre = 0
                Else
                    importeCierre = listaCierre.First.NOMINATRABAJADORLINEA.Where(Function(x) x.CONCEPTOSGENERALES.TIPO = "CM").Sum(Function(x) x.TOTALDEDUCCIONES)
                End If

                ' A RESS incidence needs three things: the worker is in the closing payroll, has
                ' earnings above zero there, and has a CM total that differs from the monthly one.
                ' AndAlso keeps First from running on an empty list.
                Dim incSS As Boolean = (importeCierre <> importeMensualidad) AndAlso listaCierre.Count > 0 AndAlso listaCierre.First.TOTALDEVENGADO > 0
                ' And and Or do not short-circuit in Visual Basic: the operands on listaCierre.First are only
                ' reached when the worker is in the closing payroll.
                Dim incConceptos As Boolean = listaCierre.Count > 0 AndAlso (cabE.PERIODOSSILTRA.Any(Function(x) x.TIPOPERIODOSTRAMOS.DESCRIPCION.Contains("Enfermedad")) Or cabE.PERIODOSSILTRA.Any(Function(x) x.TIPOPERIODOSTRAMOS.DESCRIPCION.Contains("Accidente")) Or (listaCierre.First.PERIODOSSILTRA.Any(Function(x) x.TIPOPERIODOSTRAMOS.DESCRIPCION.Contains("Enfermedad"))) Or (cabE.SUMACONCEPTO500IMPORTE <> listaCierre.First.SUMACONCEPTO500IMPORTE) Or (listaCierre.First.PERIODOSSILTRA.Any(Function(x) x.TIPOPERIODOSTRAMOS.DESCRIPCION.Contains("Accidente"))))
                ' Both conditions must hold. For example, monthly CM deductions of 300.00 and
                ' closing ones of 287.50 give an incidence with quantity 1 and amount -12.50. A
                ' difference with no sickness, accident or band-500 change creates nothing.
                If incSS And incConceptos Then
                    Dim inca As New INCIDENCIAS
                    inca.CONCEPTOSGENERALES = conceptoExport
                    inca.IDNOMINA = IDNominaDestino
                    inca.PERSONAS = cabE.PERSONAS
                    inca.MESNOMINA = nominaorigen.MES
                    inca.AÑONOMINA = nominaorigen.AÑO
                    inca.CANTIDAD = 1
                    ' The difference is closing minus monthly, rounded to two decimals with halves
                    ' rounded away from zero rather than to even.
                    inca.IMPORTE = Math.Round(importeCierre - importeMensualidad, 2, MidpointRounding.AwayFromZero)
                    inca.IRPF = 0
                    inca.IRPFFICHA = True
                    inca.IDNOMINAORIGEN = IDNominaOrigen
                    inca.NOMINASEGURIDADSOCIAL = True
                    inca.NOMINANORMAL = True
                    inca.SUSTITUYECONCEPTO = False
                    inca.COTIZASEGURIDADSOCIAL = False
                    bd.INCIDENCIAS.AddObject(inca)
                    listaincidencias.Add(inca)
                End If

                'comprobamos si en la nómina de devengo de cierre hay periodos, en caso de que no haya miramos si en la nómina de abono sí que los hay porque puede ser un trabajador reincorporado y en la nómina de devengo no hay periodos.
                Dim incConceptosPeriodos As Boolean = listaCierre.Count > 0 AndAlso (listaCierre.First.TOTALDEVENGADO > 0) AndAlso (cabE.PERIODOSSILTRA.Any(Function(x) x.TIPOPERIODOSTRAMOS.DESCRIPCION.Contains("Enfermedad")) Or cabE.PERIODOSSILTRA.Any(Function(x) x.TIPOPERIODOSTRAMOS.DESCRIPCION.Contains("Accidente")) Or listaCierre.First.PERIODOSSILTRA.Any(Function(x) x.TIPOPERIODOSTRAMOS.DESCRIPCION.Contains("Enfermedad")) Or listaCierre.First.PERIODOSSILTRA.Any(Function(x) x.TIPOPERIODOSTRAMOS.DESCRIPCION.Contains("Accidente")))
                ' incIT is true when either payslip carries PREPORDIRREENIT. Together with
                ' incConceptosPeriodos (closing payslip present with earnings, plus a sickness or
                ' accident period on either side), it opens the per-concept IT regularisation.
                Dim incIT As Boolean = cabE.NOMINATRABAJADORLINEA.Any(Function(x) x.IDCONCEPTOGENERAL = idConceptoReduccionCuotaTelevenda) Or (listaCierre.Count > 0 AndAlso listaCierre.First.NOMINATRABAJADORLINEA.Any(Function(x) x.IDCONCEPTOGENERAL = idConceptoReduccionCuotaTelevenda))
                If incIT And incConceptosPeriodos Then
                    If cabE.NOMINATRABAJADORLINEA.Any(Function(x) x.IDCONCEPTOGENERAL = idConceptoReduccionCuotaTelevenda) Then
                        ' TotalCabeceraImpar is the monthly payslip's PREPORDIRREENIT retribution
                        ' and TotalLineasImpar the closing one's, each 0 when the concept is
                        ' absent. The concept lines are compared only when these two differ.
                        TotalCabeceraImpar = cabE.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = idConceptoReduccionCuotaTelevenda).TOTALRETRIBUCIONES
                    Else
                        TotalCabeceraImpar = 0
                    End If
                    If listaCierre IsNot Nothing AndAlso listaCierre.First.NOMINATRABAJADORLINEA.Any(Function(x) x.IDCONCEPTOGENERAL = idConceptoReduccionCuotaTelevenda) Then
                        TotalLineasImpar = listaCierre.First.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = idConceptoReduccionCuotaTelevenda).TOTALRETRIBUCIONES
                    Else
                        TotalLineasImpar = 0
                    End If

                    If TotalCabeceraImpar <> TotalLineasImpar Then
                        ' Each non-zero monthly line whose concept description contains "PRODUC"
                        ' or "SOCIA", and which has no extra pay, gets closing minus monthly for
                        ' the same concept. The closing side counts as 0 when the concept is
                        ' missing there. For example, monthly 400.00 and closing 250.00 give
                        ' -150.00.
                        For Each Concep In cabE.NOMINATRABAJADORLINEA.Where(Function(x) x.TOTALRETRIBUCIONES <> 0).ToList
                            If Concep.CONCEPTOSGENERALES.DESCRIPCION.Contains("PRODUC") Or Concep.CONCEPTOSGENERALES.DESCRIPCION.Contains("SOCIA") Then
                                'Buscamos el mismo concepto
                                If Concep.CONCEPTOSGENERALES.EXTRA = False Then
                                    'se trata de un concepto que no tiene paga extra 
                                    importeMensualidad = Concep.TOTALRETRIBUCIONES
                                    importeCierre = 0
                                    If listaCierre.First.NOMINATRABAJADORLINEA.Any(Function(x) x.IDCONCEPTOGENERAL = Concep.IDCONCEPTOGENERAL) Then
                                        importeCierre = listaCierre.First.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = Concep.IDCONCEPTOGENERAL).TOTALRETRIBUCIONES
                                    End If

                                    If ((importeCierre <> importeMensualidad) And listaCierre.Count > 0) Then
                                        Dim inca As New INCIDENCIAS
                                        inca.CONCEPTOSGENERALES = Concep.CONCEPTOSGENERALES
                                        inca.TEXTO = "REGULARIZACION IT MES ANTERIOR"
                                        inca.IDNOMINA = IDNominaDestino
                                        inca.PERSONAS = cabE.PERSONAS
                                        inca.MESNOMINA = nominaorigen.MES
                                        inca.AÑONOMINA = nominaorigen.AÑO
                                        inca.CANTIDAD = 1
                                        inca.IMPORTE = Math.Round(importeCierre - importeMensualidad, 2, MidpointRounding.AwayFromZero)
                                        inca.IRPF = 0
                                        inca.IRPFFICHA = True
                                        inca.IDNOMINAORIGEN = IDNominaOrigen
                                        inca.NOMINASEGURIDADSOCIAL = True
                                        inca.NOMINANORMAL = True
                                        inca.SUSTITUYECONCEPTO = False
                                        inca.COTIZASEGURIDADSOCIAL = False
                                        bd.INCIDENCIAS.AddObject(inca)
                                        listaincidencias.Add(inca)
                                    End If

                                End If

                            End If
                        Next

                        ' When the closing payslip lacks PREPORDIRREENIT, its own PRODUC/SOCIA
                        ' lines are walked too. Each is compared with the monthly amount of the
                        ' same concept, or 0 if absent; a closing 250.00 with no monthly line
                        ' gives +250.00.
                        If TotalLineasImpar = 0 Then
                            For Each Concep In listaCierre.First.NOMINATRABAJADORLINEA.Where(Function(x) x.TOTALRETRIBUCIONES <> 0).ToList
                                If Concep.CONCEPTOSGENERALES.DESCRIPCION.Contains("PRODUC") Or Concep.CONCEPTOSGENERALES.DESCRIPCION.Contains("SOCIA") Then
                                    If Concep.CONCEPTOSGENERALES.EXTRA = False Then
                                        'se trata de un concepto que no tiene paga extra 
                                        importeCierre = Concep.TOTALRETRIBUCIONES
                                        importeMensualidad = 0
                                        If cabE.NOMINATRABAJADORLINEA.Any(Function(x) x.IDCONCEPTOGENERAL = Concep.IDCONCEPTOGENERAL) Then
                                            importeMensualidad = cabE.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = Concep.IDCONCEPTOGENERAL).TOTALRETRIBUCIONES
                                        End If

                                        If ((importeCierre <> importeMensualidad) And listaCierre.Count > 0) Then
                                            Dim inca As New INCIDENCIAS
                                            inca.CONCEPTOSGENERALES = Concep.CONCEPTOSGENERALES
                                            inca.TEXTO = "REGULARIZACION IT MES ANTERIOR"
                                            inca.IDNOMINA = IDNominaDestino
                                            inca.PERSONAS = cabE.PERSONAS
                                            inca.MESNOMINA = nominaorigen.MES
                                            inca.AÑONOMINA = nominaorigen.AÑO
                                            inca.CANTIDAD = 1
                                            inca.IMPORTE = Math.Round(importeCierre - importeMensualidad, 2, MidpointRounding.AwayFromZero)
                                            inca.IRPF = 0
                                            inca.IRPFFICHA = True
                                            inca.IDNOMINAORIGEN = IDNominaOrigen
                                            inca.NOMINASEGURIDADSOCIAL = True
                                            inca.NOMINANORMAL = True
                                            inca.SUSTITUYECONCEPTO = False
                                            inca.COTIZASEGURIDADSOCIAL = False
                                            bd.INCIDENCIAS.AddObject(inca)
                                            listaincidencias.Add(inca)

                                        End If

                                    End If

                                End If
                            Next

                        End If

                        'BUSCAMOS EL CONCEPTO INSS TELEVENTA, siempre que no hay primer parte hay que restar el concepto de reduccion cuota
                        If TotalCabeceraImpar = 0 Then
                            ' This runs only when the monthly payslip lacks PREPORDIRREENIT.
                            ' Because the two totals differ, the closing payslip must carry it, so
                            ' this First finds a line. The incidence repeats the closing amount in
                            ' full.
                            importeCierre = listaCierre.First.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = idConceptoReduccionCuotaTelevenda).TOTALRETRIBUCIONES
                            importeMensualidad = 0
                            If (importeCierre <> importeMensualidad) And listaCierre.Count > 0 Then
                                Dim incaReduc As New INCIDENCIAS
                                Dim concepto As CONCEPTOSGENERALES = bd.CONCEPTOSGENERALES.First(Function(x) x.IDCONCEPTOSGENERALES = idConceptoReduccionCuotaTelevenda)
                                incaReduc.CONCEPTOSGENERALES = concepto
                                incaReduc.TEXTO = "REGULARIZACION IT MES ANTERIOR"
                                incaReduc.IDNOMINA = IDNominaDestino
                                incaReduc.PERSONAS = cabE.PERSONAS
                                incaReduc.MESNOMINA = nominaorigen.MES
                                incaReduc.AÑONOMINA = nominaorigen.AÑO
                                incaReduc.CANTIDAD = 1
                                incaReduc.IMPORTE = Math.Round(importeCierre - importeMensualidad, 2, MidpointRounding.AwayFromZero)
                                incaReduc.IRPF = 0
                                incaReduc.IRPFFICHA = True
                                incaReduc.IDNOMINAORIGEN = IDNominaOrigen
                                incaReduc.NOMINASEGURIDADSOCIAL = True
                                incaReduc.NOMINANORMAL = True
                                incaReduc.SUSTITUYECONCEPTO = False
                                incaReduc.COTIZASEGURIDADSOCIAL = False
                                bd.INCIDENCIAS.AddObject(incaReduc)
                                listaincidencias.Add(incaReduc)
                            End If

                            'BUSCAMOS EL CONCEPTO INSS, siempre que no hay primer parte hay que restar el concepto de reduccion cuota
                            If listaCierre.First.NOMINATRABAJADORLINEA.Any(Function(x) x.IDCONCEPTOGENERAL = idConceptoReduccionCuota) Then
                                importeCierre = listaCierre.First.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = idConceptoReduccionCuota).TOTALRETRIBUCIONES
                                importeMensualidad = 0
                                If (importeCierre <> importeMensualidad) And listaCierre.Count > 0 Then
                                    Dim incaReduc As New INCIDENCIAS
                                    Dim concepto As CONCEPTOSGENERALES = bd.CONCEPTOSGENERALES.First(Function(x) x.IDCONCEPTOSGENERALES = idConceptoReduccionCuota)
                                    incaReduc.CONCEPTOSGENERALES = concepto
                                    incaReduc.TEXTO = "REGULARIZACION IT MES ANTERIOR"
                                    incaReduc.IDNOMINA = IDNominaDestino
                                    incaReduc.PERSONAS = cabE.PERSONAS
                                    incaReduc.MESNOMINA = nominaorigen.MES
                                    incaReduc.AÑONOMINA = nominaorigen.AÑO
                                    incaReduc.CANTIDAD = 1
                                    incaReduc.IMPORTE = Math.Round(importeCierre - importeMensualidad, 2, MidpointRounding.AwayFromZero)
                                    incaReduc.IRPF = 0
                                    incaReduc.IRPFFICHA = True
                                    incaReduc.IDNOMINAORIGEN = IDNominaOrigen
                                    incaReduc.NOMINASEGURIDADSOCIAL = True
                                    incaReduc.NOMINANORMAL = True
                                    incaReduc.SUSTITUYECONCEPTO = False
                                    incaReduc.COTIZASEGURIDADSOCIAL = False
                                    bd.INCIDENCIAS.AddObject(incaReduc)
                                    listaincidencias.Add(incaReduc)
                                End If

                            End If
                        End If
                    End If

                End If

            End If

        Next

        'ahora obtendremos todas las incidencias de aquellos trabajadores SS que cobran por la nómina de cierre y que lleven la parte de baja al inicio de la mensualidad y tengan importes distintos de IT tanto por incidencias como por conceptos de IT
        For Each cabRev In listaSSTrabajadorCierre
            ' The second pass, over the closing payslips and again skipping temporary assignments,
            ' handles two cases: workers absent from the origin payroll, and workers whose closing
            ' payslip has a different number of concept lines.
            If (cabRev.PERSONAS.TIPOPERSONALDESCRIPCION.Trim <> "ASIGNACION TEMPORAL") Then
                Cadena = cabRev.PERSONAS.APELLIDOSNOMBRE
                ' Here incSS needs closing earnings above zero and a sickness or accident period,
                ' either on the closing payslip or on the first payslip of listaSSTrabajador.
                Dim incSS As Boolean = (cabRev.TOTALDEVENGADO > 0) And (cabRev.PERIODOSSILTRA.Any(Function(x) x.TIPOPERIODOSTRAMOS.DESCRIPCION.Contains("Enfermedad")) Or cabRev.PERIODOSSILTRA.Any(Function(x) x.TIPOPERIODOSTRAMOS.DESCRIPCION.Contains("Accidente")) Or listaSSTrabajador.First.PERIODOSSILTRA.Any(Function(x) x.TIPOPERIODOSTRAMOS.DESCRIPCION.Contains("Enfermedad")) Or listaSSTrabajador.First.PERIODOSSILTRA.Any(Function(x) x.TIPOPERIODOSTRAMOS.DESCRIPCION.Contains("Accidente")))

                ' A worker with no monthly payslip is regularised against zero. The whole closing
                ' CM deduction total becomes a RESS incidence, so 287.50 gives +287.50, with
                ' TotalCabNO as the zero monthly side.
                If Not listaSSTrabajador.Any(Function(x) x.IDPERSONA = cabRev.IDPERSONA) Then
                    'ahora calculo el total cuota regularizar
                    importeCierre = cabRev.NOMINATRABAJADORLINEA.Where(Function(x) x.CONCEPTOSGENERALES.TIPO = "CM").Sum(Function(x) x.TOTALDEDUCCIONES)
                    Dim TotalCabNO = 0
                    If (importeCierre <> TotalCabNO) Then
                        Dim inca As New INCIDENCIAS
                        inca.CONCEPTOSGENERALES = conceptoExport
                        inca.IDNOMINA = IDNominaDestino
                        inca.PERSONAS = cabRev.PERSONAS
                        inca.MESNOMINA = nominaorigen.MES
                        inca.AÑONOMINA = nominaorigen.AÑO
                        inca.CANTIDAD = 1
                        inca.IMPORTE = Math.Round(importeCierre - TotalCabNO, 2, MidpointRounding.AwayFromZero)
                        inca.IRPF = 0
                        inca.IRPFFICHA = True
                        inca.IDNOMINAORIGEN = IDNominaOrigen
                        inca.NOMINASEGURIDADSOCIAL = True
                        inca.NOMINANORMAL = True
                        inca.SUSTITUYECONCEPTO = False
                        inca.COTIZASEGURIDADSOCIAL = False
                        bd.INCIDENCIAS.AddObject(inca)
                        listaincidencias.Add(inca)
                    End If

                    ' If that worker's closing payslip carries PREPORDIRREENIT with a non-zero
                    ' amount, each non-extra PRODUC/SOCIA line is carried over in full as an IT
                    ' regularisation incidence.
                    If cabRev.NOMINATRABAJADORLINEA.Any(Function(x) x.IDCONCEPTOGENERAL = idConceptoReduccionCuotaTelevenda) Then
                        TotalCabeceraImpar = 0
                        TotalLineasImpar = cabRev.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = idConceptoReduccionCuotaTelevenda).TOTALRETRIBUCIONES
                        If TotalCabeceraImpar <> TotalLineasImpar Then
                            For Each Concep In cabRev.NOMINATRABAJADORLINEA.Where(Function(x) x.TOTALRETRIBUCIONES <> 0).ToList
                                If Concep.CONCEPTOSGENERALES.DESCRIPCION.Contains("PRODUC") Or Concep.CONCEPTOSGENERALES.DESCRIPCION.Contains("SOCIA") Then
                                    If Concep.CONCEPTOSGENERALES.EXTRA = False Then
                                        importeCierre = Concep.TOTALRETRIBUCIONES
                                        If (importeCierre <> TotalCabNO) And listaCierre.Count > 0 Then
                                            Dim inca As New INCIDENCIAS
                                            inca.CONCEPTOSGENERALES = Concep.CONCEPTOSGENERALES
                                            inca.TEXTO = "REGULARIZACION IT MES ANTERIOR"
                                            inca.IDNOMINA = IDNominaDestino
                                            inca.PERSONAS = cabRev.PERSONAS
                                            inca.MESNOMINA = nominaorigen.MES
                                            inca.AÑONOMINA = nominaorigen.AÑO
                                            inca.CANTIDAD = 1
                                            inca.IMPORTE = Math.Round(importeCierre - TotalCabNO, 2, MidpointRounding.AwayFromZero)
                                            inca.IRPF = 0
                                            inca.IRPFFICHA = True
                                            inca.IDNOMINAORIGEN = IDNominaOrigen
                                            inca.NOMINASEGURIDADSOCIAL = True
                                            inca.NOMINANORMAL = True
                                            inca.SUSTITUYECONCEPTO = False
                                            inca.COTIZASEGURIDADSOCIAL = False
                                            bd.INCIDENCIAS.AddObject(inca)
                                            listaincidencias.Add(inca)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If

                Else
                    ' For a worker on both payslips who meets incSS, non-zero lines are counted on
                    ' each side. Extra-pay concepts and both reduction concepts are left out. Only
                    ' a different count creates incidences.
                    If incSS Then
                        Dim cabMensualidad As NOMINATRABAJADORCABECERA = listaSSTrabajador.First(Function(x) x.IDPERSONA = cabRev.IDPERSONA)
                        Dim numLineasMensualidad As Integer = cabMensualidad.NOMINATRABAJADORLINEA.Where(Function(x) x.TOTALRETRIBUCIONES <> 0 And Not x.CONCEPTOSGENERALES.EXTRA And x.IDCONCEPTOGENERAL <> idConceptoReduccionCuota And x.IDCONCEPTOGENERAL <> idConceptoReduccionCuotaTelevenda).Count
                        Dim numLineasCierre As Integer = cabRev.NOMINATRABAJADORLINEA.Where(Function(x) x.TOTALRETRIBUCIONES <> 0 And Not x.CONCEPTOSGENERALES.EXTRA And x.IDCONCEPTOGENERAL <> idConceptoReduccionCuota And x.IDCONCEPTOGENERAL <> idConceptoReduccionCuotaTelevenda).Count
                        ' When the counts differ, every non-extra PRODUC/SOCIA line of the closing
                        ' payslip is carried over at its full amount, compared with the zero in
                        ' TotalLineaNO. For example, counts of 5 and 6 with a closing PRODUC line
                        ' of 120.00 give +120.00.
                        If numLineasMensualidad <> numLineasCierre Then
                            For Each Concep In cabRev.NOMINATRABAJADORLINEA.Where(Function(x) x.TOTALRETRIBUCIONES <> 0 And Not x.CONCEPTOSGENERALES.EXTRA And x.IDCONCEPTOGENERAL <> idConceptoReduccionCuota And x.IDCONCEPTOGENERAL <> idConceptoReduccionCuotaTelevenda).ToList
                                Dim TotalLineaNO = 0
                                If Concep.CONCEPTOSGENERALES.DESCRIPCION.Contains("PRODUC") Or Concep.CONCEPTOSGENERALES.DESCRIPCION.Contains("SOCIA") Then
                                    If Concep.CONCEPTOSGENERALES.EXTRA = False Then
                                        importeCierre = Concep.TOTALRETRIBUCIONES
                                        If (importeCierre <> TotalLineaNO) And listaCierre.Count > 0 Then
                                            Dim inca As New INCIDENCIAS
                                            inca.CONCEPTOSGENERALES = Concep.CONCEPTOSGENERALES
                                            inca.TEXTO = "REGULARIZACION IT MES ANTERIOR"
                                            inca.IDNOMINA = IDNominaDestino
                                            inca.PERSONAS = cabRev.PERSONAS
                                            inca.MESNOMINA = nominaorigen.MES
                                            inca.AÑONOMINA = nominaorigen.AÑO
                                            inca.CANTIDAD = 1
                                            inca.IMPORTE = Math.Round(importeCierre - TotalLineaNO, 2, MidpointRounding.AwayFromZero)
                                            inca.IRPF = 0
                                            inca.IRPFFICHA = True
                                            inca.IDNOMINAORIGEN = IDNominaOrigen
                                            inca.NOMINASEGURIDADSOCIAL = True
                                            inca.NOMINANORMAL = True
                                            inca.SUSTITUYECONCEPTO = False
                                            inca.COTIZASEGURIDADSOCIAL = False
                                            bd.INCIDENCIAS.AddObject(inca)
                                            listaincidencias.Add(inca)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If

                End If

            End If

        Next

        ' The destination payroll's dates, by which the engine takes the incidences
        For Each inca In listaincidencias
            inca.FECHAINICIO = nominaorigen.FECHAINICIO
            inca.FECHAFIN = nominaorigen.FECHAFIN
        Next
        ' One SaveChanges stores both the deletion of the earlier run's incidences and every new
        ' incidence.
        bd.SaveChanges()
        Return listaincidencias
    End Function

    ' Moved unchanged from ucComparaNominas (its Comparar button and Informes.ResumenNomina call them).
    ''' <summary>
    ''' Obtiene un objeto ComparadorNomina, con todas las diferencias existentes entre las dos nominas pasadas como parámetro
    ''' </summary>
    ''' <param name="TiposPersonas">Tipos de persona a comparar</param>
    ''' <param name="esliquidacion">Flag que indica si las nominas son de Liquidación de Altos cargos</param>
    Public Function ObtieneDiferencias(idNominaOrigen As Integer, idNominaDestino As Integer, TiposPersonas As Integer(), bd As parlamentoEntities, esliquidacion As Boolean) As ComparadorNomina
        Try
            Dim lineaCabecera As Cabecera
            lineaCabecera = Nothing

            'declaro el objeto con el resultado de la comparación
            '-----------------------------------------------------
            Dim resultado As ComparadorNomina
            resultado = New ComparadorNomina

            'Declaro la linea resumen
            '-----------------------------------------------------
            Dim LineasDiferenciaConceptos As List(Of DiferenciaConceptos)
            LineasDiferenciaConceptos = New List(Of DiferenciaConceptos)

            'Guardo en variables los tipos de personal de altos cargos y diputados asignados
            Dim TipPerLiqDip As Integer
            ' Both codes must exist in ENUMERACIONES. First throws otherwise, and the error
            ' reaches the caller through the Catch below.
            TipPerLiqDip = (From te In bd.ENUMERACIONES Where te.CODIGO = "TIPPER.ALTOCARGO").First.IDENUMERACION

            Dim idTipoPersonal As Integer
            idTipoPersonal = (From te In bd.ENUMERACIONES Where te.CODIGO = "TIPPER.DIPASIG").First.IDENUMERACION

            Dim NominaOrigen As List(Of NOMINATRABAJADORCABECERA)
            ' Origin and destination payslips are filtered by person type and by the liquidation
            ' flag, so only payslips of the same kind are compared.
            NominaOrigen = (From cab In bd.NOMINATRABAJADORCABECERA Where TiposPersonas.Contains(cab.IDTIPOPERSONA) And cab.IDNOMINA = idNominaOrigen And cab.ESLIQUIDACIONDIPUTADO = esliquidacion).ToList

            Dim NominaDestino As List(Of NOMINATRABAJADORCABECERA)
            NominaDestino = (From cab In bd.NOMINATRABAJADORCABECERA Where TiposPersonas.Contains(cab.IDTIPOPERSONA) And cab.IDNOMINA = idNominaDestino And cab.ESLIQUIDACIONDIPUTADO = esliquidacion).ToList

            ' Both descriptions are read from NOMINAS, so they are available even when a payroll
            ' has no headers for the chosen types.
            resultado.NominaOringen = (From cab In bd.NOMINAS Where cab.IDNOMINAS = idNominaOrigen).First.DESCRIPCION
            resultado.NominaDestino = (From cab In bd.NOMINAS Where cab.IDNOMINAS = idNominaDestino).First.DESCRIPCION

            'Recorro la nomina de origen buscando las diferencias con la DESTINO
            If Not esliquidacion Then

                ' In the ordinary comparison every difference is recorded twice. It goes into the
                ' person's Cabecera as a DiferenciaConceptos for the detail, and through
                ' AñadeDiferenciaConcepto as a flat row for the totals per budget line.
                resultado.TipoDeListado = "DIFERENCIAS ENTRE"

                'miro si existe la cabecera en la nomina destino
                For Each CabNomOri In NominaOrigen

                    lineaCabecera = New Cabecera

                    lineaCabecera.Nif = CabNomOri.PERSONAS.NIF
                    lineaCabecera.Nombre = CabNomOri.PERSONAS.APELLIDOSNOMBRE

                    Dim ExisteCabecera As Integer
                    ' The destination payslip is looked up in the whole payroll, not in
                    ' NominaDestino. A person whose destination payslip has a type outside
                    ' TiposPersonas is still compared rather than reported as missing.
                    ExisteCabecera = (From cab In bd.NOMINATRABAJADORCABECERA Where cab.IDNOMINA = idNominaDestino And cab.IDPERSONA = CabNomOri.IDPERSONA And cab.ESLIQUIDACIONDIPUTADO = esliquidacion).Count

                    If ExisteCabecera <> 0 Then

                        Dim CabNomDes As NOMINATRABAJADORCABECERA

                        CabNomDes = (From cab In bd.NOMINATRABAJADORCABECERA Where cab.IDNOMINA = idNominaDestino And cab.IDPERSONA = CabNomOri.IDPERSONA And cab.ESLIQUIDACIONDIPUTADO = esliquidacion).First
                        'las dos cabeceras existen - compararlas
                        Dim difTotales As Boolean
                        ' Concepts are always inspected, because matching TOTALDEVENGADO totals
                        ' can hide concepts that changed by offsetting amounts.
                        difTotales = True

                        'compruebo las retribuciones
                        If difTotales Then
                            'recorro las líneas de la nómina de origen 
                            Dim ConceptosMirarOrigen = (From li In CabNomOri.NOMINATRABAJADORLINEA Where li.TOTALRETRIBUCIONES <> 0).ToList.GroupBy(Function(x) x.IDCONCEPTOGENERAL).ToList

                            ' Only concepts with a non-zero origin line are walked, one group per
                            ' concept id, so each concept of a person is compared once.
                            For Each ConceptoOrigen In ConceptosMirarOrigen

                                'recupero la linea para obtener la aplicación presupuestaria

                                Dim LineaConConcepto As NOMINATRABAJADORLINEA
                                ' LineaConConcepto supplies the budget line and description. It is
                                ' the concept's first line of any amount, which can be a zero line
                                ' when the concept has several.
                                LineaConConcepto = CabNomOri.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = ConceptoOrigen.First.IDCONCEPTOGENERAL)

                                'buscar el saldo original
                                Dim existe As Boolean
                                ' existe is true when any destination line has the concept,
                                ' whether its amount is zero or not.
                                existe = (From x In CabNomDes.NOMINATRABAJADORLINEA Where x.IDCONCEPTOGENERAL = ConceptoOrigen.First.IDCONCEPTOGENERAL).Any

                                ' Each line is rounded to two decimals before summing. Two lines
                                ' of 10.004 therefore total 20.00, not the 20.01 that rounding the
                                ' sum would give.
                                Dim SaldoOri = (From x In CabNomOri.NOMINATRABAJADORLINEA Where x.IDCONCEPTOGENERAL = ConceptoOrigen.First.IDCONCEPTOGENERAL Select Math.Round(x.TOTALRETRIBUCIONES, 2, MidpointRounding.AwayFromZero)).Sum

                                Dim SaldoDes = (From x In CabNomDes.NOMINATRABAJADORLINEA Where x.IDCONCEPTOGENERAL = ConceptoOrigen.First.IDCONCEPTOGENERAL Select Math.Round(x.TOTALRETRIBUCIONES, 2, MidpointRounding.AwayFromZero)).Sum

                                Dim difConCab As Boolean
                                ' A difference is recorded only when the concept is on both
                                ' payslips with different balances. A concept missing from the
                                ' destination goes to the Else branch below as "CONCEPTO NUEVO".
                                difConCab = existe And (SaldoOri <> SaldoDes)

                                'busco que no esté ya la diferencia para esta persona
                                If difConCab And (From x In lineaCabecera.Conceptos Where x.idconceptogeneral = LineaConConcepto.IDCONCEPTOGENERAL).Any = False Then

                                    'mete las líneas de desglose para ver cual es la causa de las diferencias
                                    Dim LineaEnElsDesglose As NOMINATRABAJADORLINEA
                                    LineaEnElsDesglose = ((From l In CabNomDes.NOMINATRABAJADORLINEA Where l.IDCONCEPTOGENERAL = ConceptoOrigen.First.IDCONCEPTOGENERAL)).First

                                    Dim SaldoOriFinal = (From x In CabNomOri.NOMINATRABAJADORLINEA Where x.IDCONCEPTOGENERAL = ConceptoOrigen.First.IDCONCEPTOGENERAL Select Math.Round(x.TOTALRETRIBUCIONES, 2, MidpointRounding.AwayFromZero)).Sum

                                    Dim SaldoDesFinal = (From x In CabNomDes.NOMINATRABAJADORLINEA Where x.IDCONCEPTOGENERAL = ConceptoOrigen.First.IDCONCEPTOGENERAL Select Math.Round(x.TOTALRETRIBUCIONES, 2, MidpointRounding.AwayFromZero)).Sum

                                    Dim diferencia As New DiferenciaConceptos
                                    diferencia.ApellidosNombre = CabNomOri.PERSONAS.APELLIDOSNOMBRE
                                    diferencia.AplicacionPresupuestaria = LineaConConcepto.APLICACIONPRESUPUESTARIA.Trim
                                    diferencia.NombreConcepto = ConceptoOrigen.First.CONCEPTOSGENERALES.DESCRIPCION.Trim
                                    diferencia.ImporteOrigen = Convert.ToDouble(SaldoOriFinal)
                                    diferencia.ImporteDestino = Convert.ToDouble(SaldoDesFinal)
                                    diferencia.DiferenciaConcepto = Convert.ToDouble(SaldoOriFinal - SaldoDesFinal)
                                    diferencia.idconceptogeneral = ConceptoOrigen.First.IDCONCEPTOGENERAL

                                    'miro si el origen tiene desglose
                                    If LineaConConcepto.TIENEDESGLOSE Then

                                        ' Causa gets a " Desglose :" marker. Each non-zero
                                        ' breakdown line of the origin becomes a DesgloseConceptos
                                        ' read as description(quantity x amount=total).
                                        ' Retributions and deductions are listed separately, and
                                        ' deduction entries end with a line break.
                                        diferencia.Causa = diferencia.Causa & " Desglose :"
                                        For Each LineaDesgloseTrabajadorOrigen In LineaConConcepto.NOMINATRABAJADORLINEADESGLOSE.ToList
                                            If LineaDesgloseTrabajadorOrigen.TOTALRETRIBUCIONES <> 0 Then
                                                Dim desg As New DesgloseConceptos
                                                desg.NombreNomina = CabNomOri.NOMINAS.DESCRIPCION
                                                desg.CausaDesglose = LineaDesgloseTrabajadorOrigen.DESCRIPCIONCONCEPTO & "(" & LineaDesgloseTrabajadorOrigen.CANTIDAD.ToString & " x " &
                                            Math.Round(CDec(LineaDesgloseTrabajadorOrigen.IMPORTE), 2, MidpointRounding.AwayFromZero).ToString & "=" & LineaDesgloseTrabajadorOrigen.TOTALRETRIBUCIONES.ToString & ")"
                                                diferencia.CausasDesglose.Add(desg)
                                            End If
                                            If LineaDesgloseTrabajadorOrigen.TOTALDEDUCCIONES <> 0 Then
                                                Dim desg As New DesgloseConceptos
                                                desg.NombreNomina = CabNomOri.NOMINAS.DESCRIPCION
                                                desg.CausaDesglose = LineaDesgloseTrabajadorOrigen.DESCRIPCIONCONCEPTO & "(" & LineaDesgloseTrabajadorOrigen.CANTIDAD.ToString & " x " &
                                                       Math.Round(CDec(LineaDesgloseTrabajadorOrigen.IMPORTE), 2, MidpointRounding.AwayFromZero).ToString & "=" & LineaDesgloseTrabajadorOrigen.TOTALDEDUCCIONES.ToString & ")" & vbCrLf
                                                diferencia.CausasDesglose.Add(desg)
                                            End If
                                        Next
                                    End If

                                    'miro si el concepto en origen viene de dos líneas
                                    If (From l In CabNomOri.NOMINATRABAJADORLINEA Where l.IDCONCEPTOGENERAL = ConceptoOrigen.First.IDCONCEPTOGENERAL And l.TOTALRETRIBUCIONES <> 0).Count > 1 Then
                                        ' When the concept comes from more than one non-zero
                                        ' origin line, those lines themselves are listed in the
                                        ' same way.
                                        diferencia.Causa = diferencia.Causa & " Desglose :"
                                        For Each LineaDesgloseTrabajadorOrigen In (From l In CabNomOri.NOMINATRABAJADORLINEA Where l.IDCONCEPTOGENERAL = ConceptoOrigen.First.IDCONCEPTOGENERAL And l.TOTALRETRIBUCIONES <> 0).ToList
                                            If LineaDesgloseTrabajadorOrigen.TOTALRETRIBUCIONES <> 0 Then
                                                Dim desg As New DesgloseConceptos
                                                desg.NombreNomina = CabNomOri.NOMINAS.DESCRIPCION
                                                desg.CausaDesglose = LineaDesgloseTrabajadorOrigen.DESCRIPCIONCONCEPTO & "(" & LineaDesgloseTrabajadorOrigen.CANTIDAD.ToString & " x " &
                                                    Math.Round(CDec(LineaDesgloseTrabajadorOrigen.IMPORTE), 2, MidpointRounding.AwayFromZero).ToString & "=" & LineaDesgloseTrabajadorOrigen.TOTALRETRIBUCIONES.ToString & ")"
                                                diferencia.CausasDesglose.Add(desg)
                                            End If
                                            If LineaDesgloseTrabajadorOrigen.TOTALDEDUCCIONES <> 0 Then
                                                Dim desg As New DesgloseConceptos
                                                desg.NombreNomina = CabNomOri.NOMINAS.DESCRIPCION
                                                desg.CausaDesglose = LineaDesgloseTrabajadorOrigen.DESCRIPCIONCONCEPTO & "(" & LineaDesgloseTrabajadorOrigen.CANTIDAD.ToString & " x " &
                                                       Math.Round(CDec(LineaDesgloseTrabajadorOrigen.IMPORTE), 2, MidpointRounding.AwayFromZero).ToString & "=" & LineaDesgloseTrabajadorOrigen.TOTALDEDUCCIONES.ToString & ")" & vbCrLf
                                                diferencia.CausasDesglose.Add(desg)
                                            End If
                                        Next
                                    End If

                                    'miro si el destino tiene desglose
                                    If LineaEnElsDesglose.TIENEDESGLOSE Then
                                        ' Destination breakdown lines are labelled with the
                                        ' destination payroll's description, so the report shows
                                        ' which payroll each part comes from. No marker is added
                                        ' to Causa here.
                                        For Each LineaDesgloseTrabajadorDestino In LineaEnElsDesglose.NOMINATRABAJADORLINEADESGLOSE.ToList
                                            If LineaDesgloseTrabajadorDestino.TOTALRETRIBUCIONES <> 0 Then
                                                Dim desg As New DesgloseConceptos
                                                desg.NombreNomina = CabNomDes.NOMINAS.DESCRIPCION
                                                desg.CausaDesglose = LineaDesgloseTrabajadorDestino.DESCRIPCIONCONCEPTO & "(" & LineaDesgloseTrabajadorDestino.CANTIDAD.ToString & " x " &
                                                    LineaDesgloseTrabajadorDestino.IMPORTE.ToString & "=" & LineaDesgloseTrabajadorDestino.TOTALRETRIBUCIONES.ToString & ")"
                                                diferencia.CausasDesglose.Add(desg)
                                            End If
                                            If LineaDesgloseTrabajadorDestino.TOTALDEDUCCIONES <> 0 Then
                                                Dim desg As New DesgloseConceptos
                                                desg.NombreNomina = CabNomDes.NOMINAS.DESCRIPCION
                                                desg.CausaDesglose = LineaDesgloseTrabajadorDestino.DESCRIPCIONCONCEPTO & "(" & LineaDesgloseTrabajadorDestino.CANTIDAD.ToString & " x " &
                                                    LineaDesgloseTrabajadorDestino.IMPORTE.ToString & "=" & LineaDesgloseTrabajadorDestino.TOTALDEDUCCIONES.ToString & ")" & vbCrLf
                                                diferencia.CausasDesglose.Add(desg)
                                            End If
                                        Next
                                    End If

                                    'miro si el concepto en destino viene de dos líneas
                                    If (From l In CabNomDes.NOMINATRABAJADORLINEA Where l.IDCONCEPTOGENERAL = ConceptoOrigen.First.IDCONCEPTOGENERAL And l.TOTALRETRIBUCIONES <> 0).Count > 1 Then
                                        diferencia.Causa = diferencia.Causa & " Desglose :"
                                        For Each LineaDesgloseTrabajadorDestino In (From l In CabNomDes.NOMINATRABAJADORLINEA Where l.IDCONCEPTOGENERAL = ConceptoOrigen.First.IDCONCEPTOGENERAL And l.TOTALRETRIBUCIONES <> 0).ToList
                                            If LineaDesgloseTrabajadorDestino.TOTALRETRIBUCIONES <> 0 Then
                                                Dim desg As New DesgloseConceptos
                                                desg.NombreNomina = CabNomDes.NOMINAS.DESCRIPCION
                                                desg.CausaDesglose = LineaDesgloseTrabajadorDestino.DESCRIPCIONCONCEPTO & "(" & LineaDesgloseTrabajadorDestino.CANTIDAD.ToString & " x " &
                                                    Math.Round(CDec(LineaDesgloseTrabajadorDestino.IMPORTE), 2, MidpointRounding.AwayFromZero).ToString & "=" & LineaDesgloseTrabajadorDestino.TOTALRETRIBUCIONES.ToString & ")"
                                                diferencia.CausasDesglose.Add(desg)
                                            End If
                                            If LineaDesgloseTrabajadorDestino.TOTALDEDUCCIONES <> 0 Then
                                                Dim desg As New DesgloseConceptos
                                                desg.NombreNomina = CabNomDes.NOMINAS.DESCRIPCION
                                                desg.CausaDesglose = LineaDesgloseTrabajadorDestino.DESCRIPCIONCONCEPTO & "(" & LineaDesgloseTrabajadorDestino.CANTIDAD.ToString & " x " &
                                                       Math.Round(CDec(LineaDesgloseTrabajadorDestino.IMPORTE), 2, MidpointRounding.AwayFromZero).ToString & "=" & LineaDesgloseTrabajadorDestino.TOTALDEDUCCIONES.ToString & ")" & vbCrLf
                                                diferencia.CausasDesglose.Add(desg)
                                            End If
                                        Next
                                    End If

                                    ' añado
                                    lineaCabecera.Conceptos.Add(diferencia)

                                    ' The flat row keeps both payslip ids, so each total can be
                                    ' traced back to either side.
                                    AñadeDiferenciaConcepto(LineasDiferenciaConceptos, CabNomOri.PERSONAS.APELLIDOSNOMBRE, CabNomOri.IDPERSONA, CabNomOri.IDNOMINATRABAJADOR, CabNomDes.IDNOMINATRABAJADOR, diferencia.AplicacionPresupuestaria, diferencia.NombreConcepto, diferencia.ImporteOrigen, diferencia.ImporteDestino, diferencia.DiferenciaConcepto)

                                Else
                                    'Miro si el concepto existe en la nómina destino
                                    Dim ExisteEnDestino As Boolean
                                    ' The Count is converted to Boolean, so any matching line,
                                    ' even one with zero retribution, counts as present. This Else
                                    ' is also reached for concepts on both sides with equal
                                    ' balances; those are left out of the report.
                                    ExisteEnDestino =
                                    (From tl In CabNomDes.NOMINATRABAJADORLINEA Where tl.IDCONCEPTOGENERAL = LineaConConcepto.IDCONCEPTOGENERAL).Count
                                    If Not ExisteEnDestino Then
                                        'si el concepto no existe en destino
                                        Dim difLinea As New DiferenciaConceptos
                                        Dim SaldoOriFinal = (From x In (CabNomOri.NOMINATRABAJADORLINEA.Where(Function(x) x.IDCONCEPTOGENERAL = ConceptoOrigen.First.IDCONCEPTOGENERAL)) Select Math.Round(x.TOTALRETRIBUCIONES, 2, MidpointRounding.AwayFromZero)).Sum
                                        difLinea.ApellidosNombre = CabNomOri.PERSONAS.APELLIDOSNOMBRE
                                        difLinea.AplicacionPresupuestaria = LineaConConcepto.APLICACIONPRESUPUESTARIA.Trim
                                        difLinea.NombreConcepto = LineaConConcepto.CONCEPTOSGENERALES.DESCRIPCION.Trim
                                        difLinea.ImporteOrigen = Convert.ToDouble(SaldoOriFinal)
                                        difLinea.ImporteDestino = 0
                                        difLinea.DiferenciaConcepto = Convert.ToDouble(SaldoOriFinal)

                                        ' For example, an origin balance of 75.00 with no
                                        ' destination line gives origin 75.00, destination 0 and a
                                        ' difference of 75.00.
                                        difLinea.Causa = "CONCEPTO NUEVO"
                                        difLinea.idconceptogeneral = ConceptoOrigen.First.IDCONCEPTOGENERAL
                                        ' añado
                                        lineaCabecera.Conceptos.Add(difLinea)

                                        AñadeDiferenciaConcepto(LineasDiferenciaConceptos, CabNomOri.PERSONAS.APELLIDOSNOMBRE, CabNomOri.IDPERSONA, CabNomOri.IDNOMINATRABAJADOR, CabNomDes.IDNOMINATRABAJADOR, difLinea.AplicacionPresupuestaria, difLinea.NombreConcepto, difLinea.ImporteOrigen, difLinea.ImporteDestino, difLinea.DiferenciaConcepto)

                                    End If

                                End If

                            Next

                        End If
                    Else
                        'recorro las líneas de origen y saco todos los conceptos
                        Dim NominasOrigen = CabNomOri.NOMINATRABAJADORLINEA.Where(Function(x) x.TOTALRETRIBUCIONES <> 0).GroupBy(Function(x) x.IDCONCEPTOGENERAL).ToList

                        ' For a person missing from the destination payroll, every non-zero
                        ' concept is listed with destination 0 and the whole origin balance as the
                        ' difference.
                        For Each NominaOri In NominasOrigen

                            Dim LineaNomina As NOMINATRABAJADORLINEA
                            LineaNomina = CabNomOri.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = NominaOri.First.IDCONCEPTOGENERAL)

                            Dim Diferencia As New DiferenciaConceptos
                            Dim SaldoOri = (From x In CabNomOri.NOMINATRABAJADORLINEA Where x.IDCONCEPTOGENERAL = LineaNomina.IDCONCEPTOGENERAL Select Math.Round(x.TOTALRETRIBUCIONES, 2, MidpointRounding.AwayFromZero)).Sum

                            Diferencia.ApellidosNombre = CabNomOri.PERSONAS.APELLIDOSNOMBRE
                            Diferencia.AplicacionPresupuestaria = LineaNomina.APLICACIONPRESUPUESTARIA.Trim
                            Diferencia.NombreConcepto = LineaNomina.DESCRIPCIONCONCEPTO.Trim
                            Diferencia.ImporteOrigen = Convert.ToDouble(SaldoOri)
                            Diferencia.ImporteDestino = 0
                            Diferencia.DiferenciaConcepto = Convert.ToDouble(SaldoOri)
                            ' PuestoAlta is the person's most recent job post; First throws if the
                            ' person has none. The hire text is built from it only when exactly
                            ' one post starts within the origin payroll's dates.
                            Dim PuestoAlta = (From x In CabNomOri.PERSONAS.PUESTOSTRABAJO Order By x.FECHAINICIO Descending).First
                            Dim CountPersonaAlta As Integer = (From x In CabNomOri.PERSONAS.PUESTOSTRABAJO Where x.FECHAINICIO >= CabNomOri.NOMINAS.FECHAINICIO And x.FECHAINICIO <= CabNomOri.NOMINAS.FECHAFIN).Count
                            If CountPersonaAlta = 1 Then
                                ' Day and month are padded to two digits, so day 5 of month 3
                                ' prints "05/03/" followed by the year.
                                Diferencia.Causa = "PERSONA DADA DE ALTA el " & PuestoAlta.FECHAINICIO.Value.Day.ToString.PadLeft(2, "0") & "/" & PuestoAlta.FECHAINICIO.Value.Month.ToString.PadLeft(2, "0") & "/" & PuestoAlta.FECHAINICIO.Value.Year.ToString & " como " & PuestoAlta.TIPOSPUESTOSTRABAJO.DESCRIPCION
                            ElseIf (From x In CabNomOri.PERSONAS.PUESTOSTRABAJO Where x.FECHAINICIO = CabNomOri.PERSONAS.FECHAALTA).Any Then
                                ' Otherwise, a post starting on the person's FECHAALTA gives the
                                ' same text plus a note that the post changes within the month. If
                                ' neither applies, Causa stays empty.
                                Dim PuestoPrimerMes As PUESTOSTRABAJO = (From x In CabNomOri.PERSONAS.PUESTOSTRABAJO Where x.FECHAINICIO = CabNomOri.PERSONAS.FECHAALTA).First
                                Diferencia.Causa = "PERSONA DADA DE ALTA el " & PuestoPrimerMes.FECHAINICIO.Value.Day.ToString.PadLeft(2, "0") & "/" & PuestoPrimerMes.FECHAINICIO.Value.Month.ToString.PadLeft(2, "0") & "/" & PuestoPrimerMes.FECHAINICIO.Value.Year.ToString & " como " & PuestoPrimerMes.TIPOSPUESTOSTRABAJO.DESCRIPCION & " y cambia de puesto en el mes "

                            End If
                            Diferencia.idconceptogeneral = LineaNomina.IDCONCEPTOGENERAL
                            ' añado
                            lineaCabecera.Conceptos.Add(Diferencia)

                            ' A destination payslip id of 0 marks that the person has no payslip
                            ' in the destination payroll.
                            AñadeDiferenciaConcepto(LineasDiferenciaConceptos, CabNomOri.PERSONAS.APELLIDOSNOMBRE, CabNomOri.IDPERSONA, CabNomOri.IDNOMINATRABAJADOR, 0, Diferencia.AplicacionPresupuestaria, Diferencia.NombreConcepto, Diferencia.ImporteOrigen, Diferencia.ImporteDestino, Diferencia.DiferenciaConcepto)

                        Next

                    End If

                    ' Only persons with at least one difference are added to the result.
                    If lineaCabecera.Conceptos.Count > 0 Then
                        resultado.Cabeceras.Add(lineaCabecera)
                    End If
                Next

                'recorro la nomina de destino para ver los que están de mas
                For Each CabNomDes In NominaDestino

                    ' The destination pass picks up what the origin pass cannot see: persons who
                    ' appear only in the destination, and concepts that appear only there. Its
                    ' Cabecera carries no NIF.
                    lineaCabecera = New Cabecera

                    lineaCabecera.Nombre = CabNomDes.PERSONAS.APELLIDOSNOMBRE

                    Dim CabExiste As Boolean = False

                    Dim conExiste As Integer
                    conExiste = (From x In bd.NOMINATRABAJADORCABECERA Where x.IDNOMINA = idNominaOrigen And x.IDPERSONA = CabNomDes.IDPERSONA And x.ESLIQUIDACIONDIPUTADO = esliquidacion).Count

                    'miro si la cabecera existe en la nomina origen
                    If conExiste = 0 Then

                        'busco si ya tenemos una cabecera de esta persona
                        If resultado.Cabeceras.Where(Function(x) x.Nombre = CabNomDes.PERSONAS.APELLIDOSNOMBRE).Count <> 0 Then
                            ' A person already listed is matched by APELLIDOSNOMBRE, and the new
                            ' lines are appended to that Cabecera. It is already in resultado, so
                            ' CabExiste stops it from being added again.
                            lineaCabecera = resultado.Cabeceras.Where(Function(x) x.Nombre = CabNomDes.PERSONAS.APELLIDOSNOMBRE).First
                            CabExiste = True
                        End If

                        'recorro las líneas de destino y saco todos los conceptos
                        Dim NominasDestino = CabNomDes.NOMINATRABAJADORLINEA.Where(Function(x) x.TOTALRETRIBUCIONES <> 0).GroupBy(Function(x) x.IDCONCEPTOGENERAL).ToList

                        For Each NominaDes In NominasDestino

                            Dim LineaNomina As NOMINATRABAJADORLINEA
                            LineaNomina = CabNomDes.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = NominaDes.First.IDCONCEPTOGENERAL)

                            Dim SaldoDes = (From x In CabNomDes.NOMINATRABAJADORLINEA Where x.IDCONCEPTOGENERAL = LineaNomina.IDCONCEPTOGENERAL Select Math.Round(x.TOTALRETRIBUCIONES, 2, MidpointRounding.AwayFromZero)).Sum

                            Dim Diferencia As New DiferenciaConceptos
                            Diferencia.ApellidosNombre = CabNomDes.PERSONAS.APELLIDOSNOMBRE
                            Diferencia.AplicacionPresupuestaria = LineaNomina.APLICACIONPRESUPUESTARIA.Trim
                            Diferencia.NombreConcepto = LineaNomina.DESCRIPCIONCONCEPTO.Trim
                            Diferencia.ImporteOrigen = 0
                            Diferencia.ImporteDestino = Convert.ToDouble(SaldoDes)
                            ' Destination-only amounts get a negative difference, so 1,200.00 in
                            ' the destination gives -1,200.00. This keeps origin minus destination
                            ' true for every row.
                            Diferencia.DiferenciaConcepto = Convert.ToDouble(-SaldoDes)
                            Diferencia.idconceptogeneral = LineaNomina.IDCONCEPTOGENERAL
                            ' The cause is filled whenever the person has a FECHABAJA. It includes
                            ' the CAUSABAJA description when IDCAUSADEBAJA is set.
                            If CabNomDes.PERSONAS.FECHABAJA IsNot Nothing Then
                                If CabNomDes.PERSONAS.FECHABAJA.Value.Year > 0 And Not esliquidacion Then
                                    If CabNomDes.PERSONAS.IDCAUSADEBAJA IsNot Nothing Then
                                        Diferencia.Causa = "PERSONA DADA DE BAJA el " & CabNomDes.PERSONAS.FECHABAJA.Value.Day.ToString.PadLeft(2, "0") & "/" & CabNomDes.PERSONAS.FECHABAJA.Value.Month.ToString.PadLeft(2, "0") & "/" & CabNomDes.PERSONAS.FECHABAJA.Value.Year.ToString & " por CAUSA: " & CabNomDes.PERSONAS.CAUSABAJA.DESCRIPCION
                                    Else
                                        Diferencia.Causa = "PERSONA DADA DE BAJA el " & CabNomDes.PERSONAS.FECHABAJA.Value.Day.ToString.PadLeft(2, "0") & "/" & CabNomDes.PERSONAS.FECHABAJA.Value.Month.ToString.PadLeft(2, "0") & "/" & CabNomDes.PERSONAS.FECHABAJA.Value.Year.ToString
                                    End If
                                End If
                            End If
                            ' añado
                            lineaCabecera.Conceptos.Add(Diferencia)

                            AñadeDiferenciaConcepto(LineasDiferenciaConceptos, CabNomDes.PERSONAS.APELLIDOSNOMBRE, CabNomDes.IDPERSONA, 0, CabNomDes.IDNOMINATRABAJADOR, Diferencia.AplicacionPresupuestaria, Diferencia.NombreConcepto, Diferencia.ImporteOrigen, Diferencia.ImporteDestino, Diferencia.DiferenciaConcepto)
                        Next

                        If lineaCabecera.Conceptos.Count > 0 And Not CabExiste Then
                            resultado.Cabeceras.Add(lineaCabecera)
                        End If
                    Else

                        'busco la cabecera de origen para buscar los conceptos que no tiene
                        Dim CabNomOri As NOMINATRABAJADORCABECERA

                        CabNomOri = (From x In bd.NOMINATRABAJADORCABECERA Where x.IDNOMINA = idNominaOrigen And x.IDPERSONA = CabNomDes.IDPERSONA And x.ESLIQUIDACIONDIPUTADO = esliquidacion).First

                        'recorro las líneas de destino y saco todos los conceptos
                        Dim NominasDestino = CabNomDes.NOMINATRABAJADORLINEA.Where(Function(x) x.TOTALRETRIBUCIONES <> 0).GroupBy(Function(x) x.IDCONCEPTOGENERAL).ToList

                        For Each NominaDes In NominasDestino

                            Dim LineaConConcepto As NOMINATRABAJADORLINEA
                            LineaConConcepto = CabNomDes.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = NominaDes.First.IDCONCEPTOGENERAL)

                            Dim conExisteCab As Integer
                            ' Only concepts with no line at all on the origin payslip are listed
                            ' here; concepts on both sides were already compared in the origin
                            ' pass.
                            conExisteCab = (From x In CabNomOri.NOMINATRABAJADORLINEA Where x.IDCONCEPTOGENERAL = LineaConConcepto.IDCONCEPTOGENERAL).Count

                            If conExisteCab = 0 Then
                                Dim SaldoDes = (From x In CabNomDes.NOMINATRABAJADORLINEA Where x.IDCONCEPTOGENERAL = LineaConConcepto.IDCONCEPTOGENERAL Select Math.Round(x.TOTALRETRIBUCIONES, 2, MidpointRounding.AwayFromZero)).Sum

                                'busco si ya tenemos una cabecera de esta persona
                                If resultado.Cabeceras.Where(Function(x) x.Nombre = CabNomDes.PERSONAS.APELLIDOSNOMBRE).Count <> 0 Then
                                    lineaCabecera = resultado.Cabeceras.Where(Function(x) x.Nombre = CabNomDes.PERSONAS.APELLIDOSNOMBRE).First
                                    CabExiste = True
                                End If

                                Dim Diferencia As New DiferenciaConceptos
                                Diferencia.ApellidosNombre = CabNomDes.PERSONAS.APELLIDOSNOMBRE
                                Diferencia.AplicacionPresupuestaria = LineaConConcepto.APLICACIONPRESUPUESTARIA.Trim
                                Diferencia.NombreConcepto = LineaConConcepto.DESCRIPCIONCONCEPTO.Trim
                                Diferencia.ImporteOrigen = 0
                                Diferencia.ImporteDestino = Convert.ToDouble(SaldoDes)
                                Diferencia.DiferenciaConcepto = Convert.ToDouble(-SaldoDes)
                                Diferencia.idconceptogeneral = LineaConConcepto.IDCONCEPTOGENERAL
                                ' añado
                                lineaCabecera.Conceptos.Add(Diferencia)

                                AñadeDiferenciaConcepto(LineasDiferenciaConceptos, CabNomDes.PERSONAS.APELLIDOSNOMBRE, CabNomDes.IDPERSONA, CabNomOri.IDNOMINATRABAJADOR, CabNomDes.IDNOMINATRABAJADOR, Diferencia.AplicacionPresupuestaria, Diferencia.NombreConcepto, Diferencia.ImporteOrigen, Diferencia.ImporteDestino, Diferencia.DiferenciaConcepto)
                            End If
                        Next

                        If lineaCabecera.Conceptos.Count > 0 And Not CabExiste Then
                            resultado.Cabeceras.Add(lineaCabecera)
                        End If
                    End If

                Next
            Else
                'Comparo las incidencias de las nominas de altos cargos
                resultado.TipoDeListado = "INCIDENCIAS :"

                'recorro para añadir las diferencias en que la nomina de destino 
                For Each CabNomOri In NominaOrigen

                    Dim ExisteCabecera As Integer
                    ExisteCabecera = (From cab In bd.NOMINATRABAJADORCABECERA Where cab.IDNOMINA = idNominaDestino And cab.IDPERSONA = CabNomOri.IDPERSONA And cab.ESLIQUIDACIONDIPUTADO = esliquidacion).Count

                    If ExisteCabecera <> 0 Then

                        Dim CabNomDes As NOMINATRABAJADORCABECERA

                        CabNomDes = (From cab In bd.NOMINATRABAJADORCABECERA Where cab.IDNOMINA = idNominaDestino And cab.IDPERSONA = CabNomOri.IDPERSONA And cab.ESLIQUIDACIONDIPUTADO = esliquidacion).First

                    End If
                    'recorro para añadir las incidencias
                    '---------------------------------------------------------------

                    lineaCabecera = New Cabecera

                    lineaCabecera.Nif = CabNomOri.PERSONAS.NIF
                    lineaCabecera.Nombre = CabNomOri.PERSONAS.APELLIDOSNOMBRE

                    'recorro las inicidencias de la nomina de liquidacion para añadirlas a la lista
                    '------------------------------------------------------------------------------

                    Dim existeIncidencias As Boolean = (From i In CabNomOri.INCIDENCIAS Where i.ESDELIQUIDACION = True).Any

                    ' In a liquidation comparison only the origin payslip's incidences flagged
                    ' ESDELIQUIDACION are listed. They do not go through AñadeDiferenciaConcepto,
                    ' so TotalesAplicacion stays empty for liquidations.
                    If existeIncidencias Then
                        'recorro las incdencias para añadirlas al grid de conceptos y ver por que motivo las personas
                        'al final no recuperan sus deudas

                        For Each incidencias In (From i In CabNomOri.INCIDENCIAS Where i.ESDELIQUIDACION = True).ToList.GroupBy(Function(x) x.PERSONAS.APELLIDOSNOMBRE)
                            For Each incidencia In incidencias.ToList
                                Dim difLinea As New DiferenciaConceptos
                                difLinea.ApellidosNombre = CabNomOri.PERSONAS.APELLIDOSNOMBRE
                                difLinea.AplicacionPresupuestaria = incidencia.CONCEPTOSGENERALES.APLICACIONPRESUPUESTARIAALTOSCARGOS.Trim
                                difLinea.NombreConcepto = incidencia.CONCEPTOSGENERALES.DESCRIPCION.Trim
                                ' The amount is quantity times amount, rounded to two decimals
                                ' with halves away from zero. For example, 3 x 40.125 gives
                                ' 120.375, which becomes 120.38; the destination is 0 and the
                                ' cause is the incidence text.
                                difLinea.ImporteOrigen = Convert.ToDouble(Math.Round(CDec(incidencia.CANTIDAD * incidencia.IMPORTE), 2, MidpointRounding.AwayFromZero))
                                difLinea.ImporteDestino = 0
                                difLinea.DiferenciaConcepto = Convert.ToDouble(Math.Round(CDec(incidencia.CANTIDAD * incidencia.IMPORTE), 2, MidpointRounding.AwayFromZero))
                                difLinea.Causa = incidencia.TEXTO
                                difLinea.idconceptogeneral = incidencia.CONCEPTOSGENERALES.IDCONCEPTOSGENERALES
                                lineaCabecera.Conceptos.Add(difLinea)
                            Next
                        Next

                    End If

                    If lineaCabecera.Conceptos.Count > 0 Then
                        resultado.Cabeceras.Add(lineaCabecera)
                    End If

                Next
            End If

            ' Totals are grouped by budget line only, and the concept name shown is that of the
            ' group's first row. For example, rows with differences of 50.00 and -20.00 on one
            ' budget line total 30.00.
            For Each cn In LineasDiferenciaConceptos.GroupBy(Function(c) c.AplicacionPresupuestaria)
                Dim linesum As New DiferenciaConceptos
                linesum.AplicacionPresupuestaria = cn.First.AplicacionPresupuestaria.Trim
                linesum.NombreConcepto = cn.First.NombreConcepto.Trim

                linesum.ImporteOrigen = (From id In cn Select id.ImporteOrigen).Sum
                linesum.ImporteDestino = (From id In cn Select id.ImporteDestino).Sum
                linesum.DiferenciaConcepto = (From id In cn Select id.DiferenciaConcepto).Sum
                resultado.TotalesAplicacion.Add(linesum)
            Next
            Return resultado
        Catch ex As Exception
            ' A new Exception replaces the original, so the original stack trace survives only as
            ' text inside the message.
            Throw New Exception(ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Function

    ''' <summary>
    ''' Builds the flat row used for the totals per budget line. A payslip id of 0 means that side
    ''' has no payslip. The budget line and concept are trimmed, so Nothing in either throws, and
    ''' the caller gets only the message in a plain Exception.
    ''' </summary>
    Public Sub AñadeDiferenciaConcepto(LineasDiferenciaConceptos As List(Of DiferenciaConceptos), ApellidosNombre As String, IDPERSONA As Integer, idNomOri As Integer, idNomDes As Integer,
                                       AplicacionPresupuestaria As String, DescripcionConcepto As String,
                                       ImporteOrigen As Double, ImporteDestino As Double, Diferencia As Double)
        Try
            Dim difLinea As New DiferenciaConceptos
            difLinea.ApellidosNombre = ApellidosNombre
            difLinea.IdPersona = IDPERSONA
            difLinea.IdNominaTrabajadorCabeceraOrigen = idNomOri
            difLinea.IdNominaTrabajadorCabeceraDestino = idNomDes
            difLinea.AplicacionPresupuestaria = AplicacionPresupuestaria.Trim
            difLinea.NombreConcepto = DescripcionConcepto.Trim
            difLinea.ImporteOrigen = ImporteOrigen
            difLinea.ImporteDestino = ImporteDestino
            difLinea.DiferenciaConcepto = Diferencia

            LineasDiferenciaConceptos.Add(difLinea)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>ucVuelcaProductividad.Calcular_ItemClick: the productivity of the spreadsheet Fichero (.xls, rows 14-300, NIF in J) into PRODUCTIVIDAD and incidences of the month's ordinary payroll; saved.</summary>
    Public Sub VuelcaProductividad(bd As parlamentoEntities, IdNomina As Integer, Fichero As String)
        ' First throws when any of these codes is missing, before the file is opened.
        Dim tipoNomina As Integer = (From x In bd.ENUMERACIONES Where x.CODIGO = "TIPONOM.N").First.IDENUMERACION
        Dim eventual As Integer = (From x In bd.ENUMERACIONES Where x.CODIGO = "TIPPER.EVENTUAL").First.IDENUMERACION
        Dim funcionario As Integer = (From x In bd.ENUMERACIONES Where x.CODIGO = "TIPPER.FUNCIONARIO").First.IDENUMERACION
        Dim laboral As Integer = (From x In bd.ENUMERACIONES Where x.CODIGO = "TIPPER.LABORAL").First.IDENUMERACION
        Dim interino As Integer = (From x In bd.ENUMERACIONES Where x.CODIGO = "TIPPER.INTERINO").First.IDENUMERACION
        Dim spreadsheetControl1 = New Workbook
        ' The file is read as a binary .xls workbook whatever its extension, and only its first
        ' sheet is used below.
        spreadsheetControl1.LoadDocument(Fichero, DocumentFormat.Xls)

        Dim nomP = (From x In bd.NOMINAS Where x.IDNOMINAS = IdNomina).First
        ' Rows 14 to 300 are read, following the layout RellenaTramo writes for a month 9 payroll:
        ' NIF in J, amount to pay in AP, yearly figure in AR. Rows with an empty J are skipped,
        ' which also passes over the blank row and total rows between blocks.
        For f As Integer = 14 To 300
            If spreadsheetControl1.Worksheets(0).Cells("J" & f.ToString).Value.ToString <> "" Then
                Dim dni As String = spreadsheetControl1.Worksheets(0).Cells("J" & f.ToString).Value.ToString

                ' First throws on a NIF that matches no person, which ends the run before
                ' SaveChanges.
                Dim per = (From x In bd.PERSONAS Where x.NIF = dni).First
                Dim productividad As Double = spreadsheetControl1.Worksheets(0).Cells("AP" & f.ToString).Value.NumericValue
                Dim antiguedad As Double = spreadsheetControl1.Worksheets(0).Cells("AR" & f.ToString).Value.NumericValue

                ' There is one PRODUCTIVIDAD row per person, year and month; an existing row is
                ' overwritten, so loading the sheet again replaces its figures. IMPORTEMES is a
                ' twelfth of AR, so 1,800.00 gives 150.00, and IMPORTEPAGADO restarts at 0.
                If per.PRODUCTIVIDAD.Any(Function(x) x.AÑO = nomP.AÑO And x.MES = nomP.MES) Then
                    Dim prod = per.PRODUCTIVIDAD.First(Function(x) x.AÑO = nomP.AÑO And x.MES = nomP.MES)

                    prod.IMPORTETOTAL = antiguedad
                    prod.IMPORTEMES = antiguedad / 12

                    prod.IMPORTEPAGADO = 0
                Else
                    Dim nvp = New PRODUCTIVIDAD
                    nvp.AÑO = nomP.AÑO
                    nvp.MES = nomP.MES
                    nvp.IMPORTETOTAL = antiguedad
                    nvp.IMPORTEMES = antiguedad / 12

                    nvp.IMPORTEPAGADO = 0
                    per.PRODUCTIVIDAD.Add(nvp)
                End If

                ' The incidence, with amount AP, goes to the ordinary (TIPONOM.N) payroll of the
                ' same year and month as IdNomina, which may be a different payroll, and takes
                ' that payroll's dates. First throws if that payroll or a concept described
                ' "PRODUCTIVIDAD" is missing. These lookups run again for every row.
                Dim incc = New INCIDENCIAS
                Dim conceptoT = (From x In bd.CONCEPTOSGENERALES Where x.DESCRIPCION = "PRODUCTIVIDAD").First.IDCONCEPTOSGENERALES
                Dim tipoI = (From x In bd.ENUMERACIONES Where x.CODIGO = "TIPONOM.N").First.IDENUMERACION
                Dim nomNormal = (From x In bd.NOMINAS Where x.AÑO = nomP.AÑO And x.MES = nomP.MES And x.IDTIPO = tipoI).First
                incc.IDNOMINA = nomNormal.IDNOMINAS
                incc.IDCONCEPTOSGENERALES = conceptoT
                incc.FECHAINICIO = nomNormal.FECHAINICIO
                incc.FECHAFIN = nomNormal.FECHAFIN
                incc.AÑONOMINA = nomP.AÑO
                incc.MESNOMINA = nomP.MES
                incc.CANTIDAD = 1
                incc.IMPORTE = productividad
                incc.IRPFFICHA = True
                incc.NOMINANORMAL = True
                incc.NOMINASEGURIDADSOCIAL = True
                incc.COTIZASEGURIDADSOCIAL = False
                incc.IDPERSONA = per.IDPERSONA
                ' The incidence is added through nomNormal.INCIDENCIAS. Every row is stored by the
                ' single SaveChanges after the loop.
                nomNormal.INCIDENCIAS.Add(incc)
            End If
        Next
        bd.SaveChanges()
    End Sub

    ''' <summary>ucCalculoProductividad.Calcular_ItemClick: the productivity sheet of payroll idNomina for the days fi-ff (RellenaTramo moved from ucCalculoProductividad.MetodosExcel).</summary>
    Public Function HojaProductividad(bd As parlamentoEntities, idNomina As Integer, ImporteSemestre As Double, fi As Date, ff As Date) As Workbook
        ' Days are counted inclusively: fi on the 1st and ff on the 30th of the same month give
        ' 30.
        Dim DiasProd As Integer = CInt((ff - fi).TotalDays) + 1
        Dim cabeceras = bd.NOMINATRABAJADORCABECERA.Where(Function(x) x.IDNOMINA = idNomina And x.ESLIQUIDACIONDIPUTADO = False).ToList
        If cabeceras.Count = 0 Then Throw New Exception("La nómina no tiene nóminas de personas")
        ' Officials and interim staff form the first block. Every other payslip, including one
        ' with no TIPOPERSONA, goes to the second.
        Dim EsFuncionario = Function(c As NOMINATRABAJADORCABECERA) c.TIPOPERSONA IsNot Nothing AndAlso (c.TIPOPERSONA.CODIGO = "TIPPER.FUNCIONARIO" Or c.TIPOPERSONA.CODIGO = "TIPPER.INTERINO")
        Dim funcionarios = cabeceras.Where(EsFuncionario).ToList
        Dim laborales = cabeceras.Where(Function(c) Not EsFuncionario(c)).ToList

        Dim wb As New Workbook()
        Dim hoja = wb.Worksheets(0)
        hoja.Cells("I12").Value = "IMPORTE SEMESTRE"
        hoja.Cells("J12").Value = ImporteSemestre
        ' titulos holds cell addresses and texts in pairs, which is why the loop steps by two.
        Dim titulos = {"I13", "NOMBRE", "J13", "NIF", "K13", "TOTAL DEVENGADO", "L13", "PRORRATEO", "M13", "% PRODUCTIVIDAD", "N13", "DIAS A DEDUCIR",
                       "O13", "DIAS", "P13", "% A PERCIBIR", "Q13", "IMPORTE", "R13", "DIAS COMPLEMENTOS", "S13", "PRODUCTIVIDAD", "T13", "A PERCIBIR"}
        For i = 0 To titulos.Length - 1 Step 2
            hoja.Cells(titulos(i)).Value = titulos(i + 1)
        Next
        ' Officials start at row 14 with their total on the row after them, then one empty row,
        ' then the second block and its total. With 3 officials and 2 others, rows 14–16 are
        ' followed by total 17, and rows 19–20 by total 21. Both calls receive 17 and 20;
        ' RellenaTramo adds one to reach 21.
        Dim iniFun As Integer = 14
        Dim totFun As Integer = iniFun + funcionarios.Count
        Dim iniLab As Integer = totFun + 2
        Dim totLab As Integer = iniLab + laborales.Count
        ' Both blocks share the two total rows, so every L and T formula divides by the sum of
        ' both blocks' totals.
        RellenaTramo(bd, funcionarios, iniFun, wb, totFun, totLab - 1, DiasProd, iniFun)
        RellenaTramo(bd, laborales, iniLab, wb, totFun, totLab - 1, DiasProd, iniLab)
        Return wb
    End Function

    ''' <summary>
    ''' Writes one row per payslip of Lisper from row Linea, ordered by name, then a total row for
    ''' K, L, S and T covering LineaIniSum to the last row. LinTotDevFun and LinTotDevLab+1 must be
    ''' the total rows of the two blocks, because the formulas point at them.
    ''' </summary>
    Public Sub RellenaTramo(bd As parlamentoEntities, Lisper As List(Of NOMINATRABAJADORCABECERA), Linea As Integer, wb As Workbook, LinTotDevFun As Integer, LinTotDevLab As Integer,
                             DiasProd As Integer, LineaIniSum As Integer)

        ' The format shows two decimals with a thousands separator and a literal euro sign;
        ' Chr(34) puts the quotes around the sign in the format string.
        Dim FormatoNum As String = "#,##0.00 " & Chr(34) & "€" & Chr(34)
        Dim ColorRojo As Color = Color.FromArgb(255, 255, 0, 0)
        Dim ColorVerde As Color = Color.FromArgb(255, 146, 208, 80)
        Dim ColorAmarillo As Color = Color.FromArgb(255, 255, 255, 0)
        Dim ColorVerdeClaro As Color = Color.FromArgb(255, 0, 176, 80)
        Dim ColorNaranja As Color = Color.FromArgb(255, 255, 192, 0)
        Dim ColorAzulClaro As Color = Color.FromArgb(255, 0, 176, 240)
        Dim ColorMorao As Color = Color.FromArgb(255, 112, 45, 160)
        Dim ColorCreamColumn As Color = Color.FromArgb(255, 255, 242, 204)
        Dim ColorGreenColumn As Color = Color.FromArgb(255, 198, 224, 180)
        Dim ColorRedVal As Color = Color.FromArgb(255, 255, 0, 0)
        Dim ColorAcct As Color = Color.FromArgb(255, 192, 192, 192)
        Dim ColorAntv As Color = Color.FromArgb(255, 231, 230, 230)

        For Each per As NOMINATRABAJADORCABECERA In Lisper.OrderBy(Function(x) x.PERSONAS.APELLIDOSNOMBRE)

            ' Establece los limites
            wb.Worksheets(0).Range("A" & Linea.ToString & ":T" & Linea.ToString).Borders.SetAllBorders(Color.Black, BorderLineStyle.Thin)
            'Datos
            wb.Worksheets(0).Cells("I" & Linea.ToString).Value = per.PERSONAS.APELLIDOSNOMBRE
            wb.Worksheets(0).Cells("J" & Linea.ToString).Value = per.PERSONAS.NIF
            wb.Worksheets(0).Cells("J" & Linea.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Center
            'TOTAL DEVENGOS FUNCIONARIOS
            wb.Worksheets(0).Cells("K" & Linea.ToString).Value = per.TOTALDEVENGADO
            wb.Worksheets(0).Cells("K" & Linea.ToString).NumberFormat = FormatoNum
            'Total días prorrateados
            wb.Worksheets(0).Cells("L" & Linea.ToString).Formula = "=ROUND(K" & Linea.ToString & "/(K$" & LinTotDevFun.ToString & "+K$" & (LinTotDevLab + 1).ToString & ")*J$12;2)"
            wb.Worksheets(0).Cells("L" & Linea.ToString).NumberFormat = FormatoNum
            'Prodüuctividad
            wb.Worksheets(0).Cells("M" & Linea.ToString).Fill.BackgroundColor = ColorCreamColumn
            ' M and N are written as the text values "100" and "0". They are the inputs the user
            ' edits: the productivity percentage and the days to deduct.
            wb.Worksheets(0).Cells("M" & Linea.ToString).Value = "100"
            wb.Worksheets(0).Cells("M" & Linea.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Center
            'Dias a deducir de productividad
            wb.Worksheets(0).Cells("N" & Linea.ToString).Value = "0"

            wb.Worksheets(0).Cells("N" & Linea.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Center
            'Dias en el mes
            wb.Worksheets(0).Cells("O" & Linea.ToString).Value = DiasProd
            wb.Worksheets(0).Cells("O" & Linea.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Center
            ' P mixes two rates: N days at M percent and the remaining days at 100. For example, D
            ' of 180, M of 50 and N of 18 give 5 + 90 = 95.
            wb.Worksheets(0).Cells("P" & Linea.ToString).Formula = "=M" & Linea.ToString & "/" & DiasProd.ToString & "*N" & Linea.ToString &
                                                                 "+100/" & DiasProd.ToString & "*(" & DiasProd.ToString & "-N" & Linea.ToString & ")"
            wb.Worksheets(0).Cells("P" & Linea.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Center
            'Importe total del dia
            wb.Worksheets(0).Cells("Q" & Linea.ToString).Formula = "=L" & Linea.ToString & "*P" & Linea.ToString & "/100"
            wb.Worksheets(0).Cells("Q" & Linea.ToString).NumberFormat = FormatoNum
            'Total complementos
            wb.Worksheets(0).Cells("R" & Linea.ToString).Formula = "=SUM(C" & Linea.ToString & ":H" & Linea.ToString & ")"
            wb.Worksheets(0).Cells("R" & Linea.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Center
            'Funcionario productividad
            wb.Worksheets(0).Cells("S" & Linea.ToString).Formula = "=ROUND(Q" & Linea.ToString & "/" & DiasProd.ToString & "*(" & DiasProd.ToString & "-R" & Linea.ToString & ");2)"
            wb.Worksheets(0).Cells("S" & Linea.ToString).NumberFormat = FormatoNum
            'Laborales productividad
            wb.Worksheets(0).Cells("T" & Linea.ToString).Formula = "=ROUND(S" & Linea.ToString & "/(S$" & LinTotDevFun.ToString & "+S$" & (LinTotDevLab + 1).ToString & ")*J$12;2)"
            wb.Worksheets(0).Cells("T" & Linea.ToString).NumberFormat = FormatoNum
            wb.Worksheets(0).Cells("T" & Linea.ToString).Fill.BackgroundColor = ColorGreenColumn
            'Cálculo segun mes
            If per.NOMINAS.MES = 9 Then
                Dim Tipnom = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPONOM.N").IDENUMERACION
                Dim TipnomS = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPONOM.S").IDENUMERACION
                Dim IdCon = bd.CONCEPTOSGENERALES.First(Function(x) x.DESCRIPCION = "PRODUCTIVIDAD").IDCONCEPTOSGENERALES
                ' IdNom is the ordinary payroll of month 3 of the same year; First throws when it
                ' does not exist.
                Dim IdNom = bd.NOMINAS.First(Function(x) x.AÑO = per.NOMINAS.AÑO And x.MES = 3 And x.IDTIPO = Tipnom).IDNOMINAS

                'Si el trabajador causó baja durante el periodo natural, entonces, tendrá derecho a percibir la productividad en el mes de causar baja
                'el importe que corresponda a los días trabajados hasta la causa de baja ----------> ESTO A PARTIR DE LA ACTUALIZACION DE 2021-03-29
                'Miramos si pidió relación de servicios
                Dim TieneBaja As Boolean = per.PERSONAS.INCIDENCIAS.Any(Function(x) x.IDCONCEPTOSGENERALES = 60)
                Dim Importe As Decimal

                ' TieneBaja is true when the person has any incidence with concept 60. The first
                ' such incidence's IMPORTE goes to AN, and the PRODUCTIVIDAD total of the month 3
                ' payroll goes to AQ, which First requires to exist. Without such an incidence,
                ' both cells are 0.
                If TieneBaja Then
                    'Miramos si devengó productividad. Posible que la de baja sea en febrero
                    Importe = per.PERSONAS.INCIDENCIAS.First(Function(x) x.IDCONCEPTOSGENERALES = 60).IMPORTE
                    wb.Worksheets(0).Cells("AN" & Linea.ToString).Value = Importe
                    wb.Worksheets(0).Cells("AQ" & Linea.ToString).Value = per.PERSONAS.PRODUCTIVIDAD.First(Function(x) x.IDNOMINAS = IdNom).IMPORTETOTAL
                Else
                    wb.Worksheets(0).Cells("AN" & Linea.ToString).Value = 0 'Pago mensual febrero
                    wb.Worksheets(0).Cells("AQ" & Linea.ToString).Value = 0
                End If

                ' AO sums PRORRATAPRODUCTIVIDAD over every payslip of the person whose IDTIPO is
                ' TIPONOM.S.
                Dim TieneSuple As Boolean = per.PERSONAS.NOMINATRABAJADORCABECERA.Any(Function(x) x.IDTIPO = TipnomS)
                'Busco lo prorrateado de la nómina Suplementaria de Enero
                If TieneSuple Then
                    ' Prorrateo marzo
                    wb.Worksheets(0).Cells("AO" & Linea.ToString).Value =
                        per.PERSONAS.NOMINATRABAJADORCABECERA.Where(Function(x) x.IDTIPO = TipnomS).Sum(Function(x) x.PRORRATAPRODUCTIVIDAD)
                Else
                    wb.Worksheets(0).Cells("AO" & Linea.ToString).Value = 0
                End If
                ' Marzo
                wb.Worksheets(0).Cells("AN" & Linea.ToString).NumberFormat = FormatoNum
                wb.Worksheets(0).Cells("AP" & Linea.ToString).Formula = "=T" & Linea.ToString
                ' AR = (AP + AN − AO) / 4 × 12 − AQ, rounded. For example, AP 3,000, AN 0, AO 0
                ' and AQ 6,000 give 9,000 − 6,000 = 3,000.00.
                wb.Worksheets(0).Cells("AR" & Linea.ToString).Formula = "=ROUND((AP" & Linea.ToString & "+AN" & Linea.ToString & "-AO" & Linea.ToString & ")/4*12-AQ" & Linea.ToString & ";2)"
                wb.Worksheets(0).Cells("AO" & Linea.ToString).NumberFormat = FormatoNum
                wb.Worksheets(0).Cells("AP" & Linea.ToString).NumberFormat = FormatoNum
                wb.Worksheets(0).Cells("AQ" & Linea.ToString).NumberFormat = FormatoNum
                wb.Worksheets(0).Cells("AR" & Linea.ToString).NumberFormat = FormatoNum

            End If

            'Encima de lo anterior acumulan todas las productitvidades del mes de marzo
            'Cálculo segun mes
            If per.NOMINAS.MES = 3 Then
                ' The month 3 labels go on row 13 and are rewritten with the same texts for each
                ' person; AR13 is cleared.
                wb.Worksheets(0).Cells("AN13").Value = "A PAGAR EN MARZO"
                wb.Worksheets(0).Cells("AO13").Value = "PRORRATEADO ENERO-FEBRERO"
                wb.Worksheets(0).Cells("AP13").Value = "PAGO TEORICO SEPTIEMBRE"
                wb.Worksheets(0).Cells("AQ13").Value = "IMPORTE PRORRATEO MARZO"
                wb.Worksheets(0).Cells("AR13").Value = ""
                Dim Tipnom = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPONOM.N").IDENUMERACION
                Dim TipnomS = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPONOM.S").IDENUMERACION
                Dim IdCon = bd.CONCEPTOSGENERALES.First(Function(x) x.DESCRIPCION = "PRODUCTIVIDAD").IDCONCEPTOSGENERALES
                Dim IdNom = bd.NOMINAS.First(Function(x) x.AÑO = per.NOMINAS.AÑO And x.MES = 3 And x.IDTIPO = Tipnom).IDNOMINAS
                'Septiembre
                wb.Worksheets(0).Cells("AP" & Linea.ToString).Value = 0
                ' AP holds the total of the person's PRODUCTIVIDAD row for the month 3 ordinary
                ' payroll, or 0 when there is none.
                If per.PERSONAS.PRODUCTIVIDAD.Any(Function(x) x.IDNOMINAS = IdNom) Then
                    wb.Worksheets(0).Cells("AP" & Linea.ToString).Value = per.PERSONAS.PRODUCTIVIDAD.First(Function(x) x.IDNOMINAS = IdNom).IMPORTETOTAL
                End If
                'Prorrateo Enero-Febrero
                'Si el trabajador causó baja durante el periodo natural, entonces, tendrá derecho a percibir la productividad en el mes de causar baja
                'el importe que corresponda a los días trabajados hasta la causa de baja ----------> ESTO A PARTIR DE LA ACTUALIZACION DE 2021-03-29
                'Miramos si pidió relación de servicios
                Dim TieneBaja As Boolean = per.PERSONAS.INCIDENCIAS.Any(Function(x) x.IDCONCEPTOSGENERALES = 60)
                Dim Bajaifp As Double = 0
                Dim Prorrata As Double = 0

                'Una vez hemos metido todas las productividades en marzo, nos vamos a la que tiene la baja
                'que la cantidad en función de los días de prdductividad que tocan para la baja
                If TieneBaja Then
                    'Miramos si devengó productividad. Posible que la de baja sea en febrero
                    Bajaifp = Convert.ToDouble(per.PERSONAS.INCIDENCIAS.First(Function(x) x.IDCONCEPTOSGENERALES = 60).IMPORTE)
                Else
                    'Siempre y cuando esté de alta NO debe tener baja, en ese caso el pago es en la última nómina de productividad
                    'Ese caso no existe en nóminas de functionarios, solo en contratados laborales
                End If
                'Me quedan los prorrateos que están en los funcionarios de Enero y Febrero. Ellos sólo
                Dim SumEne As Boolean = per.PERSONAS.NOMINATRABAJADORCABECERA.Any(Function(x) x.IDTIPO = TipnomS)
                If SumEne Then
                    Prorrata = Convert.ToDouble(per.PERSONAS.NOMINATRABAJADORCABECERA.Where(Function(x) x.IDTIPO = TipnomS).Sum(Function(x) x.PRORRATAPRODUCTIVIDAD))
                    'Pongo el importe resultante
                    wb.Worksheets(0).Cells("AO" & Linea.ToString).Value = Prorrata
                Else
                    wb.Worksheets(0).Cells("AO" & Linea.ToString).Value = 0
                End If
                'Marzo
                wb.Worksheets(0).Cells("AN" & Linea.ToString).NumberFormat = FormatoNum
                wb.Worksheets(0).Cells("AN" & Linea.ToString).Formula = "=T" & Linea.ToString
                ' AQ = (AP + AN − AO) / 10 × 12 − AP, rounded, where AN takes T. For example, AP
                ' 0, AN 1,000 and AO 0 give 1,200.00.
                wb.Worksheets(0).Cells("AQ" & Linea.ToString).Formula = "=ROUND((AP" & Linea.ToString & "+AN" & Linea.ToString & "-AO" & Linea.ToString & ")/10*12-AP" & Linea.ToString & ";2)"

                wb.Worksheets(0).Cells("AO" & Linea.ToString).NumberFormat = FormatoNum
                wb.Worksheets(0).Cells("AP" & Linea.ToString).NumberFormat = FormatoNum
                wb.Worksheets(0).Cells("AQ" & Linea.ToString).NumberFormat = FormatoNum
                wb.Worksheets(0).Cells("AR" & Linea.ToString).NumberFormat = FormatoNum

            End If

            ' After the last person, Linea is one row past the block, which is where its total row
            ' goes.
            Linea += 1
        Next

        'Sumas

        wb.Worksheets(0).Cells("K" & Linea.ToString).Formula = "=SUM(K" & LineaIniSum.ToString & ":K" & (Linea - 1).ToString & ")"
        wb.Worksheets(0).Cells("K" & Linea.ToString).NumberFormat = FormatoNum
        wb.Worksheets(0).Cells("K" & Linea.ToString).Font.Bold = True
        wb.Worksheets(0).Cells("K" & Linea.ToString).Borders.SetAllBorders(Color.Black, BorderLineStyle.Thin)

        ' These total cells are the ones the L and T formulas of both blocks divide by, so they
        ' must stay on the rows HojaProductividad passes in.
        wb.Worksheets(0).Cells("L" & Linea.ToString).Formula = "=SUM(L" & LineaIniSum.ToString & ":L" & (Linea - 1).ToString & ")"
        wb.Worksheets(0).Cells("L" & Linea.ToString).NumberFormat = FormatoNum
        wb.Worksheets(0).Cells("L" & Linea.ToString).Font.Bold = True
        wb.Worksheets(0).Cells("L" & Linea.ToString).Borders.SetAllBorders(Color.Black, BorderLineStyle.Thin)

        wb.Worksheets(0).Cells("S" & Linea.ToString).Formula = "=SUM(S" & LineaIniSum.ToString & ":S" & (Linea - 1).ToString & ")"
        wb.Worksheets(0).Cells("S" & Linea.ToString).NumberFormat = FormatoNum
        wb.Worksheets(0).Cells("S" & Linea.ToString).Font.Bold = True
        wb.Worksheets(0).Cells("S" & Linea.ToString).Borders.SetAllBorders(Color.Black, BorderLineStyle.Thin)

        wb.Worksheets(0).Cells("T" & Linea.ToString).Formula = "=SUM(T" & LineaIniSum.ToString & ":T" & (Linea - 1).ToString & ")"
        wb.Worksheets(0).Cells("T" & Linea.ToString).NumberFormat = FormatoNum
        wb.Worksheets(0).Cells("T" & Linea.ToString).Font.Bold = True
        wb.Worksheets(0).Cells("T" & Linea.ToString).Borders.SetAllBorders(Color.Black, BorderLineStyle.Thin)

    End Sub

    ''' <summary>ucGenerarPdfNominillas.GenerarPdfs: the PDF payslip of each chosen payslip of payroll Nomina to the SFTP store (a person's second one is appended); saved. Estado: the progress text.</summary>
    Public Sub GeneraNominillas(bd As parlamentoEntities, Seleccionados As List(Of NOMINATRABAJADORCABECERA), Nomina As NOMINAS, EsLiquidacionDiputado As Boolean, Estado As Action(Of String))
        ' All enumerations are loaded into bd with one query before the payslips are generated.
        Dim additionalElements = (From n In bd.ENUMERACIONES
                     Select n).ToList

        ' One SFTP connection serves every payslip; it is opened before the loop and closed after
        ' it.
        Dim Ssh = bdParlamento.Utilidades.ConectaServidorSftp(bd)

        Ssh.Connect()

        Dim PersonasListadas As New List(Of Integer)

        For Each ntc In Seleccionados
            Dim EsSegunda As Boolean = False
            ' PersonasListadas tracks the persons already generated in this run. A person's first
            ' payslip gets EsSegunda False and any later one gets True, so two payslips of the
            ' same person in Seleccionados produce a first and a second.
            If PersonasListadas.Contains(ntc.IDPERSONA) Then
                EsSegunda = True
            Else
                PersonasListadas.Add(ntc.IDPERSONA)
            End If
            Estado("Generando PDF Nominilla de " & ntc.PERSONAS.APELLIDOSNOMBRE & " ...")
            If Not EsLiquidacionDiputado Then
                ' The period is AÑO*100+MES, which puts the month in the last two digits: month 3
                ' of year Y gives Y*100+3. EsLiquidacionDiputado chooses between "Nomina" and
                ' "Liquidacion".
                Informes.GeneraNominilla(ntc, ntc.PERSONAS, bd, Nomina.DESCRIPCION, Nomina.AÑO * 100 + Nomina.MES, "Nomina", Ssh, EsSegunda)
            Else
                Informes.GeneraNominilla(ntc, ntc.PERSONAS, bd, Nomina.DESCRIPCION, Nomina.AÑO * 100 + Nomina.MES, "Liquidacion", Ssh, EsSegunda)
            End If

        Next

        Ssh.Disconnect()

        ' Saves whatever bd tracked as changed during the run.
        bd.SaveChanges()
    End Sub

    ''' <summary>ucAmpliacionJubilaciones' grid (moved from its ObtieneDataContext): the payrolls of officials on extended service.</summary>
    Public Function NominasAmpliacionICO(bd As parlamentoEntities) As IQueryable(Of NOMINAS)
        ' Both queries are deferred. Nothing runs here; the filter executes when the caller
        ' enumerates the result, so bd must still be alive at that point.
        Dim periodosAmpliacionICO = From p In bd.PERIODOS
                                    Where p.ESAMPLIACIONICO = True
                                    Order By p.FECHAINICIO

        ' A payroll qualifies when its person's PERIODOS is a period flagged ESAMPLIACIONICO, the
        ' person has AMPLIACIONICOACTIVA, the contract enumeration is CONTRATO.FUNCIONARIO, and
        ' the payroll has an incidence of type ICO. Results are ordered by name.
        Dim NominasICO = From x In bd.NOMINAS
                         Where periodosAmpliacionICO.Contains(x.PERSONAS.PERIODOS) AndAlso x.PERSONAS.AMPLIACIONICOACTIVA AndAlso x.PERSONAS.ENUMERACIONES.CODIGO = "CONTRATO.FUNCIONARIO" AndAlso x.INCIDENCIAS.Any(Function(y) y.TIPOSINCIDENCIA.CODIGO = "ICO")
                         Order By x.PERSONAS.APELLIDOSNOMBRE
        Return NominasICO
    End Function

    ''' <summary>
    ''' ucNomina Acts 12-14: one accrual (DEVENGOS, key A, not yet audited) per payslip of payroll idNomina for its payee
    ''' (GestionDevengos.ObtienePerceptor): 12 the staff payslips and 13 the deputies' liquidations
    ''' (IRPF earnings and withholding), 14 the pay in kind (valuation and payment on account). Inferred from their readers:
    ''' Model 190 (key A, FECHA's year, VALORACION/INGRESOSACUENTAEFECTUADOS), the pay-in-kind summary (Informes.ResumenNomina: IDNOMINA,
    ''' EJERCICIO/MES, DIPUTADO in CONCEPTO) and the sheets that leave out accruals with IDNOMINA. A payslip whose payee
    ''' already has an accrual of this payroll and origin is skipped. Returns how many were added.
    ''' </summary>
    Public Function GeneraDevengos(bd As parlamentoEntities, idNomina As Integer, idAccion As Integer) As Integer
        Dim n = bd.NOMINAS.First(Function(x) x.IDNOMINAS = idNomina)
        ' Action 13 selects the deputies' liquidation payslips; 12 and 14 both use the ordinary
        ' ones.
        Dim liquidacion As Boolean = idAccion = 13
        ' ORIGENDATO tells the three kinds apart: 14 gives "PAGO ESPECIE", 13 gives "LIQUIDACION",
        ' and any other value gives "NOMINA".
        Dim origen As String = If(idAccion = 14, "PAGO ESPECIE", If(liquidacion, "LIQUIDACION", "NOMINA"))
        Dim idClave = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CLAVDEV.A").IDENUMERACION
        ' The accrual date is the payroll's FECHAPAGO or, without one, the first day of its month;
        ' in that case CInt throws if AÑO or MES is Nothing.
        Dim fecha As Date = If(n.FECHAPAGO, New Date(CInt(n.AÑO), CInt(n.MES), 1))
        Dim añadidos As Integer = 0
        For Each c In bd.NOMINATRABAJADORCABECERA.Where(Function(x) x.IDNOMINA = idNomina AndAlso x.ESLIQUIDACIONDIPUTADO = liquidacion).ToList
            Dim nif As String = c.PERSONAS.NIF
            ' A payee who already has an accrual of this payroll and origin is skipped. Each new
            ' accrual is saved at once, so a later payslip of the same person in this loop is also
            ' skipped, and running the action again adds only the missing accruals.
            If bd.DEVENGOS.Any(Function(x) x.IDNOMINA = idNomina AndAlso x.ORIGENDATO = origen AndAlso x.PERCEPTORES.NIFPERCEPTOR = nif) Then Continue For
            Dim d As New DEVENGOS With {.IDNOMINA = idNomina, .ORIGENDATO = origen, .IDCLAVE = idClave, .FECHA = fecha, .EJERCICIO = n.AÑO, .MES = n.MES}
            If idAccion = 14 Then
                ' Payslips with no pay-in-kind lines produce nothing; a null IMPORTE or CUOTA
                ' counts as 0.
                If Not c.NOMINATRABAJADORPAGOESPECIE.Any Then Continue For
                d.VALORACION = c.NOMINATRABAJADORPAGOESPECIE.Sum(Function(x) If(x.IMPORTE, 0))
                d.INGRESOSACUENTAEFECTUADOS = c.NOMINATRABAJADORPAGOESPECIE.Sum(Function(x) If(x.CUOTA, 0))
                ' The " DIPUTADO" suffix marks payslips whose person type code starts with
                ' "TIPPER.DIP".
                d.CONCEPTO = "PAGO EN ESPECIE " & n.DESCRIPCION & If(c.TIPOPERSONA IsNot Nothing AndAlso c.TIPOPERSONA.CODIGO.StartsWith("TIPPER.DIP"), " DIPUTADO", "")
            Else
                ' PERCEPCIONESINTEGRAS falls back to 0 when TOTALHABERES is Nothing.
                d.PERCEPCIONESINTEGRAS = If(c.TOTALHABERES, 0)
                d.RETENCIONES = c.TOTALIRPF
                d.CONCEPTO = If(liquidacion, "LIQUIDACION DIPUTADO ", "") & n.DESCRIPCION
            End If
            ' ObtienePerceptor receives the NIF and name and returns the payee whose DEVENGOS gets
            ' the accrual. The save right after it is what the duplicate check above depends on.
            GestionDevengos.ObtienePerceptor(bd, nif, c.PERSONAS.APELLIDOSNOMBRE, 0).DEVENGOS.Add(d)
            bd.SaveChanges()
            ' añadidos counts only saved accruals; skipped payslips are not counted.
            añadidos += 1
        Next
        Return añadidos
    End Function

    ''' <summary>
    ''' ucNomina.ObtieneDataContext: the payroll NOMINAS by IDNOMINAS (a new open one of this month, added to bd, when
    ''' Nothing) and the rows of its grids: the payslips of the kind EsLiquidacion by name, its incidences of that kind, the
    ''' other retributions of its month and the sick leaves that overlap its month.
    ''' </summary>
    Public Function ObtieneNomina(bd As parlamentoEntities, ValorCampoIndice As Object, _EsLiquidacion As Boolean, ByRef Cabeceras As List(Of NOMINATRABAJADORCABECERA),
                                 ByRef Incidencias As List(Of INCIDENCIAS), ByRef OtrasRetribuciones As List(Of OTRASRETRIBUCIONES), ByRef Enfermedades As List(Of bdParlamento.ENFERMEDADES)) As NOMINAS
        Dim n As NOMINAS
        ' Without an id, a new open payroll of today's year and month is created and added to bd.
        ' It is inserted only when the caller saves, and its payslip and incidence lists start
        ' empty.
        If ValorCampoIndice Is Nothing Then
            n = New NOMINAS With {.AÑO = Today.Year, .MES = Today.Month, .ABIERTA = True}
            bd.NOMINAS.AddObject(n)
        Else
            ' CInt accepts a number or numeric text as the id; First throws if no payroll has that
            ' id.
            Dim id As Integer = CInt(ValorCampoIndice)
            n = bd.NOMINAS.First(Function(x) x.IDNOMINAS = id)
        End If
        ' Payslips with no person sort first, under an empty name.
        Cabeceras = n.NOMINATRABAJADORCABECERA.Where(Function(x) x.ESLIQUIDACIONDIPUTADO = _EsLiquidacion).OrderBy(Function(x) If(x.PERSONAS Is Nothing, "", x.PERSONAS.APELLIDOSNOMBRE)).ToList
        Incidencias = n.INCIDENCIAS.Where(Function(x) x.ESDELIQUIDACION = _EsLiquidacion).ToList
        ' A missing year or month reads as 0, and the sick-leave window then falls back to today's
        ' year and to January.
        Dim año As Integer = n.AÑO.GetValueOrDefault, mes As Integer = n.MES.GetValueOrDefault
        OtrasRetribuciones = bd.OTRASRETRIBUCIONES.Where(Function(x) x.AÑO = año And x.MES = mes).ToList
        Dim inicio As New Date(If(año > 0, año, Today.Year), If(mes > 0, mes, 1), 1)
        ' fin is the last day of the month, so month 4 runs from the 1st to the 30th.
        Dim fin As Date = inicio.AddMonths(1).AddDays(-1)
        ' A sick leave overlaps when it starts on or before fin and either has no end or ends on
        ' or after inicio. A leave that began in an earlier month and is still open is therefore
        ' included.
        Enfermedades = bd.ENFERMEDADES.Where(Function(x) x.FECHAINICIO <= fin And (x.FECHAFIN Is Nothing Or x.FECHAFIN >= inicio)).ToList
        Return n
    End Function

    ''' <summary>ucNomina's new incidence row: of payroll n, its year and month, of the kind EsLiquidacion, quantity 1.</summary>
    Public Function NuevaIncidencia(n As NOMINAS, _EsLiquidacion As Boolean) As INCIDENCIAS
        ' The incidence copies the payroll's id, year, month and dates. It is added through
        ' n.INCIDENCIAS, so bd tracks it with the payroll and the caller's save inserts it.
        Dim i As New INCIDENCIAS With {.IDNOMINA = n.IDNOMINAS, .AÑONOMINA = n.AÑO, .MESNOMINA = n.MES, .FECHAINICIO = n.FECHAINICIO, .FECHAFIN = n.FECHAFIN, .ESDELIQUIDACION = _EsLiquidacion, .CANTIDAD = 1}
        n.INCIDENCIAS.Add(i)
        Return i
    End Function

    ''' <summary>ucNomina's new other-retribution row: of payroll n's year and month, added to bd.</summary>
    Public Function NuevaOtraRetribucion(bd As parlamentoEntities, n As NOMINAS) As OTRASRETRIBUCIONES
        ' Only year and month are set; the row is added to bd and inserted when the caller saves.
        Dim o As New OTRASRETRIBUCIONES With {.AÑO = n.AÑO, .MES = n.MES}
        bd.OTRASRETRIBUCIONES.AddObject(o)
        Return o
    End Function

End Module
