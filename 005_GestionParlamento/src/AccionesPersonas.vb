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
        Dim iof = (From x In bd.ENUMERACIONES Where x.CODIGO = "TIPPER.ALTOCARGO" Select CType(x.IDENUMERACION, Integer?)).FirstOrDefault
        Dim ahora = Now
        Dim q = From p In bd.PERSONAS
                Where (Bajas OrElse p.FECHABAJA Is Nothing OrElse p.FECHABAJA > ahora) AndAlso (Diputados OrElse p.IDTIPO Is Nothing OrElse p.IDTIPO <> iof)
                Order By p.APELLIDOS, p.NOMBRE
        Return q.ToList
    End Function

    ''' <summary>Case 3: each line "NIF;amount" sets PERSONAS.SEGUROACCIDENTE; an unknown NIF goes to NoEncontrada.</summary>
    Public Sub ImportaSegurosAccidente(bd As parlamentoEntities, Fichero As String, NoEncontrada As Action(Of String))
        Dim stream As TextReader = File.OpenText(Fichero)
        Dim str As String = ""
        Dim Val = ""
        Do
            str = stream.ReadLine()
            If Not str Is Nothing Then
                Dim values = str.Split(";")
                Val = values(0).Trim
                ' Both sides are trimmed, so padding in the stored NIF or in the
                ' file does not stop a match. Each line is "NIF;amount".
                If bd.PERSONAS.Any(Function(x) x.NIF.Trim = Val) Then
                    Dim persona = bd.PERSONAS.First(Function(x) x.NIF.Trim = Val)
                    persona.SEGUROACCIDENTE = Double.Parse(values(1))
                Else
                    ' An unknown NIF is only reported, and the rest of the file is
                    ' still read.
                    NoEncontrada(Val)
                End If
            End If
        Loop Until str Is Nothing
        stream.Close()
        bd.SaveChanges()
    End Sub

    ''' <summary>Case 4: each line "NIF;year;month;total" adds or updates the person's PRODUCTIVIDAD of that month.</summary>
    Public Sub ImportaProductividades(bd As parlamentoEntities, Fichero As String, NoEncontrada As Action(Of String))
        Dim stream As TextReader = File.OpenText(Fichero)
        Dim str As String = ""
        Dim Val = ""
        Do
            str = stream.ReadLine()
            If Not str Is Nothing Then
                ' Each line is "NIF;year;month;total". A value that does not parse
                ' throws out of the loop before SaveChanges is reached.
                Dim values = str.Split(";")
                Val = values(0).Trim
                ' Unlike the accident-insurance import, the NIF here is compared
                ' untrimmed. A stored NIF with padding is not matched, and the
                ' line is reported.
                If bd.PERSONAS.Any(Function(x) x.NIF = Val) Then
                    Dim persona = bd.PERSONAS.First(Function(x) x.NIF = Val)
                    ' A record for the same year and month is updated, so one file
                    ' line never adds a duplicate month.
                    If persona.PRODUCTIVIDAD.Count(Function(x) x.AÑO = values(1) And x.MES = values(2)) > 0 Then
                        Dim productividad = persona.PRODUCTIVIDAD.First(Function(x) x.AÑO = values(1) And x.MES = values(2))
                        productividad.AÑO = Integer.Parse(values(1))
                        productividad.MES = Integer.Parse(values(2))
                        productividad.IMPORTETOTAL = Double.Parse(values(3))
                        ' The monthly amount is one twelfth of the total. For
                        ' example, 1200 gives 100.
                        productividad.IMPORTEMES = productividad.IMPORTETOTAL / 12
                        ' An existing paid amount is kept, and only a null is set
                        ' to 0. A new record starts at 0.
                        If productividad.IMPORTEPAGADO Is Nothing Then
                            productividad.IMPORTEPAGADO = 0
                        End If

                    Else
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
        bd.SaveChanges()
    End Sub

    ''' <summary>Case 6: leaves set only the regularisation cause flag CAUSAREGULARIZACION &amp; Causa.VALORALFABETICO1.</summary>
    Public Sub EstableceCausaRegularizacion(bd As parlamentoEntities, Personas As List(Of PERSONAS), Causa As ENUMERACIONES)
        For Each persona In Personas
            Dim si = persona.SITUACIONACTUALIRPF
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
            ' Exactly one cause stays set: all eleven flags are cleared first,
            ' then the one named "CAUSAREGULARIZACION" plus VALORALFABETICO1 of
            ' the chosen cause is set, for example "3" sets CAUSAREGULARIZACION3.
            ' If no property has that name, GetProperty returns Nothing and the
            ' call throws before SaveChanges.
            si.GetType.GetProperty("CAUSAREGULARIZACION" & Causa.VALORALFABETICO1).SetValue(si, True)
        Next
        bd.SaveChanges()
    End Sub

    ''' <summary>Year-to-date of a payslip (ucPersona "Acumulado del Año"): the person's payslip lines of that year up to
    ''' that month, summed by concept code and description.</summary>
    Public Function AcumuladoAño(n As NOMINATRABAJADORCABECERA) As List(Of AcumuladoConcepto)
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
        Dim c As New INCIDENCIAS With {.IDPERSONA = i.IDPERSONA, .IDCONCEPTONOMINA = i.IDCONCEPTONOMINA, .IDCONCEPTOGENERAL = i.IDCONCEPTOGENERAL,
            .CANTIDAD = i.CANTIDAD, .IMPORTE = i.IMPORTE, .TEXTO = i.TEXTO, .ESDELIQUIDACION = True, .IDNOMINAORIGEN = i.IDNOMINA,
            .IDNOMINA = Nomina.IDNOMINAS, .AÑONOMINA = Nomina.AÑO, .MESNOMINA = Nomina.MES,
            .NOMINANORMAL = i.NOMINANORMAL, .NOMINASEGURIDADSOCIAL = i.NOMINASEGURIDADSOCIAL, .IRPFFICHA = i.IRPFFICHA}
        i.PERSONAS.INCIDENCIAS.Add(c)
        Return c
    End Function

    ''' <summary>ucGenInc (GEINHO): the clockings with an incidence of the persons lp between two days, by person and hour.</summary>
    Public Function ObtieneIncidenciasHorario(bd As parlamentoEntities, lp As List(Of PERSONAS), FechaInicio As Date, FechaFin As Date) As List(Of PICADAS)
        Dim ids = lp.Select(Function(x) x.IDPERSONA).ToList
        Dim hasta = FechaFin.Date.AddDays(1)
        Return (From x In bd.PICADAS Where x.IDINCIDENCIA IsNot Nothing AndAlso ids.Contains(x.IDPERSONA.Value) AndAlso x.HORA >= FechaInicio.Date AndAlso x.HORA < hasta
                Order By x.PERSONAS.APELLIDOS, x.PERSONAS.NOMBRE, x.HORA).ToList
    End Function

    ''' <summary>J56, ucPersona.9 btGenerarAmortizacion_Click (moved unchanged): the loan's schedule is deleted and
    ''' rebuilt, one instalment a month from its start payroll, interest in kind at NOM.PIBE. Not saved.</summary>
    Public Sub GeneraAmortizaciones(bd As parlamentoEntities, PR As PRESTAMOS)
        ' The plan starts from the loan's stored SALDO, not from IMPORTE.
        Dim Saldo As Double = CDbl(PR.SALDO)
        Dim AMOR As AMORTIZACIONESPRESTAMOS
        Dim InteresBanco As Decimal = (From x In bd.ENUMERACIONES Where x.CODIGO = "NOM.PIBE").First.VALORNUMERICO1
        Dim NOM As bdParlamento.NOMINAS = (From n In bd.NOMINAS Where n.IDNOMINAS = PR.IDNOMINAINICIO).First
        Dim AñoNomina As Integer = NOM.AÑO
        Dim MesNomina As Integer = NOM.MES
        ' Deletes from the context from the last index down, so a removal never shifts an
        ' index still to visit. The collection is cleared afterwards.
        Dim TAM = PR.AMORTIZACIONESPRESTAMOS.Count - 1
        For c As Integer = TAM To 0 Step -1
            bd.AMORTIZACIONESPRESTAMOS.DeleteObject(PR.AMORTIZACIONESPRESTAMOS(c))
        Next
        PR.AMORTIZACIONESPRESTAMOS.Clear()
        Dim Contador As Integer = PR.MESES
        For mc = 1 To Contador
            AMOR = New AMORTIZACIONESPRESTAMOS
            AMOR.AMORTIZADO = False
            AMOR.AÑO = AñoNomina
            AMOR.MES = MesNomina
            AMOR.INTERESBANCOESPAÑA = InteresBanco
            ' Instalments are equal and rounded to cents. For IMPORTE 1000 over 3 months,
            ' each is 333.33, and the last takes what remains, 333.34.
            AMOR.CANTIDADAMORTIZADA = Math.Round(CDec(PR.IMPORTE / PR.MESES), 2, MidpointRounding.AwayFromZero)
            AMOR.INTERESBANCOESPAÑA = InteresBanco
            ' The last instalment is the remaining balance, so rounding differences end up
            ' there.
            If mc = PR.MESES Then AMOR.CANTIDADAMORTIZADA = Math.Round(Saldo, 2, MidpointRounding.AwayFromZero)
            ' Interest in kind is charged on the balance before this instalment. A balance
            ' of 1000 at 3 gives 1000*3/100/12 = 2.50.
            AMOR.IMPORTEPAGOESPECIE = Math.Round(Saldo * CDbl(InteresBanco) / 100 / 12, 2, MidpointRounding.AwayFromZero)
            ' Math.Max keeps the balance at zero when an instalment exceeds what is left
            ' of SALDO.
            Saldo = Math.Round(Math.Max(0, Saldo - CDbl(AMOR.CANTIDADAMORTIZADA.Value)), 2, MidpointRounding.AwayFromZero)
            ' The first instalment falls in the starting payroll's month. Month 12 rolls
            ' over to month 1 of the next year.
            MesNomina += 1
            If MesNomina > 12 Then
                AñoNomina += 1
                MesNomina = 1
            End If
            AMOR.SALDORESTANTE = Saldo
            PR.AMORTIZACIONESPRESTAMOS.Add(AMOR)
        Next
    End Sub

    ''' <summary>J56, ucPersona.14 btEliminaAmortizacion_Click: an instalment not yet repaid leaves the context (not
    ''' saved); False, and nothing done, for a repaid one.</summary>
    Public Function EliminaAmortizacion(bd As parlamentoEntities, o As AMORTIZACIONESPRESTAMOS) As Boolean
        If o.AMORTIZADO Then Return False
        bd.AMORTIZACIONESPRESTAMOS.DeleteObject(o)
        Return True
    End Function

    ''' <summary>J61, ucCrearTipoPuestoTrabajoEnPersona action 1 (moved unchanged): each person's open job post ends the
    ''' day before fechaalta and a post of type iTipoPuesto, with its concepts, starts on it. Saved.</summary>
    Public Sub CreaPuestosTrabajo(bd As parlamentoEntities, personas As List(Of PERSONAS), iTipoPuesto As Integer, fechaalta As Date)
        ' The old position ends the day before the new one starts, so the two never
        ' overlap: a start on the 10th closes the old one on the 9th.
        Dim fechabaja = fechaalta.AddDays(-1)
        ' With no type chosen the id is 0, and the First below then throws unless a
        ' type with id 0 exists.
        Dim tp = bd.TIPOSPUESTOSTRABAJO.First(Function(x) x.IDTIPOPUESTO = iTipoPuesto)
        For Each p In personas.ToList()
            ' Only the first open position (no FECHAFIN) is closed. If a selected
            ' person has none, First throws and the loop stops before SaveChanges, so
            ' nothing is stored for anyone.
            Dim puestoAnterior = p.PUESTOSTRABAJO.First(Function(x) Not x.FECHAFIN.HasValue)

            puestoAnterior.FECHAFIN = fechabaja

            Dim pt = New bdParlamento.PUESTOSTRABAJO
            p.PUESTOSTRABAJO.Add(pt)

            pt.FECHAINICIO = fechaalta

            pt.NIVEL = tp.NIVEL
            pt.EPIGRAFE = tp.EPIGRAFE
            pt.GRUPOTARIFA = tp.GRUPOTARIFA
            ' The person type comes from the type's IDTIPOPERSONA.
            pt.IDTIPO = tp.IDTIPOPERSONA
            pt.IDTIPOPUESTOTRABAJO = iTipoPuesto
            pt.IDOCUPACION = tp.IDOCUPACION
            pt.IDGRUPOFUNCIONARIO = tp.IDGRUPOFUNCIONARIO

            pt.LIQUIDAPAGA = False

            ' Concepts are copied into new rows per person, so the new position holds
            ' its own amounts rather than pointing at the type's.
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
        ' One SaveChanges after the loop, so every selected person is written in a
        ' single call.
        bd.SaveChanges()
    End Sub

End Module

''' <summary>A row of AcumuladoAño.</summary>
Public Class AcumuladoConcepto
    Public Property Concepto As String
    Public Property Descripcion As String
    Public Property Retribuciones As Decimal
    Public Property Deducciones As Decimal
End Class
