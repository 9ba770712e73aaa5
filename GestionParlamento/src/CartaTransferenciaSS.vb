' Builds the data of the Social Security transfer letter and exports it to PDF from a stored
' template. GeneraCarta loads the CARTSSVN template and passes the one-element list from
' ObtieneNominasCartaSS as report data. That function fills the addressee from ENUMERACIONES and
' the IBAN of the chosen account. It adds one line per payroll and employer contribution account
' whose 998 total is not zero, and the first and last payrolls, in the order given, set the period
' text.
Imports zendaVex
Imports norbeno.Extensiones

''' <summary>
''' The letter to the Social Security of ucCartaTransferenciaSS (GenerarFicheros and ObtieneNominasCartaSS),
''' moved here unchanged so that it runs where WPF is absent: the screen's controls come in as arguments (idsTipos:
''' the ticked staff types; IdCuenta: the account combo's value).
''' </summary>
Public Module CartaTransferenciaSS

    Public Sub GeneraCarta(bd As bdParlamento.parlamentoEntities, dirManual As String, nominas As List(Of bdParlamento.NOMINAS), idsTipos As List(Of Integer), IdCuenta As Object)
        ' First throws when the template is missing. The screen's Catch closes the splash and
        ' shows the message.
        Dim doc = bd.PLANTILLAS.First(Function(x) x.CODIGO = "CARTSSVN")
        Dim nominasCarta = ObtieneNominasCartaSS(bd, nominas, idsTipos, IdCuenta)
        ' dirManual is concatenated as it is, so it must already end with a path separator.
        Dim carta = dirManual & "CARTA A SEGURIDAD SOCIAL.pdf"
        tsXtraReport.ExportarAPDF(doc.FICHEROS.FICHERO, nominasCarta, carta, Nothing)
    End Sub

    Friend Function ObtieneNominasCartaSS(bd As bdParlamento.parlamentoEntities, ns As List(Of bdParlamento.NOMINAS), idsTipos As List(Of Integer), IdCuenta As Object) As List(Of CartaSS)
        Try
            Dim carta = New CartaSS
            carta.Destinatario1 = (From x In bd.ENUMERACIONES
                                           Where x.CODIGO = "CABFD.DEST1").First.VALORALFABETICOLARGO
            carta.Destinatario2 = (From x In bd.ENUMERACIONES
                                           Where x.CODIGO = "CABFD.DEST2").First.VALORALFABETICOLARGO
            carta.CodigoPostalMunicipio = (From x In bd.ENUMERACIONES
                                           Where x.CODIGO = "CABFD.CPM").First.VALORALFABETICOLARGO
            carta.DireccionDestinatario = (From x In bd.ENUMERACIONES
                                           Where x.CODIGO = "CABFD.DD").First.VALORALFABETICOLARGO

            ' A null or non-numeric IdCuenta throws here. The chosen enumeration's
            ' VALORALFABETICO1 acts as a code prefix: a value X leads to the IBAN stored under
            ' code "X.IBAN".
            Dim idEnumeracionCuenta = Integer.Parse(IdCuenta)
            Dim codigoCuenta = (From x In bd.ENUMERACIONES
                                Where x.IDENUMERACION = idEnumeracionCuenta).First.VALORALFABETICO1
            carta.CuentaCorriente = (From x In bd.ENUMERACIONES
                                     Where x.CODIGO = codigoCuenta & ".IBAN").First.VALORALFABETICO1
            ' Provisional text from the last payroll's month and year; an empty ns throws here,
            ' and the range text below replaces it when any account line is produced.
            carta.DescripcionNomina = norbeno.Utilidades.MesCastellano(ns.Last.MES) & " " & ns.Last.AÑO
            Dim cuentas As New List(Of CuentaCotizacionCartaSS)
            For Each no In ns
                ' Staff types are the ticked ones of the grid, and deputy settlement lines are excluded.
                Dim nominaTrab = bd.NOMINATRABAJADORCABECERA.Where(Function(x) x.IDNOMINA = no.IDNOMINAS And
                                                                     idsTipos.Contains(x.IDTIPOPERSONA) And
                                                                     x.ESLIQUIDACIONDIPUTADO = False).ToList
                If nominaTrab.Count > 0 Then
                    ' The 998 totals (not stored) worked out from the bands, as the SILTRA screen does (ucGenerarFicheroSILTRA.FicheroBases).
                    For Each p In nominaTrab
                        ' Only periods accepted by dto.EsAltaRegularMes count; the IMPORTEGLOBAL
                        ' of their bands coded "998" is summed and written onto the loaded entity,
                        ' where the per-account sum below reads it.
                        p.SUMACONCEPTO998IMPORTEGLOBAL = p.PERIODOSSILTRA.Where(AddressOf dto.EsAltaRegularMes).SelectMany(Function(x) x.TRAMOSSILTRA).Where(Function(x) x.TIPOSTRAMOS.CODIGO = "998").Sum(Function(x) x.IMPORTEGLOBAL)
                    Next
                    ' Keeps the lines whose mutual is described as "SEGURIDAD SOCIAL" and groups
                    ' them by the person's employer contribution account, ordered by account ID;
                    ' each group gives at most one letter line.
                    Dim ntss = From l In nominaTrab Where l.MUTUA.DESCRIPCION = "SEGURIDAD SOCIAL" Select l Order By l.PERSONAS.IDCUENTACOTIZACIONPATRONAL Group By pi = l.PERSONAS.IDCUENTACOTIZACIONPATRONAL Into lineasagrupadas = Group, Count() Order By pi
                    If ntss.Count > 0 Then
                        For Each x In ntss.ToList
                            Dim cuenta As New CuentaCotizacionCartaSS
                            With cuenta
                                .Nomina = no.DESCRIPCION
                                .CuentaCotizacion = bd.CUENTASCOTIZACIONPATRONAL.First(Function(c) c.IDCUENTACOTIZACIONPATRONAL = x.pi).CODIGO
                                ' The total adds every line of this payroll with that account, not
                                ' only the grouped SEGURIDAD SOCIAL ones. It is stored as text in
                                ' the current culture, and CDbl below reads it back the same way
                                ' so zero totals can be dropped.
                                .Importe = CStr((From z In nominaTrab Where z.PERSONAS.IDCUENTACOTIZACIONPATRONAL = x.pi).Sum(Function(c) c.SUMACONCEPTO998IMPORTEGLOBAL))
                                .Tipo = "Liquidación: L00"
                                ' A payroll whose description contains "COMPLEMENTARIA" is listed
                                ' as liquidation L03, any other as L00.
                                If no.DESCRIPCION.Contains("COMPLEMENTARIA") Then
                                    .Tipo = "Liquidación: L03"
                                End If
                            End With
                            If CDbl(cuenta.Importe) <> 0D Then
                                cuentas.Add(cuenta)
                            End If
                        Next
                    End If
                End If
            Next
            carta.Cuentas = cuentas
            If cuentas.Count > 0 Then
                ' The period runs from the first payroll's start month to the last one's, with the
                ' first payroll's year. For example, payrolls of January to March give "de los
                ' meses de ENERO a MARZO de" followed by that year. ns is used in the order
                ' received, not sorted.
                carta.DescripcionNomina = "de los meses de " & ns.First.FECHAINICIO.Value.MesCastellano.ToUpper & " a " & ns.Last.FECHAINICIO.Value.MesCastellano.ToUpper & " de " & ns.First.AÑO
            End If
            Return New List(Of CartaSS) From {carta}
        Catch ex As Exception
            ' Rethrows unchanged so the screen's Catch receives the original exception.
            Throw
        End Try
    End Function

End Module
