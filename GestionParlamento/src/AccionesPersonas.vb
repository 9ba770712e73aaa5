' Runs the data side of the person list and person screen against the entity context bd that each
' caller passes in. Anything that needs the user arrives as a delegate: NoEncontrada for unknown
' NIFs and Pregunta for the Yes/No question. Six procedures end with SaveChanges: the two imports,
' the regularisation cause, the job posts, the deletion of later payslips and the complementary
' periods. GeneraAmortizaciones, EliminaAmortizacion, CopiaIncidencia and ReduceFoto only change
' tracked entities and leave saving to the caller. The query functions return materialised lists,
' and AcumuladoConcepto holds the rows of AcumuladoAño.
Imports System.IO
Imports bdParlamento

''' <summary>
''' The person list's rows and the data work of its actions (ucPersonas.ApLineas_EjecutarAccion, cases 3, 4
''' and 6), moved unchanged out of the screen so that they run without WPF; the screen keeps its dialogs.
''' </summary>
Public Module AccionesPersonas

    ''' <summary>Persons by surname and name: those still in service (no FECHABAJA or a later one) unless
    ''' Bajas, and no deputies (type TIPPER.ALTOCARGO, as ucDiputados) unless Diputados.</summary>
    Public Function ObtienePersonas(bd As parlamentoEntities, Bajas As Boolean, Diputados As Boolean) As List(Of PERSONAS)
        ' The cast to Integer? makes FirstOrDefault give Nothing, not 0, when no enumeration has
        ' this code.
        Dim idTipoAltoCargo = (From x In bd.ENUMERACIONES Where x.CODIGO = "TIPPER.ALTOCARGO" Select CType(x.IDENUMERACION, Integer?)).FirstOrDefault
        ' Now is read once, so every row is compared with the same instant, which is sent to the
        ' query as a parameter.
        Dim ahora = Now
        ' Persons with no type are kept even when Diputados is False. A FECHABAJA equal to ahora
        ' counts as a leave, so only a later date keeps the person in service unless Bajas is
        ' True.
        Dim q = From p In bd.PERSONAS
                Where (Bajas OrElse p.FECHABAJA Is Nothing OrElse p.FECHABAJA > ahora) AndAlso (Diputados OrElse p.IDTIPO Is Nothing OrElse p.IDTIPO <> idTipoAltoCargo)
                Order By p.APELLIDOS, p.NOMBRE
        ' The query is deferred until here, so ToList is where the database is read.
        Return q.ToList
    End Function

    ''' <summary>Case 3: each line "NIF;amount" sets PERSONAS.SEGUROACCIDENTE; an unknown NIF goes to NoEncontrada.</summary>
    Public Sub ImportaSegurosAccidente(bd As parlamentoEntities, Fichero As String, NoEncontrada As Action(Of String))
        ' Using closes the file even when a line fails to parse. Such an exception leaves before
        ' SaveChanges, so this call saves nothing, although lines already applied stay changed in
        ' bd.
        Using stream As TextReader = File.OpenText(Fichero)
        Dim str As String = ""
        Dim Val = ""
        ' ReadLine returns Nothing at end of file. That last read is skipped by the check inside
        ' and then ends the loop.
        Do
            str = stream.ReadLine()
            If Not str Is Nothing Then
                ' A line without ';' splits into one element, so reading values(1) below throws.
                Dim values = str.Split(";")
                Val = values(0).Trim
                ' Both the file NIF and the stored NIF are trimmed, so stored values padded with
                ' spaces still match. Any and then First query twice, and when several persons
                ' share a NIF only the first one returned is updated.
                If bd.PERSONAS.Any(Function(x) x.NIF.Trim = Val) Then
                    Dim persona = bd.PERSONAS.First(Function(x) x.NIF.Trim = Val)
                    ' Double.Parse uses the current culture, so the file's decimal separator must
                    ' be the machine's, e.g. "1234,56" gives 1234.56 under a comma-decimal
                    ' culture.
                    persona.SEGUROACCIDENTE = Double.Parse(values(1))
                Else
                    ' The trimmed NIF is reported and the loop goes on, so unknown lines are
                    ' skipped without stopping the import.
                    NoEncontrada(Val)
                End If
            End If
        Loop Until str Is Nothing
        stream.Close()
        End Using
        ' A single SaveChanges commits every line's change together after the whole file has been
        ' read.
        bd.SaveChanges()
    End Sub

    ''' <summary>Case 4: each line "NIF;year;month;total" adds or updates the person's PRODUCTIVIDAD of that month.</summary>
    Public Sub ImportaProductividades(bd As parlamentoEntities, Fichero As String, NoEncontrada As Action(Of String))
        Using stream As TextReader = File.OpenText(Fichero)
        Dim str As String = ""
        Dim Val = ""
        Do
            str = stream.ReadLine()
            If Not str Is Nothing Then
                Dim values = str.Split(";")
                Val = values(0).Trim
                ' Unlike the accident insurance import, the stored NIF is not trimmed here, so a
                ' stored value with spaces does not match and is reported as not found.
                If bd.PERSONAS.Any(Function(x) x.NIF = Val) Then
                    Dim persona = bd.PERSONAS.First(Function(x) x.NIF = Val)
                    ' The month's row is searched in memory over the person's PRODUCTIVIDAD
                    ' collection, using the raw year and month fields of the line.
                    If persona.PRODUCTIVIDAD.Count(Function(x) x.AÑO = values(1) And x.MES = values(2)) > 0 Then
                        Dim productividad = persona.PRODUCTIVIDAD.First(Function(x) x.AÑO = values(1) And x.MES = values(2))
                        productividad.AÑO = Integer.Parse(values(1))
                        productividad.MES = Integer.Parse(values(2))
                        productividad.IMPORTETOTAL = Double.Parse(values(3))
                        ' The monthly amount is a twelfth of the total, e.g. 1200 gives 100.
                        productividad.IMPORTEMES = productividad.IMPORTETOTAL / 12
                        ' An amount already paid survives a re-import. Only an empty IMPORTEPAGADO
                        ' is set to 0.
                        If productividad.IMPORTEPAGADO Is Nothing Then
                            productividad.IMPORTEPAGADO = 0
                        End If

                    Else
                        ' The new row is added through the person's collection, so the
                        ' relationship links it to the person when saved.
                        Dim nueva As New PRODUCTIVIDAD
                        nueva.AÑO = Integer.Parse(values(1))
                        nueva.MES = Integer.Parse(values(2))
                        nueva.IMPORTETOTAL = Double.Parse(values(3))
                        nueva.IMPORTEMES = nueva.IMPORTETOTAL / 12
                        nueva.IMPORTEPAGADO = 0
                        persona.PRODUCTIVIDAD.Add(nueva)
                    End If
                Else
                    NoEncontrada(Val)
                End If
            End If
        Loop Until str Is Nothing
        stream.Close()
        End Using
        bd.SaveChanges()
    End Sub

    ''' <summary>Case 6: leaves set only the regularisation cause flag CAUSAREGULARIZACION &amp; Causa.VALORALFABETICO1.</summary>
    Public Sub EstableceCausaRegularizacion(bd As parlamentoEntities, Personas As List(Of PERSONAS), Causa As ENUMERACIONES)
        ' A person whose SITUACIONACTUALIRPF is Nothing makes the first assignment below throw,
        ' and nothing is saved.
        For Each persona In Personas
            Dim si = persona.SITUACIONACTUALIRPF
            ' All eleven flags are cleared first, so only the chosen flag stays True afterwards.
            si.CAUSAREGULARIZACION1 = False
            si.CAUSAREGULARIZACION2 = False
            si.CAUSAREGULARIZACION3 = False
            si.CAUSAREGULARIZACION4 = False
            si.CAUSAREGULARIZACION5 = False
            si.CAUSAREGULARIZACION6 = False
            si.CAUSAREGULARIZACION7 = False
            si.CAUSAREGULARIZACION8 = False
            si.CAUSAREGULARIZACION9 = False
            si.CAUSAREGULARIZACION10 = False
            si.CAUSAREGULARIZACION11 = False
            ' The property name is built from the cause's VALORALFABETICO1, so "3" sets
            ' CAUSAREGULARIZACION3. A value that names no property makes GetProperty return
            ' Nothing and SetValue throw, before SaveChanges is reached.
            si.GetType.GetProperty("CAUSAREGULARIZACION" & Causa.VALORALFABETICO1).SetValue(si, True)
        Next
        bd.SaveChanges()
    End Sub

    ''' <summary>dxwCausasRegularizacion (moved unchanged): the enumerations of group CAUREG, by description.</summary>
    Public Function CausasRegularizacion(bd As parlamentoEntities) As List(Of ENUMERACIONES)
        ' The group is filtered through the GRUPOSENUMERACIONES navigation, which the query turns
        ' into a join.
        Return (From x In bd.ENUMERACIONES Where x.GRUPOSENUMERACIONES.GRUPO = "CAUREG" Order By x.DESCRIPCION).ToList()
    End Function

    ''' <summary>"Impresión de varias nóminas" (dxwImpresionVariasNominas, ucPersona.MenusContextuales template -1): the person's
    ''' payslips that have their PDF (the FICHEROS of IDFICHERONOMINA, whose bytes the print merges), newest first.</summary>
    Public Function NominasConPdf(bd As parlamentoEntities, IDPERSONA As Integer) As List(Of NOMINATRABAJADORCABECERA)
        ' Only payslips whose linked FICHEROS row has bytes are listed, newest year first, then
        ' newest month within the year.
        Return (From x In bd.NOMINATRABAJADORCABECERA Where x.IDPERSONA = IDPERSONA AndAlso x.FICHEROS.FICHERO IsNot Nothing
                Order By x.AÑONOMINA Descending, x.MESNOMINA Descending).ToList()
    End Function

    ''' <summary>Year-to-date of a payslip (ucPersona "Acumulado del Año"): the person's payslip lines of that year up to
    ''' that month, summed by concept code and description.</summary>
    Public Function AcumuladoAño(n As NOMINATRABAJADORCABECERA) As List(Of AcumuladoConcepto)
        ' This runs in memory over the person's loaded payslips, not as a database query. For a
        ' payslip of month 6 it takes months 1 to 6 of the same year and of the same kind (deputy
        ' settlement or not), so ordinary payslips and allowances never mix. Grouping by both code
        ' and description gives two rows when one code appears with two descriptions. A missing
        ' deduction counts as 0.
        Return (From c In n.PERSONAS.NOMINATRABAJADORCABECERA
                Where c.AÑONOMINA = n.AÑONOMINA AndAlso c.MESNOMINA <= n.MESNOMINA AndAlso c.ESLIQUIDACIONDIPUTADO = n.ESLIQUIDACIONDIPUTADO
                From l In c.NOMINATRABAJADORLINEA
                Group l By l.CODIGOCONCEPTO, l.DESCRIPCIONCONCEPTO Into g = Group
                Order By CODIGOCONCEPTO
                Select New AcumuladoConcepto With {.Concepto = CODIGOCONCEPTO, .Descripcion = DESCRIPCIONCONCEPTO,
                    .Retribuciones = g.Sum(Function(x) x.TOTALRETRIBUCIONES), .Deducciones = g.Sum(Function(x) If(x.TOTALDEDUCCIONES, 0D))}).ToList
    End Function

    ''' <summary>ucPersona "Copiar Incidencia": a copy of a settlement incidence for the settlement Nomina.</summary>
    Public Function CopiaIncidencia(i As INCIDENCIAS, Nomina As NOMINAS) As INCIDENCIAS
        ' The copy keeps the person, concepts, quantity, amount and text of i. It is marked as a
        ' settlement, keeps the source payroll in IDNOMINAORIGEN and takes its id, year and month
        ' from Nomina.
        Dim c As New INCIDENCIAS With {.IDPERSONA = i.IDPERSONA, .IDCONCEPTONOMINA = i.IDCONCEPTONOMINA, .IDCONCEPTOSGENERALES = i.IDCONCEPTOSGENERALES, .IDCONCEPTOGENERAL = i.IDCONCEPTOGENERAL,
            .CANTIDAD = i.CANTIDAD, .IMPORTE = i.IMPORTE, .TEXTO = i.TEXTO, .ESDELIQUIDACION = True, .IDNOMINAORIGEN = i.IDNOMINA,
            .IDNOMINA = Nomina.IDNOMINAS, .AÑONOMINA = Nomina.AÑO, .MESNOMINA = Nomina.MES,
            .NOMINANORMAL = i.NOMINANORMAL, .NOMINASEGURIDADSOCIAL = i.NOMINASEGURIDADSOCIAL, .IRPFFICHA = i.IRPFFICHA}
        ' The copy joins the person's collection, so it is stored when the caller saves the
        ' context. The original incidence is left unchanged.
        i.PERSONAS.INCIDENCIAS.Add(c)
        Return c
    End Function

    ''' <summary>ucGenInc (GEINHO): the clockings with an incidence of the persons lp between two days, by person and hour.</summary>
    Public Function ObtieneIncidenciasHorario(bd As parlamentoEntities, lp As List(Of PERSONAS), FechaInicio As Date, FechaFin As Date) As List(Of PICADAS)
        ' The ids are taken into a plain list so that Contains can be turned into an IN clause in
        ' the query.
        Dim ids = lp.Select(Function(x) x.IDPERSONA).ToList
        ' The upper bound is exclusive and falls at the start of the day after FechaFin. With
        ' FechaFin on day 10 at 17:30, clockings up to 23:59:59 on day 10 are included. Times of
        ' day in both inputs are dropped.
        Dim hasta = FechaFin.Date.AddDays(1)
        Return (From x In bd.PICADAS Where x.IDINCIDENCIA IsNot Nothing AndAlso ids.Contains(x.IDPERSONA.Value) AndAlso x.HORA >= FechaInicio.Date AndAlso x.HORA < hasta
                Order By x.PERSONAS.APELLIDOS, x.PERSONAS.NOMBRE, x.HORA).ToList
    End Function

    ''' <summary>ucPersona.Liquidaciones btGenerarAmortizacion_Click (moved unchanged): the loan's schedule is deleted and
    ''' rebuilt, one instalment a month from its start payroll, interest in kind at NOM.PIBE. Not saved.</summary>
    Public Sub GeneraAmortizaciones(bd As parlamentoEntities, PR As PRESTAMOS)
        ' The schedule starts from the loan's current balance, not its amount. That balance drives
        ' the interest and the last instalment.
        Dim Saldo As Double = CDbl(PR.SALDO)
        Dim AMOR As AMORTIZACIONESPRESTAMOS
        ' VALORNUMERICO1 of NOM.PIBE is used as a yearly percentage. If the code is missing, First
        ' throws before any instalment is deleted.
        Dim InteresBanco As Decimal = (From x In bd.ENUMERACIONES Where x.CODIGO = "NOM.PIBE").First.VALORNUMERICO1
        ' The start payroll gives the year and month of the first instalment.
        Dim NOM As bdParlamento.NOMINAS = (From n In bd.NOMINAS Where n.IDNOMINAS = PR.IDNOMINAINICIO).First
        Dim AñoNomina As Integer = NOM.AÑO
        Dim MesNomina As Integer = NOM.MES
        ' Deleting counts down so the indexes still to be read stay valid as each deleted
        ' instalment leaves the collection.
        Dim TAM = PR.AMORTIZACIONESPRESTAMOS.Count - 1
        For c As Integer = TAM To 0 Step -1
            bd.AMORTIZACIONESPRESTAMOS.DeleteObject(PR.AMORTIZACIONESPRESTAMOS(c))
        Next
        PR.AMORTIZACIONESPRESTAMOS.Clear()
        ' MESES instalments are built. With 0 the loop does not run and the schedule is left
        ' empty.
        Dim Contador As Integer = PR.MESES
        For mc = 1 To Contador
            AMOR = New AMORTIZACIONESPRESTAMOS
            AMOR.AMORTIZADO = False
            AMOR.AÑO = AñoNomina
            AMOR.MES = MesNomina
            AMOR.INTERESBANCOESPAÑA = InteresBanco
            ' Each instalment is an equal share rounded to cents, e.g. 1000 over 3 months gives
            ' 333.33.
            AMOR.CANTIDADAMORTIZADA = Math.Round(CDec(PR.IMPORTE / PR.MESES), 2, MidpointRounding.AwayFromZero)
            AMOR.INTERESBANCOESPAÑA = InteresBanco
            ' The last instalment takes the remaining balance and so absorbs the rounding. For
            ' 1000 over 3 months the balance after two instalments is 333.34, and that is the last
            ' one.
            If mc = PR.MESES Then AMOR.CANTIDADAMORTIZADA = Math.Round(Saldo, 2, MidpointRounding.AwayFromZero)
            ' Interest in kind is computed on the balance before this instalment, e.g. 1000 at 3
            ' gives 1000 × 3 / 100 / 12 = 2.50.
            AMOR.IMPORTEPAGOESPECIE = Math.Round(Saldo * CDbl(InteresBanco) / 100 / 12, 2, MidpointRounding.AwayFromZero)
            ' Math.Max keeps the balance from going below 0 when the start balance is smaller than
            ' the loan amount.
            Saldo = Math.Round(Math.Max(0, Saldo - CDbl(AMOR.CANTIDADAMORTIZADA.Value)), 2, MidpointRounding.AwayFromZero)
            MesNomina += 1
            ' Month 12 moves on to month 1 of the next year.
            If MesNomina > 12 Then
                AñoNomina += 1
                MesNomina = 1
            End If
            ' SALDORESTANTE is the balance after this instalment has been taken off.
            AMOR.SALDORESTANTE = Saldo
            PR.AMORTIZACIONESPRESTAMOS.Add(AMOR)
        Next
    End Sub

    ''' <summary>ucPersona.Amortizaciones btEliminaAmortizacion_Click: an instalment not yet repaid leaves the context (not
    ''' saved); False, and nothing done, for a repaid one.</summary>
    Public Function EliminaAmortizacion(bd As parlamentoEntities, o As AMORTIZACIONESPRESTAMOS) As Boolean
        ' A repaid instalment is left alone and the caller gets False.
        If o.AMORTIZADO Then Return False
        ' The instalment is only marked deleted. The row is removed when the caller saves.
        bd.AMORTIZACIONESPRESTAMOS.DeleteObject(o)
        Return True
    End Function

    ''' <summary>ucCrearTipoPuestoTrabajoEnPersona action 1 (moved unchanged): each person's open job post ends the
    ''' day before fechaalta and a post of type iTipoPuesto, with its concepts, starts on it. Saved.</summary>
    Public Sub CreaPuestosTrabajo(bd As parlamentoEntities, personas As List(Of PERSONAS), iTipoPuesto As Integer, fechaalta As Date)
        ' The old post ends the day before the new one starts, so the two never overlap: a start
        ' on day 15 closes the old post on day 14.
        Dim fechabaja = fechaalta.AddDays(-1)
        ' With no type chosen the id is 0, and the First below then throws unless a
        ' type with id 0 exists.
        Dim tp = bd.TIPOSPUESTOSTRABAJO.First(Function(x) x.IDTIPOPUESTO = iTipoPuesto)
        ' ToList iterates over a snapshot of the list passed in.
        For Each p In personas.ToList()
            ' A person with no open post makes First throw, which stops the loop before anything
            ' is saved. With several open posts only the first is closed.
            Dim puestoAnterior = p.PUESTOSTRABAJO.First(Function(x) Not x.FECHAFIN.HasValue)

            puestoAnterior.FECHAFIN = fechabaja

            Dim pt = New bdParlamento.PUESTOSTRABAJO
            ' The post is added before its fields are set, so it is already tracked through the
            ' person.
            p.PUESTOSTRABAJO.Add(pt)

            pt.FECHAINICIO = fechaalta

            pt.NIVEL = tp.NIVEL
            pt.EPIGRAFE = tp.EPIGRAFE
            pt.GRUPOTARIFA = tp.GRUPOTARIFA
            ' The person type of the new post comes from the post type's IDTIPOPERSONA.
            pt.IDTIPO = tp.IDTIPOPERSONA
            pt.IDTIPOPUESTOTRABAJO = iTipoPuesto
            pt.IDOCUPACION = tp.IDOCUPACION
            pt.IDGRUPOFUNCIONARIO = tp.IDGRUPOFUNCIONARIO

            pt.LIQUIDAPAGA = False

            ' Each template concept is copied into a new row, so later edits to the post type do
            ' not reach posts already created.
            For Each cpt In tp.CONCEPTOSTIPOSPUESTOSTRABAJO.ToList
                Dim cps As New bdParlamento.CONCEPTOSPUESTOSDETRABAJO
                pt.CONCEPTOSPUESTOSDETRABAJO.Add(cps)

                cps.NOMBRE = cpt.NOMBRE
                cps.DESCRIPCION = cpt.DESCRIPCION
                cps.IMPORTE = cpt.IMPORTE
                cps.CONCEPTOAPLPRES = cpt.CONCEPTOAPLPRES

                cps.APLICACIONPRESUPUESTARIA = cpt.APLICACIONPRESUPUESTARIA

                cps.RETRIBUCIONES = cpt.RETRIBUCIONES
                cps.DEDUCCIONES = cpt.DEDUCCIONES
                cps.COTIZASEGURIDADSOCIAL = cpt.COTIZASEGURIDADSOCIAL
                cps.COTIZAIRPF = cpt.COTIZAIRPF

                cps.EXTRA = cpt.EXTRA

                cps.IDCONCEPTOGENERAL = cpt.IDCONCEPTOGENERAL
            Next

        Next
        ' A single SaveChanges stores all closed and new posts for every person together.
        bd.SaveChanges()
    End Sub

    ''' <summary>ucPersona.GuardarEliminar apCL_AntesGuardar (moved unchanged): a stored photo wider or taller than 600 px is
    ''' resized to fit 600x600 and kept as JPEG; nothing when the save is already cancelled.</summary>
    Public Sub ReduceFoto(jnt As PERSONAS, Cancelar As Boolean)
        ' The If operator evaluates only the chosen branch, so a cancelled save never touches the
        ' file. Without a linked file, or with empty bytes, nothing is done either.
        Dim tieneImagen = If(Not Cancelar, jnt.IDFICHEROFOTO IsNot Nothing AndAlso jnt.FICHEROS.FICHERO IsNot Nothing AndAlso jnt.FICHEROS.FICHERO.Length > 0, False)
        If tieneImagen Then
            Dim img As Drawing.Image = Drawing.Image.FromStream(New IO.MemoryStream(jnt.FICHEROS.FICHERO))
            ' Either side above 600 is enough: 800x400 is resized, 600x400 is not.
            If img.Width > 600 Or img.Height > 600 Then
                Dim imn As Drawing.Image = norbeno.Imagen.ResizeImage(img, New Drawing.Size(600, 600), True)
                Dim ms = New IO.MemoryStream()
                ' The resized photo is stored as JPEG whatever its source format. Photos within
                ' 600x600 keep their original bytes and format.
                imn.Save(ms, Drawing.Imaging.ImageFormat.Jpeg)
                ' The new bytes only change the tracked FICHEROS row, which the save then underway
                ' stores.
                jnt.FICHEROS.FICHERO = ms.ToArray()
                ms.Dispose()
                imn.Dispose()
            End If
            img.Dispose()
        End If
    End Sub

    ''' <summary>ucPersona.MenusContextuales apCL_DespuesGuardar (moved unchanged): after a leave is saved, the later payslips
    ''' without incidences (ordinary, then deputy allowances) are deleted with their PDFs on the SFTP server when
    ''' Pregunta (the screen's Yes/No box) says so. Saved.</summary>
    Public Sub EliminaNominasPosterioresBaja(bd As parlamentoEntities, per As PERSONAS, Pregunta As Func(Of String, Boolean))
        'Ordinarias

        If per.FECHABAJA.HasValue Then
            ' Only payslips whose payroll starts strictly after the leave date count, so a payroll
            ' starting on the leave day is kept. Payslips with any incidence are always kept.
            If per.NOMINATRABAJADORCABECERA.Any(Function(x) x.NOMINAS.FECHAINICIO > x.PERSONAS.FECHABAJA.Value And x.INCIDENCIAS.Count = 0 And Not x.ESLIQUIDACIONDIPUTADO) Then
                ' Nothing is deleted or connected unless Pregunta returns True.
                If Pregunta("Atención, existen nóminas sin incidencias posteriores a la fecha de baja de esta persona. ¿Desea eliminar estas nóminas?") Then
                    Dim sftp As Renci.SshNet.SftpClient = bdParlamento.Utilidades.ConectaServidorSftp(bd)
                    ' Each SFTP operation waits at most one second before failing.
                    sftp.OperationTimeout = TimeSpan.FromMilliseconds(1000)
                    sftp.Connect()

                    ' The same filter is materialised into a list, so deleting rows does not
                    ' disturb enumeration of the person's collection.
                    Dim elenco As List(Of NOMINATRABAJADORCABECERA) = per.NOMINATRABAJADORCABECERA.Where(Function(x) x.NOMINAS.FECHAINICIO > x.PERSONAS.FECHABAJA.Value And x.INCIDENCIAS.Count = 0 And Not x.ESLIQUIDACIONDIPUTADO).ToList
                    ' The list is walked from last to first.
                    For i As Integer = elenco.Count - 1 To 0 Step -1

                        Dim ruta As String = "nominas/ordinarias/"
                        Dim per1 As NOMINATRABAJADORCABECERA = elenco(i)
                        If per1.ESLIQUIDACIONDIPUTADO Then ruta = "nominas/dietas/"
                        ' The month is padded to two digits, so month 3 becomes "03". The file
                        ' name is the one the payslip run uploads (Informes.GeneraNominilla):
                        ' YYYYMM-IDPERSONA.pdf.
                        Dim file As String = ruta & "/" & per1.NOMINAS.AÑO.ToString & "/" & per1.NOMINAS.MES.ToString.PadLeft(2, "0") & "/" & per1.NOMINAS.AÑO.ToString & per1.NOMINAS.MES.ToString.PadLeft(2, "0") & "-" & per1.IDPERSONA.ToString & ".pdf"
                        ' A PDF missing on the server is skipped, and the payslip row is deleted
                        ' all the same.
                        If sftp.Exists(file) Then
                            sftp.DeleteFile(file)
                        End If
                        ' The payslip is only marked deleted here. The rows go to the database
                        ' with SaveChanges below.
                        bd.DeleteObject(elenco(i))
                    Next

                    bd.SaveChanges()
                    sftp.Disconnect()
                End If
            End If
        End If

        ' Deputy allowances are handled in a second pass with their own question, after the
        ' ordinary payslips have been saved.
        If per.FECHABAJA.HasValue Then
            If per.NOMINATRABAJADORCABECERA.Any(Function(x) x.NOMINAS.FECHAINICIO > x.PERSONAS.FECHABAJA.Value And x.INCIDENCIAS.Count = 0 And x.ESLIQUIDACIONDIPUTADO) Then
                If Pregunta("Atención, existen dietas sin incidencias posteriores a la fecha de baja de dietas de esta persona. ¿Desea eliminar estas dietas?") Then
                    Dim sftp As Renci.SshNet.SftpClient = bdParlamento.Utilidades.ConectaServidorSftp(bd)
                    sftp.OperationTimeout = TimeSpan.FromMilliseconds(1000)
                    sftp.Connect()
                    Dim elenco As List(Of NOMINATRABAJADORCABECERA) = per.NOMINATRABAJADORCABECERA.Where(Function(x) x.NOMINAS.FECHAINICIO > x.PERSONAS.FECHABAJA.Value And x.INCIDENCIAS.Count = 0 And x.ESLIQUIDACIONDIPUTADO).ToList
                    For i As Integer = elenco.Count - 1 To 0 Step -1

                        Dim ruta As String = "nominas/ordinarias/"
                        Dim per1 As NOMINATRABAJADORCABECERA = elenco(i)
                        ' In this pass every payslip is a deputy settlement, so the PDFs are
                        ' looked for under nominas/dietas.
                        If per1.ESLIQUIDACIONDIPUTADO Then ruta = "nominas/dietas/"
                        Dim file As String = ruta & "/" & per1.NOMINAS.AÑO.ToString & "/" & per1.NOMINAS.MES.ToString.PadLeft(2, "0") & "/" & per1.NOMINAS.AÑO.ToString & per1.NOMINAS.MES.ToString.PadLeft(2, "0") & "-" & per1.IDPERSONA.ToString & ".pdf"
                        If sftp.Exists(file) Then
                            sftp.DeleteFile(file)
                        End If
                        bd.DeleteObject(elenco(i))
                    Next

                    ' The allowance deletions are saved before the SFTP connection is closed.
                    bd.SaveChanges()
                    sftp.Disconnect()
                End If
            End If
        End If


    End Sub

    ''' <summary>ucPersona.PeriodosComplementaria GenerarPerCom (moved unchanged): the complementary payslip nom gets the periods and
    ''' bands of the same month's social security payslip, its base prorated by days. Saved.</summary>
    Public Sub GeneraPeriodosComplementaria(bd As parlamentoEntities, nom As NOMINATRABAJADORCABECERA)
        ' The source is the same person's payslip for the same year and month whose payroll
        ' description contains "SEGURIDAD SOCIAL". If there is none, First throws before anything
        ' changes.
        Dim nomFS As NOMINATRABAJADORCABECERA = (From x In bd.NOMINATRABAJADORCABECERA Where (x.IDPERSONA = nom.IDPERSONA And x.MESNOMINA = nom.MESNOMINA And x.AÑONOMINA = nom.AÑONOMINA) And x.NOMINAS.DESCRIPCION.Contains("SEGURIDAD SOCIAL")).First
        ' The complementary payslip's earlier periods are deleted first, so running again replaces
        ' them instead of adding duplicates.
        For Each i In nom.PERIODOSSILTRA.ToList
            bd.DeleteObject(i)
        Next
        ' The prorating base is TOTALDEVENGADO, unless a line with IDENUMERACIONCONCEPTONOMINA
        ' 1070 exists, in which case that line's IMPORTE is used.
        Dim tot As Decimal = nom.TOTALDEVENGADO
        If nom.NOMINATRABAJADORLINEA.Any(Function(x) x.IDENUMERACIONCONCEPTONOMINA = 1070) Then
            tot = nom.NOMINATRABAJADORLINEA.Where(Function(x) x.IDENUMERACIONCONCEPTONOMINA = 1070).First.IMPORTE
        End If
        ' dTotPer is the day total of the source periods and divides the base below.
        Dim dTotPer = nomFS.PERIODOSSILTRA.Sum(Function(x) x.DIAS)
        Dim idContratACT = (From x In bd.ENUMERACIONES Where x.CODIGO = "TIPPERTRAM.ACTI").First.IDENUMERACION
        Dim idContratBAJ = (From x In bd.ENUMERACIONES Where x.CODIGO = "TIPPERTRAM.RJOR").First.IDENUMERACION
        Dim totSegSoc As Double = 0
        Dim hayBaja As Boolean = False
        ' hayBaja is True when any of the person's ENFERMEDADES has MOTIVOEXCLUSION set.
        If nom.PERSONAS.ENFERMEDADES.Any(Function(x) x.MOTIVOEXCLUSION = True) = True Then hayBaja = True
        For Each iP In nomFS.PERIODOSSILTRA.ToList
            ' In a month other than 1 with no hayBaja every source period is copied. In month 1,
            ' or when hayBaja is True, only periods of type TIPPERTRAM.ACTI or TIPPERTRAM.RJOR are
            ' copied.
            If (nom.MESNOMINA <> 1 AndAlso hayBaja = False) OrElse
                    (hayBaja = True AndAlso (iP.IDTIPOPERIODOTRAMO = idContratACT OrElse iP.IDTIPOPERIODOTRAMO = idContratBAJ)) OrElse
                    nom.MESNOMINA = 1 AndAlso (iP.IDTIPOPERIODOTRAMO = idContratACT OrElse iP.IDTIPOPERIODOTRAMO = idContratBAJ) Then
                Dim p As New PERIODOSSILTRA
                nom.PERIODOSSILTRA.Add(p)
                p.FECHAINICIO = iP.FECHAINICIO
                p.FECHAFIN = iP.FECHAFIN
                p.DIAS = iP.DIAS
                p.CNAE = iP.CNAE
                p.IDCONTRATO = iP.IDCONTRATO
                p.IDTIPOLIQUIDACION = iP.IDTIPOLIQUIDACION
                p.NUMEROLIQUIDACION = iP.NUMEROLIQUIDACION
                p.GRUPOTARIFA = iP.GRUPOTARIFA
                p.OCUPACION = iP.OCUPACION
                p.REDUCCIONJORNADA = iP.REDUCCIONJORNADA
                p.IDCUENTACOTIZACIONPATRONAL = iP.IDCUENTACOTIZACIONPATRONAL
                p.IDTIPOPERIODOTRAMO = iP.IDTIPOPERIODOTRAMO
                ' These sums collect company and worker shares by the first digit of the band code
                ' (5, 6 or 7) for the summary bands below.
                Dim gTrabEmpRG As Double = 0
                Dim gTrabTraRG As Double = 0
                Dim gTrabEmpH As Double = 0
                Dim gTrabTraH As Double = 0
                Dim gTrabEmpAT As Double = 0
                Dim gTrabTraAT As Double = 0
                Dim impTra500 As Double = 0
                Dim impTot As Double = 0
                Dim imp563 As Double = 0
                ' Bands whose amount and both percentages are 0 are not copied.
                For Each i In iP.TRAMOSSILTRA.Where(Function(x) x.IMPORTE <> 0 OrElse x.PORCENTAJEEMPRESA <> 0 OrElse x.PORCENTAJETRABAJADOR <> 0).ToList
                    ' The base is prorated by days: tot 3000 over dTotPer 30 for a 10-day period
                    ' gives 1000.00, the same for every band of the period.
                    Dim impReal As Double = Math.Round(Convert.ToDouble((tot / dTotPer) * p.DIAS), 2, MidpointRounding.AwayFromZero)
                    Dim tP As New TRAMOSSILTRA
                    p.TRAMOSSILTRA.Add(tP)
                    tP.IDTIPOTRAMO = i.IDTIPOTRAMO
                    tP.PORCENTAJEEMPRESA = i.PORCENTAJEEMPRESA
                    tP.PORCENTAJETRABAJADOR = i.PORCENTAJETRABAJADOR
                    tP.IMPORTE = impReal
                    ' Band "01" keeps the source amount instead of the prorated base.
                    If i.TIPOSTRAMOS.CODIGO = "01" Then tP.IMPORTE = i.IMPORTE
                    ' The company share is the base times its percentage, e.g. 1000 × 23.6 / 100 =
                    ' 236.00.
                    tP.IMPORTEEMPRESA = Math.Round(impReal * Convert.ToDouble(i.PORCENTAJEEMPRESA) / 100, 2, MidpointRounding.AwayFromZero)
                    ' Band "500" stores its source amount, the prorated base and its company share
                    ' for bands 563 and 571. Those bands see these values only when band 500 comes
                    ' earlier in the iteration; otherwise they see 0.
                    If i.TIPOSTRAMOS.CODIGO = "500" Then impTra500 = Convert.ToDouble(i.IMPORTE) : impTot = impReal : imp563 = Convert.ToDouble(tP.IMPORTEEMPRESA)
                    If i.TIPOSTRAMOS.CODIGO = "563" Then
                        If impTra500 <> 0 Then
                            ' Band 563 scales its source company amount by the prorated base over
                            ' the source 500 amount: 40 × 1000 / 2000 = 20.00.
                            tP.IMPORTEEMPRESA = Math.Round(Convert.ToDouble(i.IMPORTEEMPRESA) / impTra500 * impTot, 2, MidpointRounding.AwayFromZero)
                        Else
                            ' With no 500 amount seen, the source company amount is multiplied by
                            ' this fixed factor instead.
                            tP.IMPORTEEMPRESA = Math.Round(Convert.ToDouble(i.IMPORTEEMPRESA) * 0.004878049, 2, MidpointRounding.AwayFromZero)
                        End If
                        tP.IMPORTE = 0
                    End If
                    If i.TIPOSTRAMOS.CODIGO = "571" Then
                        ' Band 571 takes three quarters of band 500's company share, e.g. 236
                        ' gives 177.00.
                        tP.IMPORTEEMPRESA = Math.Round(imp563 * 0.75, 2, MidpointRounding.AwayFromZero)
                        tP.IMPORTE = 0
                    End If
                    tP.IMPORTETRABAJADOR = Math.Round(impReal * Convert.ToDouble(i.PORCENTAJETRABAJADOR) / 100, 2, MidpointRounding.AwayFromZero)
                    tP.IMPORTEGLOBAL = tP.IMPORTEEMPRESA + tP.IMPORTETRABAJADOR
                    ' Codes starting with 5, 6 or 7 feed the matching sums. Codes 563 and 571 are
                    ' subtracted from the 5 group, and every other code, such as "01", feeds no
                    ' sum.
                    Select Case i.TIPOSTRAMOS.CODIGO.Substring(0, 1)
                        Case "5"
                            If i.TIPOSTRAMOS.CODIGO.Trim = "563" Or i.TIPOSTRAMOS.CODIGO.Trim = "571" Then
                                gTrabEmpRG = gTrabEmpRG - Convert.ToDouble(tP.IMPORTEEMPRESA)
                                gTrabTraRG = gTrabTraRG - Convert.ToDouble(tP.IMPORTETRABAJADOR)
                            Else
                                gTrabEmpRG = gTrabEmpRG + Convert.ToDouble(tP.IMPORTEEMPRESA)
                                gTrabTraRG = gTrabTraRG + Convert.ToDouble(tP.IMPORTETRABAJADOR)
                            End If
                        Case "6"
                            gTrabEmpH = gTrabEmpH + Convert.ToDouble(tP.IMPORTEEMPRESA)
                            gTrabTraH = gTrabTraH + Convert.ToDouble(tP.IMPORTETRABAJADOR)
                        Case "7"
                            gTrabEmpAT = gTrabEmpAT + Convert.ToDouble(tP.IMPORTEEMPRESA)
                            gTrabTraAT = gTrabTraAT + Convert.ToDouble(tP.IMPORTETRABAJADOR)
                    End Select
                Next
                'Aqui vamos a rellenar los finales
                Dim tPa As New TRAMOSSILTRA
                p.TRAMOSSILTRA.Add(tPa)
                Dim idRT As Integer
                'CONTINGENCIAS COMUNES
                idRT = (From x In bd.TIPOSTRAMOS Where x.CODIGO = "598").First.IDTIPOTRAMOS
                tPa.IDTIPOTRAMO = idRT
                tPa.IMPORTEEMPRESA = gTrabEmpRG
                tPa.IMPORTETRABAJADOR = gTrabTraRG
                ' The global amount is the company share plus the worker share, e.g. 120 + 20 =
                ' 140.
                tPa.IMPORTEGLOBAL = gTrabEmpRG + gTrabTraRG
                tPa = New TRAMOSSILTRA
                p.TRAMOSSILTRA.Add(tPa)
                'CONTINGENCIAS PROFESIONALES
                idRT = (From x In bd.TIPOSTRAMOS Where x.CODIGO = "698").First.IDTIPOTRAMOS
                tPa.IDTIPOTRAMO = idRT
                tPa.IMPORTEEMPRESA = gTrabEmpH
                tPa.IMPORTETRABAJADOR = gTrabTraH
                tPa.IMPORTEGLOBAL = gTrabEmpH + gTrabTraH
                tPa = New TRAMOSSILTRA
                p.TRAMOSSILTRA.Add(tPa)
                'DESEMPLEO
                idRT = (From x In bd.TIPOSTRAMOS Where x.CODIGO = "798").First.IDTIPOTRAMOS
                tPa.IDTIPOTRAMO = idRT
                tPa.IMPORTEEMPRESA = gTrabEmpAT
                tPa.IMPORTETRABAJADOR = gTrabTraAT
                tPa.IMPORTEGLOBAL = gTrabEmpAT + gTrabTraAT
                tPa = New TRAMOSSILTRA
                p.TRAMOSSILTRA.Add(tPa)
                'TOTAL
                idRT = (From x In bd.TIPOSTRAMOS Where x.CODIGO = "998").First.IDTIPOTRAMOS
                tPa.IDTIPOTRAMO = idRT
                ' Band 998 adds up the three groups for each side.
                tPa.IMPORTEEMPRESA = gTrabEmpRG + gTrabEmpH + gTrabEmpAT
                tPa.IMPORTETRABAJADOR = gTrabTraRG + gTrabTraH + gTrabTraAT
                tPa.IMPORTEGLOBAL = tPa.IMPORTEEMPRESA + tPa.IMPORTETRABAJADOR
                ' Only worker shares go into totSegSoc, summed over every copied period.
                totSegSoc = totSegSoc + gTrabTraRG + gTrabTraH + gTrabTraAT
            End If
        Next
        ' The deduction lines are rewritten only when the number of copied periods differs from
        ' the source payslip's.
        If nom.PERIODOSSILTRA.Count <> nomFS.PERIODOSSILTRA.Count Then
            Dim perCon = "parate"
            Dim tDeden As Double = 0
            For Each i In nom.NOMINATRABAJADORLINEA.Where(Function(x) x.PERCEPCIONDEDUCCION = perCon).ToList
                ' Each line whose PERCEPCIONDEDUCCION equals perCon gets totSegSoc as its amount.
                ' Its total is that amount times CANTIDAD, e.g. 63.50 × 1 = 63.50.
                i.IMPORTE = totSegSoc
                i.TOTALDEDUCCIONES = Math.Round(CDec(i.IMPORTE * i.CANTIDAD), 2, MidpointRounding.AwayFromZero)
                tDeden = tDeden + i.TOTALDEDUCCIONES
            Next
            ' TOTALSEGURIDADSOCIAL becomes the sum of the rewritten lines, and 0 when no line
            ' matches.
            nom.TOTALSEGURIDADSOCIAL = tDeden
        End If
        ' Deleted periods, new periods and bands, and any rewritten lines are saved together.
        bd.SaveChanges()
    End Sub

End Module

''' <summary>A row of AcumuladoAño.</summary>
Public Class AcumuladoConcepto
    ''' <summary>
    ''' Concepto and Descripcion are the grouping key. Retribuciones and Deducciones are the group
    ''' sums, with a missing deduction counted as 0.
    ''' </summary>
    Public Property Concepto As String
    Public Property Descripcion As String
    Public Property Retribuciones As Decimal
    Public Property Deducciones As Decimal
End Class
