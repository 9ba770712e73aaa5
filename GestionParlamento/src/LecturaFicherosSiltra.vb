' Compares a SILTRA calculation response file with the payroll's stored bands and builds one
' CalculoSiltra per worker, each holding periods that hold bands. Workers and bands from the file
' come first, and each band is checked against a database band with the same code, affiliation
' number and period dates. The database bands are then walked a second time, and those with no
' band in the file are added under new or existing workers and periods. Every flagged difference
' is written to INCIDENCIAS and sets the ByRef cambios to True.
Imports bdParlamento

''' <summary>
''' The logic of ucLecturaFicherosSiltra.ObtieneCalculos, moved here unchanged so that it runs without WPF:
''' one row per worker of the SILTRA calculation response (file Ruta) and of the payroll's stored bands,
''' with each mismatch in INCIDENCIAS; cambios tells whether any difference was flagged.
''' </summary>
Public Module LecturaFicherosSiltra

    Public Function ComparaCalculos(bd As parlamentoEntities, Ruta As String, nomina As Integer, ByRef cambios As Boolean) As List(Of CalculoSiltra)
        cambios = False
        Dim d As New List(Of CalculoSiltra)
        ' Persons and band types are loaded once into memory, so each worker lookup and each
        ' description lookup runs as a list search and not as a query.
        Dim persotnas = bd.PERSONAS.ToList
        Dim tiposTramo = bd.TIPOSTRAMOS.ToList
        Dim calculos = CType(norbeno.Utilidades.DeserializaFichero(Ruta, GetType(siltra.Calculos)), siltra.Calculos)
        ' The account code is built by joining the file's Provincia and Numero, so Provincia "28"
        ' with Numero "1234567" matches CODIGO "281234567".
        Dim TramosBd = (From x In bd.TRAMOSSILTRA Where x.PERIODOSSILTRA.NOMINATRABAJADORCABECERA.IDNOMINA = nomina And x.PERIODOSSILTRA.NOMINATRABAJADORCABECERA.PERSONAS.CUENTASCOTIZACIONPATRONAL.CODIGO = calculos.Liquidacion.Ccc.Provincia & calculos.Liquidacion.Ccc.Numero)
        ' The projection is materialized here, so the Any and First searches in both loops run in
        ' memory.
        Dim empresasBD = (From x In TramosBd Select CodigoTipoTramo = x.TIPOSTRAMOS.CODIGO, naf = x.PERIODOSSILTRA.NOMINATRABAJADORCABECERA.PERSONAS.NUMEROAFILIACIONMUTUA, FechaInicio = x.PERIODOSSILTRA.FECHAINICIO, FechaFin = x.PERIODOSSILTRA.FECHAFIN, ImporteEmpresa = x.IMPORTEEMPRESA, ImporteTrabajador = x.IMPORTETRABAJADOR, Importe = x.IMPORTE, x.PERIODOSSILTRA.NOMINATRABAJADORCABECERA.IDPERSONA, Dias = x.PERIODOSSILTRA.DIAS, Descripcion = x.TIPOSTRAMOS.DESCRIPCION, x.PERIODOSSILTRA.NOMINATRABAJADORCABECERA.PERSONAS.NIF).ToList


        For Each t In calculos.Liquidacion.Trabajadores
            Dim dt = New CalculoSiltra
            Dim naf = t.Ipf.NumeroIpf.TrimStart("0"c)
            ' The person is found by the file's Naf, and First throws InvalidOperationException
            ' when no person has that number.
            Dim persona = persotnas.First(Function(x) x.NUMEROAFILIACIONMUTUA = t.Naf)
            dt.IDPERSONA = persona.IDPERSONA
            dt.NOMBRECOMPLETO = persona.APELLIDOSNOMBRE
            dt.NAFM = persona.NUMEROAFILIACIONMUTUA
            dt.NIF = persona.NIF

            Dim m As New List(Of CalculoSiltraPeriodo)
            dt.PERIODOS = m

            For Each tramo In t.Tramos

                Dim per = New CalculoSiltraPeriodo
                m.Add(per)
                Dim tramitos As New List(Of CalculoSiltraTramo)
                per.TRAMOS = tramitos
                per.DIAS = tramo.DiasCotizados
                ' The month is parsed from the text of Mes after its first four characters.
                per.FECHAINICIO = New Date(CType(tramo.FechaDesde.Anho, Integer), CType(tramo.FechaDesde.Mes.ToString.Substring(4), Integer), CInt(tramo.FechaDesde.Dia))
                per.FECHAFIN = New Date(CType(tramo.FechaHasta.Anho, Integer), CType(tramo.FechaHasta.Mes.ToString.Substring(4), Integer), CInt(tramo.FechaHasta.Dia))

                If tramo.CalculosTramo IsNot Nothing Then

                    For Each c In tramo.CalculosTramo
                        Dim di = New CalculoSiltraTramo
                        tramitos.Add(di)
                        di.CODIGO = c.Codigo
                        Try
                            ' When the code is not among TIPOSTRAMOS, First throws and the catch
                            ' puts a placeholder description in its place; that also counts as a
                            ' change.
                            di.DESCRIPCION = (From x In tiposTramo Where x.CODIGO = c.Codigo).First.DESCRIPCION
                        Catch ex As Exception
                            di.DESCRIPCION = "** DESCONOCIDO **"
                            cambios = True
                        End Try
                        di.INCIDENCIAS = ""
                        ' The file's values are whole hundredths, so 123456 becomes 1234.56.
                        di.IMPORTEBASE = CType(c.ValorBase, Integer) / 100
                        di.IMPORTEEMPRESA = CType(c.ValorCuotaEmpresarial, Integer) / 100
                        di.IMPORTETRABAJADOR = CType(c.ValorCuotaTrabajador, Integer) / 100
                        ' The percentage is the share of the base, rounded to two decimals, so 300
                        ' over a base of 1000 gives 30.00.
                        di.PORCENTAJEEMPRESA = Math.Round(di.IMPORTEEMPRESA * 100 / di.IMPORTEBASE, 2, MidpointRounding.AwayFromZero)
                        di.PORCENTAJETRABAJADOR = Math.Round(di.IMPORTETRABAJADOR * 100 / di.IMPORTEBASE, 2, MidpointRounding.AwayFromZero)


                        ' A stored band matches when its type code, affiliation number, start date
                        ' and end date are all equal to those of the file's band.
                        If empresasBD.Any(Function(x) x.CodigoTipoTramo = di.CODIGO And x.naf = t.Naf AndAlso x.FechaInicio = per.FECHAINICIO AndAlso x.FechaFin = per.FECHAFIN) Then
                            Dim c1 = empresasBD.First(Function(x) x.CodigoTipoTramo = di.CODIGO And x.naf = t.Naf AndAlso x.FechaInicio = per.FECHAINICIO AndAlso x.FechaFin = per.FECHAFIN)
                            ' Both sides are rounded to two decimals before they are compared, so
                            ' differences smaller than a cent are not flagged.
                            If Math.Round(CDec(c1.Importe), 2, MidpointRounding.AwayFromZero) <> Math.Round(di.IMPORTEBASE, 2, MidpointRounding.AwayFromZero) Then
                                di.INCIDENCIAS = "No coincide importe base. Fichero=" & di.IMPORTEBASE.ToString & " BD=" & c1.Importe.ToString & "."
                                cambios = True
                            End If
                            If Math.Round(CDec(c1.ImporteEmpresa), 2, MidpointRounding.AwayFromZero) <> Math.Round(di.IMPORTEEMPRESA, 2, MidpointRounding.AwayFromZero) Then
                                di.INCIDENCIAS &= " No coincide importe empresa. Fichero=" & di.IMPORTEEMPRESA.ToString & " BD=" & c1.ImporteEmpresa.ToString & "."
                                cambios = True
                            End If
                            If Math.Round(CDec(c1.ImporteTrabajador), 2, MidpointRounding.AwayFromZero) <> Math.Round(di.IMPORTETRABAJADOR, 2, MidpointRounding.AwayFromZero) Then
                                di.INCIDENCIAS &= " No coincide importe trabajador. Fichero=" & di.IMPORTETRABAJADOR.ToString & " BD=" & c1.ImporteTrabajador.ToString & "."
                                cambios = True
                            End If
                            ' Later messages start with a space, so Trim drops the leading space
                            ' that is left when the base matched and another amount did not.
                            di.INCIDENCIAS = di.INCIDENCIAS.Trim
                        Else
                            di.INCIDENCIAS = "No se encuentra tramo en la BD."
                            cambios = True
                        End If
                    Next
                End If
            Next
            d.Add(dt)
        Next

        ' Hay que incorporar a los que no han venido en el XML.
        For Each e In empresasBD
            Dim c As CalculoSiltra
            Dim m As CalculoSiltraPeriodo
            ' Workers are matched by IDPERSONA, so a worker who came from the file gets the stored
            ' bands that are missing from it added to that same entry.
            If Not d.Any(Function(x) x.IDPERSONA = e.IDPERSONA) Then
                c = New CalculoSiltra
                Dim persona = persotnas.First(Function(x) x.NUMEROAFILIACIONMUTUA = e.naf)
                c.IDPERSONA = persona.IDPERSONA
                c.NOMBRECOMPLETO = persona.APELLIDOSNOMBRE
                c.NAFM = persona.NUMEROAFILIACIONMUTUA
                c.NIF = persona.NIF
                Dim periodos As New List(Of CalculoSiltraPeriodo)
                c.PERIODOS = periodos
                d.Add(c)
            Else
                c = d.First(Function(x) x.IDPERSONA = e.IDPERSONA)
            End If

            ' A period is reused when its start and end dates are the same, and otherwise a new
            ' one takes its days and dates from the stored row.
            If Not c.PERIODOS.Any(Function(p) p.FECHAINICIO = e.FechaInicio AndAlso p.FECHAFIN = e.FechaFin) Then
                m = New CalculoSiltraPeriodo
                c.PERIODOS.Add(m)
                Dim tramitos As New List(Of CalculoSiltraTramo)
                m.TRAMOS = tramitos
                m.DIAS = e.Dias.Value
                m.FECHAINICIO = e.FechaInicio.Value
                m.FECHAFIN = e.FechaFin.Value
            Else
                m = c.PERIODOS.First(Function(p) p.FECHAINICIO = e.FechaInicio AndAlso p.FECHAFIN = e.FechaFin)
            End If

            ' A band is added only when its code is not yet in the period, so file bands keep
            ' their own INCIDENCIAS, and only the first of several stored rows with the same code
            ' is added.
            If Not m.TRAMOS.Any(Function(x) x.CODIGO = e.CodigoTipoTramo) Then
                Dim di = New CalculoSiltraTramo
                m.TRAMOS.Add(di)
                di.CODIGO = e.CodigoTipoTramo
                di.DESCRIPCION = e.Descripcion
                ' Stored amounts are already in currency units, so they are not divided by 100 as
                ' the file's values are.
                di.IMPORTEBASE = CType(e.Importe, Double)
                di.IMPORTEEMPRESA = CType(e.ImporteEmpresa, Double)
                di.IMPORTETRABAJADOR = CType(e.ImporteTrabajador, Double)
                di.PORCENTAJEEMPRESA = Math.Round(di.IMPORTEEMPRESA * 100 / di.IMPORTEBASE, 2, MidpointRounding.AwayFromZero)
                di.PORCENTAJETRABAJADOR = Math.Round(di.IMPORTETRABAJADOR * 100 / di.IMPORTEBASE, 2, MidpointRounding.AwayFromZero)
                di.INCIDENCIAS = "Tramo no existente en fichero."
                cambios = True
            End If

        Next

        ' The list has the file's workers in file order, followed by workers found only in the
        ' database.
        Return d
    End Function

End Module
