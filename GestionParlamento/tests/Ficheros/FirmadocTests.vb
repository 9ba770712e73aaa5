Imports System.IO
Imports System.Xml.Linq
Imports bdParlamento
Imports Xunit

Namespace Ficheros

    Public Class FirmadocTests

        ''' <summary>
        ''' Adds a general concept by NOMBRE only when none with that name exists, so repeated runs
        ''' share one row; an existing row keeps its own description.
        ''' </summary>
        Friend Shared Sub Concepto(bd As parlamentoEntities, nombre As String, descripcion As String)
            If Not bd.CONCEPTOSGENERALES.Any(Function(x) x.NOMBRE = nombre) Then
                Dim c As New CONCEPTOSGENERALES With {.NOMBRE = nombre, .DESCRIPCION = descripcion}
                bd.CONCEPTOSGENERALES.AddObject(c)
                bd.SaveChanges()
                ' The generated key is known only after SaveChanges, and this copy is itself
                ' stored only on a later SaveChanges of the same context.
                c.IDCONCEPTOGENERAL = c.IDCONCEPTOSGENERALES   ' as the concepts screen saves a new one
            End If
        End Sub

        ''' <summary>The pack's concepts, and a new paying account (group TIPCUEN) whose prefix clave names its payer codes.</summary>
        Private Shared Function CuentaPagadora(bd As parlamentoEntities, n As String, clave As String) As ENUMERACIONES
            ' Seven concepts the Firmadoc documents look up; the tests below find CUOTA SINDICATO
            ' by description and CUAPFOPO and COTMUTMUG by name.
            For Each c In {({"RTJU", "RETENCION JUDICIAL"}), ({"CUAPFOPO", "CUOTA APORTACION FORMACION POLITICA"}), ({"COTMUTMUF", "COTIZACION MUTUALIDAD MUFACE"}),
                           ({"COTMUTMUG", "COTIZACION MUGEJU"}), ({"COTPHU", "COTIZACION PHU"}), ({"COTDERPAS", "COTIZACION DERECHOS PASIVOS"}), ({"CUOSIN", "CUOTA SINDICATO"})}
                Concepto(bd, c(0), c(1))
            Next
            ' First throws unless the group TIPCUEN is seeded; the account and all its prefix
            ' entries are put in that group.
            Dim grupo = bd.GRUPOSENUMERACIONES.First(Function(g) g.GRUPO = "TIPCUEN")
            ' The account points to its data through VALORALFABETICO1, the prefix; each entry
            ' below is coded prefix, a dot and the field name, and holds the value in
            ' VALORALFABETICO1.
            Dim cuenta As New ENUMERACIONES With {.CODIGO = "TIPCUEN." & n, .DESCRIPCION = "CUENTA " & n, .VALORALFABETICO1 = clave, .IDGRUPOENUMERACION = grupo.IDGRUPOENUMERACION}
            bd.ENUMERACIONES.AddObject(cuenta)
            For Each d In {({"IBAN", "ES9121000418450200051332"}), ({"BIC", "CAIXESBBXXX"}), ({"CIF", "S3000000A"}), ({"DOMICILIO", "PASEO"}),
                           ({"CPO", "30203"}), ({"NUMDOMICILIO", "53"}), ({"CIUDAD", "CARTAGENA"}), ({"RAZONSOCIAL", "ASAMBLEA"})}
                bd.ENUMERACIONES.AddObject(New ENUMERACIONES With {.CODIGO = clave & "." & d(0), .DESCRIPCION = d(0), .VALORALFABETICO1 = d(1), .IDGRUPOENUMERACION = grupo.IDGRUPOENUMERACION})
            Next
            ' Nothing is saved here: the caller's SaveChanges assigns the account's IDENUMERACION
            ' before it is passed on.
            Return cuenta
        End Function

        ' The Firmadoc pack of a payroll: the withholdings document writes one SEPA transfer per union and per party,
        ' and each party's PDF (template APOFORPOL) with that party's contributors only.
        <Fact>
        Public Sub ElPaqueteFirmadocEscribeLaTransferenciaDeLasCuotasSindicales()
            ' A random nine-digit number makes codes, NIFs, party names and the output directory
            ' unique to this run.
            Dim n = New Random().Next(100000000, 999999999).ToString
            Dim clave = "F" & n
            Using bd = Utilidades.NuevaConexion(Utilidades.ObtieneCBD(), NivelLogs.Normal)
                Dim cuenta = CuentaPagadora(bd, n, clave)
                Dim sindicato = bd.CONCEPTOSGENERALES.First(Function(x) x.DESCRIPCION = "CUOTA SINDICATO")
                ' The union's IBAN is in VALORALFABETICO1; it is expected as the second IBAN of
                ' the transfer file.
                Dim union As New ENUMERACIONES With {.CODIGO = "SIND." & n, .DESCRIPCION = "SINDICATO " & n, .VALORALFABETICOLARGO = "SINDICATO " & n, .VALORALFABETICO1 = "ES7921000813610123456789", .IDGRUPOENUMERACION = cuenta.IDGRUPOENUMERACION}
                bd.ENUMERACIONES.AddObject(union)
                ' Saved now so union.IDENUMERACION exists before the payslips below store it as a
                ' plain IDSINDICATO1.
                bd.SaveChanges()
                Dim funcionario = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.FUNCIONARIO")
                Dim nomina As New NOMINAS With {.DESCRIPCION = "NOMINA " & n, .AÑO = 2024, .MES = 3, .FECHAINICIO = New Date(2024, 3, 1)}
                ' The union members have an employer account; the party contributors have none (no Social Security mutual).
                Dim ccc As New CUENTASCOTIZACIONPATRONAL With {.CODIGO = "30" & n}
                ' The second member has left the union since: both fees go to the payslip's union in one transfer.
                For Each importe In {10D, 12.5D}
                    Dim c As New NOMINATRABAJADORCABECERA With {.NOMINAS = nomina, .AÑONOMINA = 2024, .MESNOMINA = 3, .ENUMERACIONES3 = funcionario, .IDSINDICATO1 = union.IDENUMERACION,
                        .PERSONAS = New PERSONAS With {.NIF = "N" & importe.ToString("0") & n, .NOMBRE = "ANA", .APELLIDOS = "SOCIA", .IDSINDICATO1 = If(importe = 10D, union.IDENUMERACION, CType(Nothing, Integer?)), .CUENTASCOTIZACIONPATRONAL = ccc}}
                    ' The fees 10 and 12.5 go through the CUOTA SINDICATO concept and join into
                    ' one transfer of 22.5 to the payslip's union.
                    c.NOMINATRABAJADORLINEA.Add(New NOMINATRABAJADORLINEA With {.IDCONCEPTOSGENERALES = sindicato.IDCONCEPTOSGENERALES, .TOTALDEDUCCIONES = importe, .IMPORTE = importe})
                    bd.NOMINATRABAJADORCABECERA.AddObject(c)
                Next
                Dim cuapfopo = bd.CONCEPTOSGENERALES.First(Function(x) x.NOMBRE = "CUAPFOPO").IDCONCEPTOSGENERALES
                ' Each row is a party alias letter, its IBAN and the contribution; the party and
                ' its contributor are new, linked through a legislature membership.
                For Each p In {({"P", "ES1000000000000000000001", "25.5"}), ({"Z", "ES2000000000000000000002", "10"})}
                    Dim persona As New PERSONAS With {.NIF = p(0) & "D" & n, .NOMBRE = "LUIS", .APELLIDOS = "APORTANTE " & p(0)}
                    persona.PERSONASLEGISLATURAS.Add(New PERSONASLEGISLATURAS With {.FECHAINICIO = #1/1/2023#,
                        .PARTIDOSPOLITICOS = New PARTIDOSPOLITICOS With {.NOMBRE = "PARTIDO " & p(0) & n, .[ALIAS] = p(0) & n, .IBAN = p(1), .DIRECCION = "CALLE MAYOR 1", .POBLACION = "30001 MURCIA"}})
                    Dim c As New NOMINATRABAJADORCABECERA With {.NOMINAS = nomina, .AÑONOMINA = 2024, .MESNOMINA = 3, .ENUMERACIONES3 = funcionario, .PERSONAS = persona}
                    ' These contributions, 25.5 and 10, make the other two transfers; with the
                    ' union fees the control sum is 10 + 12.5 + 25.5 + 10 = 58.
                    c.NOMINATRABAJADORLINEA.Add(New NOMINATRABAJADORLINEA With {.IDCONCEPTOSGENERALES = cuapfopo, .TOTALDEDUCCIONES = CDec(p(2)), .IMPORTE = CDec(p(2))})
                    bd.NOMINATRABAJADORCABECERA.AddObject(c)
                Next
                bd.SaveChanges()

                Dim dir = Path.Combine(Path.GetTempPath(), "firmadoc_" & n)
                Directory.CreateDirectory(dir)
                ' Only the withholdings document FIRMADOC.RELRET is requested, so a single file is
                ' expected back.
                Dim documentos = bd.ENUMERACIONES.Where(Function(x) x.CODIGO = "FIRMADOC.RELRET").ToList
                Dim ficheros = GestionParlamento.FirmadocFicheros.GeneraFicherosFirmadoc(bd, nomina.IDNOMINAS, New List(Of Integer), documentos, cuenta.IDENUMERACION, "1",
                                                                                         New Date(2024, 3, 25), New Date(2024, 3, 28), dir)

                ' The returned list holds just the XML; the parties' PDFs are still written into
                ' dir and are read below by name.
                Dim f = Assert.Single(ficheros)
                Assert.Equal("RELACION RETENCIONES NOMINA " & n & ".xml", Path.GetFileName(f))
                Dim xml = XDocument.Load(f)
                ' Matches on local names so the namespace of the SEPA document doesn't matter, and
                ' returns the first match's text.
                Dim valor = Function(nombre As String) xml.Descendants().First(Function(e) e.Name.LocalName = nombre).Value
                ' Three transactions: one for the union, whose two fees are joined, and one per
                ' party.
                Assert.Equal("3", valor("NbOfTxs"))
                Assert.Equal(58D, Decimal.Parse(valor("CtrlSum"), Globalization.CultureInfo.InvariantCulture))
                ' In document order: the paying account's IBAN from its prefix entry, then the
                ' union, then party P and party Z.
                Assert.Equal({"ES9121000418450200051332", "ES7921000813610123456789", "ES1000000000000000000001", "ES2000000000000000000002"},
                             xml.Descendants().Where(Function(e) e.Name.LocalName = "IBAN").Select(Function(e) e.Value))
                ' Each party's PDF is named with its alias followed by the payroll's description.
                Dim primero = InformesCombinacion.CombinacionTests.Texto(File.ReadAllBytes(Path.Combine(dir, "P" & n & "NOMINA " & n & ".pdf")))
                Assert.Contains("APORTACIONES A FORMACIONES POLÍTICAS", primero)
                ' A contributor line: NIF, surname, name and the amount in the current culture's
                ' N2 format.
                Assert.Contains("PD" & n & " APORTANTE P, LUIS " & (25.5D).ToString("N2"), primero)
                Dim segundo = InformesCombinacion.CombinacionTests.Texto(File.ReadAllBytes(Path.Combine(dir, "Z" & n & "NOMINA " & n & ".pdf")))
                Assert.Contains("ZD" & n, segundo)
                ' Party Z's PDF has its own contributor and not party P's.
                Assert.DoesNotContain("PD" & n, segundo)
            End Using
        End Sub

        ' The MUGEJU file of the Firmadoc pack is paid from the chosen account: the payer's IBAN and data come from the
        ' account's prefix codes ("<prefix>.IBAN", "<prefix>.BIC"...), as in the other Firmadoc SEPA files.
        <Fact>
        Public Sub ElFicheroMugejuSePagaDesdeLaCuentaElegida()
            Dim n = New Random().Next(100000000, 999999999).ToString
            Dim clave = "M" & n
            Using bd = Utilidades.NuevaConexion(Utilidades.ObtieneCBD(), NivelLogs.Normal)
                ' The connection is opened by hand so the transaction begun on it also holds the
                ' SaveChanges below; the rollback at the end undoes every row and the change to
                ' CUEBAN.MUGEJU.
                bd.Connection.Open()
                Using tx = bd.Connection.BeginTransaction()
                    Dim cuenta = CuentaPagadora(bd, n, clave)
                    ' The creditor account of the MUGEJU file comes from this seeded entry; the
                    ' tracked change is saved with the rest and rolled back.
                    bd.ENUMERACIONES.First(Function(x) x.CODIGO = "CUEBAN.MUGEJU").VALORALFABETICO1 = "ES6000491500051234567892"
                    Dim nomina As New NOMINAS With {.DESCRIPCION = "NOMINA " & n, .AÑO = 2024, .MES = 3, .FECHAINICIO = New Date(2024, 3, 1)}
                    Dim cab As New NOMINATRABAJADORCABECERA With {.NOMINAS = nomina, .AÑONOMINA = 2024, .MESNOMINA = 3, .ENUMERACIONES3 = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.FUNCIONARIO"),
                        .PERSONAS = New PERSONAS With {.NIF = "J" & n, .NOMBRE = "EVA", .APELLIDOS = "JUEZ"}}
                    ' A single COTMUTMUG deduction of 30.25, which becomes the file's control sum.
                    cab.NOMINATRABAJADORLINEA.Add(New NOMINATRABAJADORLINEA With {.IDCONCEPTOSGENERALES = bd.CONCEPTOSGENERALES.First(Function(x) x.NOMBRE = "COTMUTMUG").IDCONCEPTOSGENERALES, .TOTALDEDUCCIONES = 30.25D, .IMPORTE = 30.25D})
                    bd.NOMINATRABAJADORCABECERA.AddObject(cab)
                    bd.SaveChanges()

                    Dim dir = Path.Combine(Path.GetTempPath(), "firmadoc_" & n)
                    Directory.CreateDirectory(dir)
                    Dim documentos = bd.ENUMERACIONES.Where(Function(x) x.CODIGO = "FIRMADOC.MUGEJU").ToList
                    Dim f = Assert.Single(GestionParlamento.FirmadocFicheros.GeneraFicherosFirmadoc(bd, nomina.IDNOMINAS, New List(Of Integer), documentos, cuenta.IDENUMERACION, "1",
                                                                                                    New Date(2024, 3, 25), New Date(2024, 3, 28), dir))
                    Dim xml = XDocument.Load(f)
                    Dim valor = Function(nombre As String) xml.Descendants().First(Function(e) e.Name.LocalName = nombre).Value
                    ' XElement.Value concatenates the text beneath an element, so DbtrAcct and
                    ' CdtrAcct yield the IBANs nested in them: the debtor is the chosen account's
                    ' prefix IBAN, the creditor the CUEBAN.MUGEJU value.
                    Assert.Equal("ES9121000418450200051332", valor("DbtrAcct"))
                    ' The BIC too comes from the account's prefix entry.
                    Assert.Equal("CAIXESBBXXX", valor("BIC"))
                    Assert.Equal("ES6000491500051234567892", valor("CdtrAcct"))
                    Assert.Equal(30.25D, Decimal.Parse(valor("CtrlSum"), Globalization.CultureInfo.InvariantCulture))
                    tx.Rollback()
                End Using
            End Using
        End Sub

    End Class

End Namespace
