' Builds the data behind the Firmadoc transfer cover documents for one payroll run from its worker
' headers and lines. The single function reads the bank account, recipient texts, concept ids,
' party and SILTRA data through the `parlamentoEntities` context. It fills one `CabeceraFirmadoc`
' in a fixed order of sections: union dues, judicial retentions, political party contributions,
' then MUFACE, passive rights, MUGEJU, ISFAS and Social Security settlements. As a side effect it
' may write one PDF per political party. Any failed lookup propagates to the caller.
Imports System.Windows.Threading
Imports bdParlamento
Imports bdReloj
Imports DevExpress.XtraReports.Parameters
Imports System.Data.Entity.Infrastructure
Imports System.CodeDom.Compiler
Imports DevExpress.XtraPrinting
Imports norbeno.Extensiones

''' <summary>Moved from class ucDocumentosFirmadoc (unchanged bodies) so that the Firmadoc pack runs without WPF.</summary>
Public Module FirmadocCabecera

    ''' <summary>
    ''' Returns a one-item list holding the filled header. ns must hold at least one header, because
    ''' ns(0) supplies the payroll, person type and month. Every First call throws when no row
    ''' matches, so each enumeration code and concept name used here must exist. ds only decides
    ''' whether party PDFs are exported. sDirectorio is joined to file names without a separator, so
    ''' it must already end with one.
    ''' </summary>
    Friend Function ObtieneClaseFirmadocs(bd As parlamentoEntities, idcuenta As Integer, NumeroEnvioMuface As String, ns As IEnumerable(Of NOMINATRABAJADORCABECERA), ds As List(Of ENUMERACIONES), sDirectorio As String) As List(Of CabeceraFirmadoc)
        Try
            ' Two-step lookup: the enumeration with id idcuenta gives a prefix, and the
            ' enumeration coded prefix + ".IBAN" gives the paying account; for a prefix X the code
            ' searched is "X.IBAN".
            Dim iddominioCpd = bd.ENUMERACIONES.First(Function(x) x.IDENUMERACION = idcuenta).VALORALFABETICO1
            Dim posicionCpd = bd.ENUMERACIONES.First(Function(x) x.CODIGO = String.Concat(iddominioCpd, ".IBAN")).VALORALFABETICO1
            Dim ls As New List(Of CabeceraFirmadoc)
            Dim c As New CabeceraFirmadoc
            ls.Add(c)
            c.Nomina = ns(0).NOMINAS
            c.Destinatario1 = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CABFD.DEST1").VALORALFABETICOLARGO
            c.Destinatario2 = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CABFD.DEST2").VALORALFABETICOLARGO
            c.CodigoPostalMunicipio = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CABFD.CPM").VALORALFABETICOLARGO
            c.DireccionDestinatario = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CABFD.DD").VALORALFABETICOLARGO



            ' The same list objects are filled by the section loops below, so they must exist
            ' before those loops add to them.
            c.ConceptosRetenciones = New List(Of ConceptoRetencion)
            Dim persona As List(Of PersonaConSindicatos) = New List(Of PersonaConSindicatos)
            Dim par As List(Of PersonaConAporPartido) = New List(Of PersonaConAporPartido)
            ' c.LisSindicatos and persona are the same list, so each person added in the loop
            ' below also appears on the header.
            c.LisSindicatos = persona
            Dim idConceptoGeneralSindic = (From x In bd.CONCEPTOSGENERALES Where x.DESCRIPCION.Trim = "CUOTA SINDICATO").First.IDCONCEPTOSGENERALES
            ' Only lines whose concept is the general concept described "CUOTA SINDICATO" count as
            ' union dues.
            Dim lineas = From l In ns.SelectMany(Function(x) x.NOMINATRABAJADORLINEA) Where l.IDCONCEPTOSGENERALES = idConceptoGeneralSindic
            ' Groups the dues lines by each header's IDSINDICATO1 in ascending id order, so each
            ' union gets one retention entry in a stable order.
            Dim lns = From l In lineas
                      Order By l.NOMINATRABAJADORCABECERA.IDSINDICATO1
                      Group By pi = l.NOMINATRABAJADORCABECERA.IDSINDICATO1 Into lineasagrupadas = Group, Count()
                      Order By pi
            For Each s In lns.ToList()
                Dim cr As New ConceptoRetencion
                ' Every line in a group shares the group key, so the first line's union id is the
                ' key itself.
                Dim idSindicato = s.lineasagrupadas(0).NOMINATRABAJADORCABECERA.IDSINDICATO1
                ' The union's enumeration row supplies the beneficiary name (VALORALFABETICOLARGO)
                ' and the key (VALORALFABETICO1).
                Dim iEnumeracionSindicato = (From x In bd.ENUMERACIONES Where x.IDENUMERACION = idSindicato).First
                cr.DatosBeneficiario = iEnumeracionSindicato.VALORALFABETICOLARGO
                cr.Concepto = "CUOTAS"
                ' For one union the concept becomes "LPAAY", then the last two digits of a
                ' four-digit year, then the month padded to two digits; month 7 yields "07". The
                ' year text must be at least four characters or Substring throws.
                If iEnumeracionSindicato.CODIGO.Trim = "SIND.CCOO" Then cr.Concepto = String.Concat("LPAAY", ns(0).NOMINAS.AÑO.ToString.Substring(2, 2), ns(0).NOMINAS.MES.ToString.PadLeft(2, "0"c))
                cr.Clave = iEnumeracionSindicato.VALORALFABETICO1
                cr.Cantidad = s.lineasagrupadas.Sum(Function(x) x.TOTALDEDUCCIONES)
                c.ConceptosRetenciones.Add(cr)
                ' TotalTransferencia sums the union, judicial and party sections in turn, so it is
                ' complete only after the party loop.
                c.TotalTransferencia = c.TotalTransferencia + cr.Cantidad

                For Each l In s.lineasagrupadas.ToList()
                    Dim p As New PersonaConSindicatos
                    p.DNI = l.NOMINATRABAJADORCABECERA.PERSONAS.NIF
                    p.NombreApellidos = l.NOMINATRABAJADORCABECERA.PERSONAS.APELLIDOSNOMBRE
                    p.Importe = CDbl(l.TOTALDEDUCCIONES)
                    p.NombreSindicato = iEnumeracionSindicato.VALORALFABETICOLARGO
                    persona.Add(p)
                Next
            Next



            Dim idrteju = (From x In bd.CONCEPTOSGENERALES Where x.NOMBRE.Trim = "RTJU").First.IDCONCEPTOSGENERALES
            Dim idnom = ns(0).IDNOMINA
            ' Takes judicial deductions of the first header's payroll only, leaving out retentions
            ' whose IBAN is "IMPRESO" and deductions whose amount is not positive.
            Dim dr = (From x As DEDUCCIONESRETENCIONESJUDICI In bd.DEDUCCIONESRETENCIONESJUDICI Where x.IDNOMINA = idnom _
                           And x.RETENCIONJUDICIAL.IBAN.Trim <> "IMPRESO" And x.CANTIDADDEDUCIDA > 0).ToList()
            For Each i In dr
                Dim cr As New ConceptoRetencion
                cr.DatosBeneficiario = i.RETENCIONJUDICIAL.JUZGADO
                cr.Concepto = i.RETENCIONJUDICIAL.DESCRIPCION
                cr.ConceptoFichero = i.RETENCIONJUDICIAL.REFERENCIAFICHERO
                cr.Clave = i.RETENCIONJUDICIAL.IBAN
                ' The filter above admits only rows whose deducted amount is greater than zero, so
                ' .Value reads an amount here.
                cr.Cantidad = CDbl(i.CANTIDADDEDUCIDA.Value)
                c.ConceptosRetenciones.Add(cr)
                c.TotalTransferencia = c.TotalTransferencia + cr.Cantidad
            Next


            Dim idaporPartido = (From x In bd.CONCEPTOSGENERALES Where x.NOMBRE.Trim = "CUAPFOPO").First.IDCONCEPTOSGENERALES
            Dim aporpartidoLineas = From l In ns.SelectMany(Function(x) x.NOMINATRABAJADORLINEA) Where l.IDCONCEPTOSGENERALES = idaporPartido
            ' Groups party contribution lines by the party of the person's latest legislature
            ' period, the one with the greatest FECHAINICIO, in ascending party id order.
            Dim aporpartidoLn = From l In aporpartidoLineas
                                Order By l.NOMINATRABAJADORCABECERA.PERSONAS.PERSONASLEGISLATURAS.OrderBy(Function(x) x.FECHAINICIO).Last().IDPARTIDOPOLITICO
                                Group By pi = l.NOMINATRABAJADORCABECERA.PERSONAS.PERSONASLEGISLATURAS.OrderBy(Function(x) x.FECHAINICIO).Last().IDPARTIDOPOLITICO Into lineasagrupadas = Group, Count()
                                Order By pi
            For Each parti In aporpartidoLn.ToList()
                ' Each party's PDF lists its own contributors only
                par.Clear()
                Dim crd As New ConceptoRetencion
                Dim idpartido = parti.pi
                Dim partidos = bd.PARTIDOSPOLITICOS.First(Function(x) x.IDPARTIDOPOLITICO = idpartido)
                crd.DatosBeneficiario = partidos.ALIAS
                crd.Concepto = "APORTACIÓN FORMACIÓN POLÍTICA"
                crd.Clave = partidos.IBAN
                ' The party's entry carries the summed deductions of its group, and the loop below
                ' adds one contributor row per line.
                crd.Cantidad = parti.lineasagrupadas.Sum(Function(x) x.TOTALDEDUCCIONES)
                c.ConceptosRetenciones.Add(crd)
                c.TotalTransferencia = c.TotalTransferencia + crd.Cantidad

                For Each l In parti.lineasagrupadas.ToList()
                    Dim p As New PersonaConAporPartido
                    p.DNI = l.NOMINATRABAJADORCABECERA.PERSONAS.NIF
                    p.NombreApellidos = l.NOMINATRABAJADORCABECERA.PERSONAS.APELLIDOSNOMBRE
                    p.Importe = CDbl(l.TOTALDEDUCCIONES)
                    p.NombrePartido = partidos.ALIAS
                    p.IbanPartido = partidos.IBAN
                    ' The date text is the current day, the month name from MesEnCastellano in
                    ' lower case and the year, joined by " de ".
                    p.Fecha = Now.Day.ToString & " de " & norbeno.clFuncionesGenericas.MesEnCastellano(Now).ToLower & " de " & Now.Year.ToString
                    p.DireccionPartido = partidos.DIRECCION
                    p.CpoPoblacion = partidos.POBLACION
                    p.DesNomina = "de " & ns(0).NOMINAS.DESCRIPCION.ToLower
                    par.Add(p)
                Next

                ' The PDF is exported only when some entry of ds has VALORALFABETICO1 "RELRET".
                ' The export runs inside the loop, before par is cleared for the next party.
                If ds.Any(Function(x) x.VALORALFABETICO1 = "RELRET") And par IsNot Nothing Then
                    Dim fd = bd.PLANTILLAS.First(Function(x) x.CODIGO = "APOFORPOL")
                    ' The file name is the directory, the party alias and the payroll description
                    ' run together, plus ".pdf".
                    Dim sNomFich As String = sDirectorio & partidos.ALIAS & ns(0).NOMINAS.DESCRIPCION & ".pdf"
                    ' The APOFORPOL template's stored file is rendered with this party's rows as
                    ' data.
                    zendaVex.tsXtraReport.ExportarAPDF(fd.FICHEROS.FICHERO, par, sNomFich, Nothing)
                End If
            Next

            c.CuentaCorriente = posicionCpd
            ' Computed here because the total is final only after all three retention sections
            ' have added to it.
            c.TotalTransferenciaLetras = c.TotalTransferencia.AEurosEnLetras.ToUpper
            c.Destinatario1 = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CABFD.DEST1").VALORALFABETICOLARGO
            c.Destinatario2 = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CABFD.DEST2").VALORALFABETICOLARGO
            c.CodigoPostalMunicipio = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CABFD.CPM").VALORALFABETICOLARGO
            c.DireccionDestinatario = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CABFD.DD").VALORALFABETICOLARGO



            Dim idMuface As Integer
            idMuface = (From x In bd.CONCEPTOSGENERALES Where x.NOMBRE = "COTMUTMUF").First.IDCONCEPTOSGENERALES
            ' The MUFACE total sums the unrounded TOTALDEDUCCIONES of lines with concept
            ' COTMUTMUF.
            c.TotalTransferenciaMuface = ns.SelectMany(Function(x) x.NOMINATRABAJADORLINEA).Where(Function(it) it.IDCONCEPTOSGENERALES = idMuface).Sum(Function(x) x.TOTALDEDUCCIONES)
            c.TotalTransferenciaLetrasMuface = c.TotalTransferenciaMuface.AEurosEnLetras.ToUpper

            Dim idMugeju = (From x In bd.CONCEPTOSGENERALES Where x.NOMBRE = "COTMUTMUG").First.IDCONCEPTOSGENERALES
            Dim idPHU = (From x In bd.CONCEPTOSGENERALES Where x.NOMBRE = "COTPHU").First.IDCONCEPTOSGENERALES
            ' The MUGEJU total sums IMPORTE rounded per line to two decimals, half away from zero,
            ' matching the per-person quota computed further down.
            c.TotalTransferenciaMugeju = ns.SelectMany(Function(x) x.NOMINATRABAJADORLINEA).Where(Function(it) it.IDCONCEPTOSGENERALES = idMugeju).Sum(Function(x) Math.Round(CDec(x.IMPORTE), 2, MidpointRounding.AwayFromZero))
            c.TotalTransferenciaLetrasMugeju = c.TotalTransferenciaMugeju.AEurosEnLetras.ToUpper
            ' Reference is "XCCAN:", the year, the header month padded to two digits, ":" and the
            ' send number; year Y, month 3 and send number N give "XCCAN:Y03:N".
            c.Referencia = "XCCAN:" & ns(0).NOMINAS.AÑO.ToString & ns(0).MESNOMINA.ToString.PadLeft(2, "0"c) & ":" & NumeroEnvioMuface
            c.CuentaDestinoMuface = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CUEBAN.MUFACE").VALORALFABETICO1
            c.CuentaDestinoMugeju = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CUEBAN.MUGEJU").VALORALFABETICO1
            c.CuentaDestinoIsfas = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CUEBAN.ISFAS").VALORALFABETICO1

            ' MUFACE
            c.PersonasServiciosEspeciales = New List(Of PersonaServicioEspecial)
            ' AndAlso binds tighter than OrElse, so a header matches when its first mutual is
            ' MUFACE or its second mutual is MUFACE.
            Dim lsmu = (From y In ns Where y.IDMUTUA IsNot Nothing AndAlso y.MUTUA.DESCRIPCION = "MUFACE" OrElse
            (y.IDMUTUA2 IsNot Nothing AndAlso y.MUTUA2.DESCRIPCION = "MUFACE")).ToList()
            c.nsmuface = lsmu
            ' A line qualifies when it has its own IDMUTUA and either its header's MUTUA is
            ' MUFACE or its header's IDMUTUA2 is MUFACE.
            Dim lsmuface = From ln In ns.SelectMany(Function(x) x.NOMINATRABAJADORLINEA) Where ln.IDMUTUA.HasValue AndAlso (ln.NOMINATRABAJADORCABECERA.MUTUA.DESCRIPCION = "MUFACE" OrElse (ln.NOMINATRABAJADORCABECERA.IDMUTUA2 IsNot Nothing AndAlso ln.NOMINATRABAJADORCABECERA.MUTUA2.DESCRIPCION = "MUFACE"))
            ' Counts distinct persons, so a person with several MUFACE lines counts once while
            ' still getting one row per line below.
            c.TotalPersonasMuface = lsmuface.GroupBy(Function(x) x.NOMINATRABAJADORCABECERA.IDPERSONA).Count
            For Each lnm In lsmuface.ToList()
                Dim sm As New PersonaServicioEspecial
                sm.NombreApellidos = lnm.NOMINATRABAJADORCABECERA.PERSONAS.APELLIDOSNOMBRE
                sm.DNI = lnm.NOMINATRABAJADORCABECERA.PERSONAS.NIF
                ' The person's civil service group enumeration supplies a trimmed description D.
                ' The base salary is then read from the enumeration coded "NOM." + D + "MUF"; D =
                ' "X" gives "NOM.XMUF".
                Dim ids As String = bd.ENUMERACIONES.First(Function(x) x.IDENUMERACION = lnm.NOMINATRABAJADORCABECERA.IDGRUPOFUNCIONARIO).DESCRIPCION.Trim
                sm.HaberRegulador = CDbl(bd.ENUMERACIONES.First(Function(x) x.CODIGO = String.Concat("NOM.", ids, "MUF")).VALORNUMERICO2.Value)
                sm.CuotaFuncionario = CDbl(lnm.IMPORTE)
                ' For the plain concept text the period is the person's DESMUT incidence text if
                ' any, otherwise the payroll description.
                If lnm.DESCRIPCIONCONCEPTO = "COTIZACION MUTUALIDAD MUFACE" Then
                    Dim idSEspecial = bd.CONCEPTOSGENERALES.First(Function(x) x.NOMBRE = "DESMUT").IDCONCEPTOSGENERALES
                    If lnm.NOMINATRABAJADORCABECERA.PERSONAS.INCIDENCIAS.Any(Function(x) x.IDCONCEPTOSGENERALES = idSEspecial) Then
                        sm.PeriodoIngresado = lnm.NOMINATRABAJADORCABECERA.PERSONAS.INCIDENCIAS.First(Function(x) x.IDCONCEPTOSGENERALES = idSEspecial).TEXTO
                    Else
                        sm.PeriodoIngresado = lnm.NOMINATRABAJADORCABECERA.NOMINAS.DESCRIPCION
                    End If
                Else
                    ' "COTIZACION MUTUALIDAD MUFACE" is 28 characters, so Substring(29) skips that
                    ' prefix plus one separator and keeps the period. Descriptions shorter than 29
                    ' characters throw.
                    sm.PeriodoIngresado = lnm.DESCRIPCIONCONCEPTO.Substring(29)
                End If

                c.PersonasServiciosEspeciales.Add(sm)
            Next

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''       Derechos Pasivos       '''''
            Dim idDerechosPasivos = (From x In bd.CONCEPTOSGENERALES Where x.DESCRIPCION = "COTIZACION DERECHOS PASIVOS").First.IDCONCEPTOSGENERALES
            c.PersonasDerechosPasivos = New List(Of PersonaDerechoPasivo)
            c.DescripcionTipoDerechosPasivos = "FUNCIONARIOS"
            ' Default texts apply unless the first header's person type code overrides them below.
            c.DescripcionTipoDerechosPasivosNue = "PERSONAL FUNCIONARIO DE ESTA ASAMBLEA REGIONAL EJEMPLO"
            c.DescripcionTipoDerechosPasivosMinusculasNue = "personal funcionario de esta Asamblea Regional Ejemplo"

            If ns(0).TIPOPERSONA.CODIGO = "TIPPER.ALTOCARGO" Then
                c.DescripcionTipoDerechosPasivos = "DIPUTADOS QUE TIENE LA CONDICIÓN DE FUNCIONARIOS EN SERVICIOS ESPECIALES"
                c.DescripcionTipoDerechosPasivosNue = "diputados de esta Asamblea Regional Ejemplo,  que tienen la condición de funcionarios en servicios especiales".ToUpper
                c.DescripcionTipoDerechosPasivosMinusculasNue = "diputados de esta Asamblea Regional Ejemplo,  que tienen la condición de funcionarios en servicios especiales"
            End If
            If ns(0).TIPOPERSONA.CODIGO = "TIPPER.OF" Then
                c.DescripcionTipoDerechosPasivosNue = "PERSONAL DEL ORGANISMO EJEMPLO DE INTEGRIDAD PÚBLICA"
                c.DescripcionTipoDerechosPasivosMinusculasNue = "personal del Organismo Ejemplo de Integridad Pública"


            End If
            ' Derived after the overrides so the lower-case text follows the chosen type.
            c.DescripcionTipoDerechosPasivosMinusculas = c.DescripcionTipoDerechosPasivos.ToLower
            Dim lsDP = From ln In ns.SelectMany(Function(x) x.NOMINATRABAJADORLINEA) Where ln.IDCONCEPTOSGENERALES = idDerechosPasivos
            c.TotalTransferenciaDerechosPasivos = 0.0
            ' Each passive rights line gives one person row, and the total accumulates the same
            ' unrounded deductions.
            For Each lsDPl In lsDP.ToList
                Dim p As New PersonaDerechoPasivo
                p.NombreApellidos = lsDPl.NOMINATRABAJADORCABECERA.PERSONAS.APELLIDOSNOMBRE
                p.DNI = lsDPl.NOMINATRABAJADORCABECERA.PERSONAS.NIF
                p.Retencion = CDbl(lsDPl.TOTALDEDUCCIONES)
                c.TotalTransferenciaDerechosPasivos = c.TotalTransferenciaDerechosPasivos + CDbl(lsDPl.TOTALDEDUCCIONES)
                If lsDPl.DESCRIPCIONCONCEPTO = "COTIZACION DERECHOS PASIVOS" Then
                    Dim idSEspecial = bd.CONCEPTOSGENERALES.First(Function(x) x.NOMBRE = "DESMUT").IDCONCEPTOSGENERALES
                    If lsDPl.NOMINATRABAJADORCABECERA.PERSONAS.INCIDENCIAS.Any(Function(x) x.IDCONCEPTOSGENERALES = idSEspecial) Then
                        p.PeriodoIngresado = lsDPl.NOMINATRABAJADORCABECERA.PERSONAS.INCIDENCIAS.First(Function(x) x.IDCONCEPTOSGENERALES = idSEspecial).TEXTO
                    Else
                        ' Unlike the mutual sections, no payroll description is used as fallback
                        ' here; the period stays empty.
                        p.PeriodoIngresado = ""
                    End If
                Else
                    ' "COTIZACION DERECHOS PASIVOS" is 27 characters, so Substring(27) keeps
                    ' whatever follows it, including any leading separator.
                    p.PeriodoIngresado = lsDPl.DESCRIPCIONCONCEPTO.Substring(27)
                End If

                c.PersonasDerechosPasivos.Add(p)
            Next

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' Mugeju
            c.PersonasMugeju = New List(Of PersonaMugeju)
            ' Only the header's first mutual is checked here; a second mutual of MUGEJU is not
            ' picked up.
            Dim lsmugeju = From ln In ns.SelectMany(Function(x) x.NOMINATRABAJADORLINEA) Where ln.IDMUTUA.HasValue AndAlso ln.NOMINATRABAJADORCABECERA.MUTUA.DESCRIPCION = "MUGEJU"
            For Each lnm In lsmugeju.ToList()
                Dim sm As New PersonaMugeju
                sm.NombreApellidos = lnm.NOMINATRABAJADORCABECERA.PERSONAS.APELLIDOSNOMBRE
                sm.DNI = lnm.NOMINATRABAJADORCABECERA.PERSONAS.NIF
                ' Rounded to two decimals away from zero; 12.345 becomes 12.35.
                sm.CuotaMugeju = CDbl(Math.Round(CDec(lnm.IMPORTE), 2, MidpointRounding.AwayFromZero))
                If lnm.DESCRIPCIONCONCEPTO = "COTIZACION MUTUALIDAD MUGEJU" Then
                    Dim idSEspecial = bd.CONCEPTOSGENERALES.First(Function(x) x.NOMBRE = "DESMUT").IDCONCEPTOSGENERALES
                    If lnm.NOMINATRABAJADORCABECERA.PERSONAS.INCIDENCIAS.Any(Function(x) x.IDCONCEPTOSGENERALES = idSEspecial) Then
                        sm.PeriodoIngresado = lnm.NOMINATRABAJADORCABECERA.PERSONAS.INCIDENCIAS.First(Function(x) x.IDCONCEPTOSGENERALES = idSEspecial).TEXTO
                    Else
                        sm.PeriodoIngresado = lnm.NOMINATRABAJADORCABECERA.NOMINAS.DESCRIPCION
                    End If
                Else
                    ' "COTIZACION MUTUALIDAD MUGEJU" is 28 characters; Substring(29) skips it and
                    ' one separator.
                    sm.PeriodoIngresado = lnm.DESCRIPCIONCONCEPTO.Substring(29)
                End If

                c.PersonasMugeju.Add(sm)
            Next


            '''''''''''''''''''''''''''''''''''''''''''''''''''''       ISFAS
            c.PersonasIsfas = New List(Of PersonaIsfas)
            Dim lsIsfas = From ln In ns.SelectMany(Function(x) x.NOMINATRABAJADORLINEA) Where ln.IDMUTUA.HasValue AndAlso ln.NOMINATRABAJADORCABECERA.MUTUA.DESCRIPCION = "ISFAS"
            ' ln2 counts every ISFAS line processed, merged or new, so only the very first line
            ' gets the extra amount below.
            Dim ln2 As Integer = 1
            For Each lnm In lsIsfas.ToList()
                ' ISFAS rows are one per NIF. A person's later lines add to the existing row
                ' instead of creating a new one.
                If Not c.PersonasIsfas.Any(Function(x) x.DNI = lnm.NOMINATRABAJADORCABECERA.PERSONAS.NIF) Then
                    Dim sm As New PersonaIsfas
                    sm.NombreApellidos = lnm.NOMINATRABAJADORCABECERA.PERSONAS.APELLIDOSNOMBRE
                    sm.DNI = lnm.NOMINATRABAJADORCABECERA.PERSONAS.NIF
                    sm.CuotaIsfas = CDbl(Math.Round(CDec(lnm.IMPORTE), 2, MidpointRounding.AwayFromZero))
                    ' The first line's quota also gets the TOTALSEGURIDADSOCIALCONCEPTO of the
                    ' first ISFAS line's header. For example, 10.00 plus 3.50 gives 13.50.
                    If ln2 = 1 Then sm.CuotaIsfas = sm.CuotaIsfas + CDbl(lsIsfas(0).NOMINATRABAJADORCABECERA.TOTALSEGURIDADSOCIALCONCEPTO)
                    c.TotalTransferenciaIsfas = Math.Round(c.TotalTransferenciaIsfas + sm.CuotaIsfas, 2, MidpointRounding.AwayFromZero)
                    If lnm.DESCRIPCIONCONCEPTO = "ISFAS" Then
                        ' Here the incidence is looked up on the header, not the person, by
                        ' concept COTPHU.
                        Dim idSEspecial = bd.CONCEPTOSGENERALES.First(Function(x) x.NOMBRE = "COTPHU").IDCONCEPTOSGENERALES
                        If lnm.NOMINATRABAJADORCABECERA.INCIDENCIAS.Any(Function(x) x.IDCONCEPTOSGENERALES = idSEspecial) Then
                            sm.PeriodoIngresado = lnm.NOMINATRABAJADORCABECERA.INCIDENCIAS.First(Function(x) x.IDCONCEPTOSGENERALES = idSEspecial).TEXTO
                        Else
                            sm.PeriodoIngresado = lnm.NOMINATRABAJADORCABECERA.NOMINAS.DESCRIPCION
                        End If
                    Else
                        sm.PeriodoIngresado = lnm.DESCRIPCIONCONCEPTO.Substring(29)
                    End If

                    c.PersonasIsfas.Add(sm)
                Else
                    Dim pISfas As PersonaIsfas = c.PersonasIsfas.First(Function(x) x.DNI = lnm.NOMINATRABAJADORCABECERA.PERSONAS.NIF)
                    pISfas.CuotaIsfas = pISfas.CuotaIsfas + CDbl(Math.Round(CDec(lnm.IMPORTE), 2, MidpointRounding.AwayFromZero))
                    ' The row gets the rounded IMPORTE, while the total adds the raw IMPORTE and
                    ' rounds the running sum to two decimals.
                    c.TotalTransferenciaIsfas = Math.Round(c.TotalTransferenciaIsfas + CDbl(lnm.IMPORTE), 2, MidpointRounding.AwayFromZero)

                End If

                ln2 = ln2 + 1
            Next
            c.TotalTransferenciaLetrasIsfas = c.TotalTransferenciaIsfas.AEurosEnLetras.ToUpper
            'liquidaciones



            Dim lnliq = From x In ns Where x.IDMUTUA IsNot Nothing AndAlso x.MUTUA.DESCRIPCION = "SEGURIDAD SOCIAL"
            'Cuentas Pagadoras
            Dim listacuentaPagadoras = From l In lnliq
                                       Order By l.PERSONAS.IDCUENTACOTIZACIONPATRONAL
                                       Group By pi = l.PERSONAS.IDCUENTACOTIZACIONPATRONAL Into lineasagrupadas = Group, Count()
                                       Order By pi
            ' When any header's person type is "DIPUTADOS", only persons whose patronal account is
            ' flagged ALTOCARGO are grouped. Otherwise only accounts without the flag are grouped.
            ' Groups are by account id in ascending order.
            If ns.Any(Function(x) x.TIPOPERSONA.DESCRIPCION = "DIPUTADOS") Then
                listacuentaPagadoras = From l In ns.Where(Function(x) x.IDMUTUA IsNot Nothing AndAlso x.MUTUA.DESCRIPCION = "SEGURIDAD SOCIAL" AndAlso x.PERSONAS.CUENTASCOTIZACIONPATRONAL.ALTOCARGO)
                                       Order By l.PERSONAS.IDCUENTACOTIZACIONPATRONAL
                                       Group By pi = l.PERSONAS.IDCUENTACOTIZACIONPATRONAL Into lineasagrupadas = Group, Count()
                                       Order By pi
            Else
                listacuentaPagadoras = From l In ns.Where(Function(x) x.IDMUTUA IsNot Nothing AndAlso x.MUTUA.DESCRIPCION = "SEGURIDAD SOCIAL" AndAlso Not x.PERSONAS.CUENTASCOTIZACIONPATRONAL.ALTOCARGO)
                                       Order By l.PERSONAS.IDCUENTACOTIZACIONPATRONAL
                                       Group By pi = l.PERSONAS.IDCUENTACOTIZACIONPATRONAL Into lineasagrupadas = Group, Count()
                                       Order By pi
            End If

            'Liquidaciones
            If listacuentaPagadoras.Count > 0 Then
                ' The list is created only when at least one account group exists; otherwise the
                ' property is not set here.
                c.liquidacionesSegSoc = New List(Of Liquidaciones)
                For Each cu In listacuentaPagadoras.ToList()
                    Dim l As New Liquidaciones
                    Dim idCuentaCotizacion = cu.pi
                    Dim codigoCuenta = (From x In bd.CUENTASCOTIZACIONPATRONAL Where x.IDCUENTACOTIZACIONPATRONAL = idCuentaCotizacion).First.CODIGO
                    l.CuentaCotizacion = codigoCuenta
                    ' Sums IMPORTGLOBAL of SILTRA tranches of type code "998" over the periods of
                    ' all headers whose person belongs to this account. The sum is taken from ns,
                    ' not from the group.
                    l.Importe = ns.SelectMany(Function(x) x.PERIODOSSILTRA).Where(Function(y) y.NOMINATRABAJADORCABECERA.PERSONAS.IDCUENTACOTIZACIONPATRONAL = idCuentaCotizacion).SelectMany(Function(z) z.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "998").Sum(Function(x) x.IMPORTEGLOBAL)
                    l.TipoLiquidacion = "Liquidación: L00"
                    ' Any payroll whose description contains "COMPLEMENTARIA" is settled as L03;
                    ' all others are L00.
                    If ns(0).NOMINAS.DESCRIPCION.Contains("COMPLEMENTARIA") Then l.TipoLiquidacion = "Liquidación: L03"
                    c.liquidacionesSegSoc.Add(l)
                Next
            End If

            ' The month name of the payroll start in upper case followed by the year. FECHAINICIO
            ' must have a value.
            c.DescripcionNomina = (ns(0).NOMINAS.FECHAINICIO.Value.MesCastellano).ToUpper & " " & ns(0).NOMINAS.AÑO.ToString
            If ns(0).NOMINAS.DESCRIPCION.Contains("COMPLEMENTARIA") Then c.DescripcionNomina = ns(0).NOMINAS.DESCRIPCION


            ' The list always holds exactly the one header created at the start.
            Return ls
        Catch ex As Exception
            ' Rethrow keeps the original stack trace, so callers see the failing lookup itself.
            Throw
        End Try

    End Function


End Module
