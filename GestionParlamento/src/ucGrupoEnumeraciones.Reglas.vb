Imports bdParlamento

''' <summary>
''' The save rules of ucGrupoEnumeraciones (enumeration groups NOM and SIND), moved unchanged out of its
''' AntesGuardar/DespuesGuardar handlers, whose DevExpress ItemClickEventArgs signature cannot run under Mono.
''' </summary>
Public Module ReglasGrupoEnumeraciones

    ''' <summary>
    ''' Before the group is saved: True when NOM.PIBE's rate changed (RecalculaAmortizaciones runs after the save);
    ''' a changed SIND fee is copied to the persons of that union, saved with the group. The entity states are read
    ''' as zendaVex's save brings them up to date (DetectChanges) before AntesGuardar.
    ''' </summary>
    Public Function CambiosAntesDeGuardar(bd As parlamentoEntities, gr As GRUPOSENUMERACIONES) As Boolean
        Dim RecalcularAmortizacion As Boolean = False
        If gr.GRUPO = "NOM" Then
            Dim enum_nom_pibe As ENUMERACIONES
            enum_nom_pibe = gr.ENUMERACIONES.First(Function(x) x.CODIGO = "NOM.PIBE")
            ' Checked before saving because SaveChanges accepts changes and drops the original
            ' values. The result is carried to DespuesGuardar in RecalcularAmortizacion.
            If bd.ObjectStateManager.GetObjectStateEntry(enum_nom_pibe).State = EntityState.Modified Then
                Dim valorAnterior As Double = bd.ObjectStateManager.GetObjectStateEntry(enum_nom_pibe).OriginalValues("VALORNUMERICO1")
                Dim valorNuevo As Double? = enum_nom_pibe.VALORNUMERICO1
                RecalcularAmortizacion = (valorAnterior <> valorNuevo)
            End If
        End If
        If gr.GRUPO = "SIND" Then
            For Each enum_cuota_sindicato As ENUMERACIONES In gr.ENUMERACIONES.ToList
                If bd.ObjectStateManager.GetObjectStateEntry(enum_cuota_sindicato).State = EntityState.Modified Then
                    ' A person has two union slots, and each matching slot gets the new fee.
                    ' These edits are pending in the same context, so the group save writes
                    ' them too.
                    For Each per As PERSONAS In bd.PERSONAS.Where(Function(x) x.IDSINDICATO1 = enum_cuota_sindicato.IDENUMERACION Or x.IDSINDICATO2 = enum_cuota_sindicato.IDENUMERACION).ToList
                        If per.IDSINDICATO1 = enum_cuota_sindicato.IDENUMERACION Then per.CUOTASINDICAL1 = enum_cuota_sindicato.VALORNUMERICO1
                        If per.IDSINDICATO2 = enum_cuota_sindicato.IDENUMERACION Then per.CUOTASINDICAL2 = enum_cuota_sindicato.VALORNUMERICO1
                    Next
                End If
            Next
        End If
        Return RecalcularAmortizacion
    End Function

    ''' <summary>After the NOM group is saved with a new NOM.PIBE rate: the loan amortizations from its date on.</summary>
    Public Sub RecalculaAmortizaciones(bd As parlamentoEntities, gr As GRUPOSENUMERACIONES)
        Dim enum_nom_pibe As ENUMERACIONES = gr.ENUMERACIONES.First(Function(x) x.CODIGO = "NOM.PIBE")
        Dim nuevofecha As Integer = CType(enum_nom_pibe.VALORNUMERICO2, Integer)
        ' VALORNUMERICO2 is read as yyyymmdd. For example, 20240315 / 10000 = 2024.0315,
        ' which gives year 2024 and month 3.
        Dim nuevo_ao As Double = Math.Truncate(nuevofecha / 10000)
        Dim nuevo_mes As Double = Math.Truncate((nuevofecha / 10000 - nuevo_ao) * 100)

        ' The effective month itself is included.
        Dim amorts As List(Of AMORTIZACIONESPRESTAMOS) = bd.AMORTIZACIONESPRESTAMOS.Where(Function(x) x.AÑO > nuevo_ao Or (x.AÑO = nuevo_ao And x.MES >= nuevo_mes)).ToList
        For Each amort As AMORTIZACIONESPRESTAMOS In amorts
            amort.INTERESBANCOESPAÑA = enum_nom_pibe.VALORNUMERICO1
            ' Monthly payment in kind = (remaining balance + amount amortized) × rate% /
            ' 12, rounded to cents with halves away from zero. For example, (10000 + 500)
            ' × 3 / 100 / 12 = 26.25.
            amort.IMPORTEPAGOESPECIE = Math.Round(CDec(((amort.SALDORESTANTE + amort.CANTIDADAMORTIZADA) * enum_nom_pibe.VALORNUMERICO1 / 100) / 12), 2, MidpointRounding.AwayFromZero)
        Next
        ' A separate save is needed because the group has already been saved by this
        ' point.
        bd.SaveChanges()
    End Sub

    ''' <summary>
    ''' ucGruposEnumeraciones' "Copiar Tipo GRUPO" after its input box (moved unchanged out of its WPF handler): a new group
    ''' named Valor with a copy of every enumeration of tiporowEn.
    ''' </summary>
    Public Sub CopiaGrupo(bd As parlamentoEntities, tiporowEn As GRUPOSENUMERACIONES, Valor As String)
        'verificar existencia tipo
        Dim todos = bd.GRUPOSENUMERACIONES.ToList()
        ' This check covers hidden groups too and compares in memory, so it is
        ' case-sensitive. Throwing here skips the save and shows the message.
        If todos.Any(Function(x) x.DESCRIPCION = Valor) Then Throw New Exception("La descripción " & Valor & " propuesta ya existe")
        Dim nuevo As New GRUPOSENUMERACIONES()
        ' The copy gets the source GRUPO plus an eight-digit year-month-day suffix, with
        ' month and day padded to two digits, so month 3 and day 5 become 03 and 05.
        nuevo.GRUPO = tiporowEn.GRUPO & Now.Year.ToString & Now.Month.ToString.PadLeft(2, "0") & Now.Day.ToString.PadLeft(2, "0")
        For Each r In tiporowEn.ENUMERACIONES
            Dim ne As New ENUMERACIONES
            ' Each source CODIGO must contain a dot. Everything from the first dot on is
            ' kept after the new GRUPO, so "A.01" copied into group "X" becomes "X.01". A
            ' code with no dot makes Substring throw, and nothing is saved.
            ne.CODIGO = nuevo.GRUPO + r.CODIGO.Substring(r.CODIGO.IndexOf("."))
            ne.DESCRIPCION = r.DESCRIPCION
            ne.VALORALFABETICO1 = r.VALORALFABETICO1
            ne.VALORALFABETICO2 = r.VALORALFABETICO2
            ne.VALORALFABETICO3 = r.VALORALFABETICO3
            ne.VALORALFABETICO4 = r.VALORALFABETICO4
            ne.VALORALFABETICOLARGO = r.VALORALFABETICOLARGO
            ne.VALORNUMERICO1 = r.VALORNUMERICO1
            ne.VALORNUMERICO2 = r.VALORNUMERICO2
            ne.VALORNUMERICO3 = r.VALORNUMERICO3
            ne.VALORNUMERICO4 = r.VALORNUMERICO4
            ne.ORDEN = r.ORDEN
            ne.OCULTO = r.OCULTO
            nuevo.ENUMERACIONES.Add(ne)
        Next
        nuevo.DESCRIPCION = Valor
        ' Adding the group also adds the copied ENUMERACIONES attached to it, and one
        ' SaveChanges stores them all together.
        bd.GRUPOSENUMERACIONES.AddObject(nuevo)
        bd.SaveChanges()
    End Sub

End Module
