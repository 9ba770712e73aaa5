' Builds the SILTRA draft request for one employer account and payroll month: a single
' Liquidacion8 whose period, liquidation type and acceptance of earlier bases are set through
' parallel Items and ItemsElementName arrays.
Imports bdParlamento

''' <summary>
''' SILTRA requests, moved unchanged from ucGenerarFicheroSILTRA.SolicitudesBorradorTramos so that they run without WPF.
''' </summary>
Public Module SolicitudesSiltra

    ''' <summary>The draft request (R*.xml) of the payroll month of the first payslip, for the employer account emp.</summary>
    Public Function ConstruyeSolicitudBorrador(bd As parlamentoEntities, listaNominasaEnviar As List(Of NOMINATRABAJADORCABECERA), nominaN As NOMINAS,
                                               emp As CUENTASCOTIZACIONPATRONAL, Letra As String, diaActual As String) As siltra.SolicitudBorrador
        Dim esbf As New GestionParlamento.siltra.SolicitudBorrador
        esbf.Autorizado = emp.AUTORIZADO
        ' The external reference is R, then the first character of Letra, then diaActual; an empty
        ' Letra throws.
        esbf.ReferenciaExterna = "R" & Letra.Substring(0, 1) & diaActual

        Dim liqBuil = New List(Of siltra.Liquidacion8)


        Dim newLiq As New siltra.Liquidacion8

        newLiq.Ccc = New siltra.CtaCot11
        ' CODIGO is split into two province characters followed by a nine-character number, so it
        ' must be at least eleven characters long.
        newLiq.Ccc.Numero = emp.CODIGO.Substring(2, 9)
        newLiq.Ccc.Provincia = emp.CODIGO.Substring(0, 2)
        newLiq.Ccc.Regimen = emp.REGIMEN

        Dim arrayNI = New List(Of Object)


        Dim fechDesde = New siltra.Periodo9
        fechDesde.Anho = nominaN.AÑO.ToString
        fechDesde.Mes = ObtieneMesSiltra10(nominaN.MES)


        ' The liquidation type comes from the first SILTRA period of the first payslip, translated
        ' through ENUMERACIONES to its alphabetic code; an empty list or period set throws.
        Dim idTipoLiquidacion As Integer = listaNominasaEnviar(0).PERIODOSSILTRA.First.IDTIPOLIQUIDACION.Value
        Dim ValorenNomina = bd.ENUMERACIONES.Where(Function(x) x.IDENUMERACION = idTipoLiquidacion).First().VALORALFABETICO1


        Dim fechHasta = New siltra.Periodo9
        fechHasta.Anho = nominaN.AÑO.ToString
        ' PeriodoHasta equals PeriodoDesde, so the request covers a single month.
        fechHasta.Mes = ObtieneMesSiltra10(nominaN.MES)

        Dim tipoSiltra = ValorenNomina

        Dim AceptarBasesAnt = New siltra.AceptarBasesAnteriores2

        AceptarBasesAnt = siltra.AceptarBasesAnteriores2.S
        arrayNI.Add(fechDesde)
        arrayNI.Add(fechHasta)
        arrayNI.Add(tipoSiltra)
        arrayNI.Add(AceptarBasesAnt)

        newLiq.Items = arrayNI.ToArray
        ' Each name in ItemsElementName labels the item at the same index, so both arrays must
        ' keep this order.
        newLiq.ItemsElementName = New siltra.ItemsChoiceType2() {siltra.ItemsChoiceType2.PeriodoDesde, siltra.ItemsChoiceType2.PeriodoHasta, siltra.ItemsChoiceType2.Tipo, siltra.ItemsChoiceType2.AceptarBasesAnteriores}


        liqBuil.Add(newLiq)


        esbf.Liquidacion = liqBuil.ToArray
        Return esbf
    End Function

End Module
