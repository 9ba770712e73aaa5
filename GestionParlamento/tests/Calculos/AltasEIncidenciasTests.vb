Imports System.Linq
Imports bdParlamento
Imports DevExpress.Spreadsheet
Imports GestionParlamento
Imports Xunit

' Payroll engine on a person who starts mid-month and on incidences imported from a file and a sheet,
' on rows made here with CalculosTests' builders (the engine saves through its own connection).
Public Class AltasEIncidenciasTests

    Friend Shared Function Genera(idNomina As Integer, ParamArray Personas() As Integer) As List(Of NOMINATRABAJADORCABECERA)
        Return GestionParlamento.Calculos.Nominas.GenerarNominas(Nothing, idNomina, Personas.ToList, Utilidades.ObtieneCBD(), True, True, False)
    End Function

    ' 1500 a month from the 16th of July (15 days of 30): 750, above the minimum base for 15 days (1323 / 30 x 15 = 661.50):
    ' the contribution and the SILTRA activity bands take 750; the whole month takes 1500.
    <Fact>
    Public Sub QuienEntraAMitadDeMesCotizaPorSusDiasYSuPeriodoSiltraNoSeProrrateaDosVeces()
        Dim completo, medio, idNomina As Integer
        Dim minimo As ENUMERACIONES, minimoAnterior As Decimal?
        Using bd = CalculosTests.Conexion()
            CalculosTests.Concepto(bd, "PREECOITACOM") : CalculosTests.Concepto(bd, "PREPORDIRREENIT")
            Dim nomina As New NOMINAS With {.AÑO = 2026, .MES = 7, .FECHAINICIO = #7/1/2026#, .FECHAFIN = #7/31/2026#, .DESCRIPCION = "JULIO " & Guid.NewGuid.ToString("N"),
                                            .IDTIPO = CalculosTests.Enumeracion(bd, "TIPONOM.N").IDENUMERACION}
            bd.NOMINAS.AddObject(nomina)
            Dim a = CalculosTests.Persona(bd, "MES COMPLETO", 1500D, 0D), b = CalculosTests.Persona(bd, "DESDE EL 16", 1500D, 0D)
            b.FECHAALTA = #7/16/2026# : b.PUESTOSTRABAJO.Single.FECHAINICIO = #7/16/2026#
            minimo = CalculosTests.Enumeracion(bd, "NOM.TMISS")
            minimoAnterior = minimo.VALORNUMERICO1
            minimo.VALORNUMERICO1 = 1323D
            bd.SaveChanges()
            completo = a.IDPERSONA : medio = b.IDPERSONA : idNomina = nomina.IDNOMINAS
        End Using
        Try
            Genera(idNomina, completo, medio)
        Finally
            Using bd = CalculosTests.Conexion()
                bd.ENUMERACIONES.First(Function(x) x.IDENUMERACION = minimo.IDENUMERACION).VALORNUMERICO1 = minimoAnterior
                bd.SaveChanges()
            End Using
        End Try

        Using bd = CalculosTests.Conexion()
            For Each caso In {New With {.Id = completo, .Base = 1500D, .Dias = 30D, .Cuota = 70.5D}, New With {.Id = medio, .Base = 750D, .Dias = 15D, .Cuota = 35.25D}}
                Dim id = caso.Id
                Dim nc = bd.NOMINATRABAJADORCABECERA.Single(Function(x) x.IDPERSONA = id AndAlso x.IDNOMINA = idNomina)
                Assert.Equal(caso.Base, nc.NOMINATRABAJADORLINEA.Single(Function(x) x.DESCRIPCIONCONCEPTO = "COTIZACION SEGURIDAD SOCIAL").IMPORTE.Value)
                Assert.Equal(caso.Cuota, nc.TOTALSEGURIDADSOCIAL)
                Dim p = nc.PERIODOSSILTRA.Single
                Assert.Equal(caso.Dias, p.DIAS.Value)
                ' The activity bands by the ids the engine writes, typed by the seeded band types
                Assert.Equal({"01", "10"}, p.TRAMOSSILTRA.Select(Function(x) x.TIPOSTRAMOS.CODIGO).OrderBy(Function(x) x))
                Assert.All(p.TRAMOSSILTRA, Sub(x) Assert.Equal(caso.Base, x.IMPORTE.Value))
            Next
        End Using
    End Sub

    ' The imports from a file (NIF;quantity;amount) and from the productivity sheet write incidences the payroll then applies: their
    ' concept and the payroll's dates, where the engine reads them.
    <Fact>
    Public Sub LasIncidenciasImportadasEntranEnElCalculoDeLaNomina()
        Dim uno, dos, idNomina As Integer
        Dim año = New Random().Next(3000, 9000)
        Using bd = CalculosTests.Conexion()
            CalculosTests.Concepto(bd, "PREECOITACOM") : CalculosTests.Concepto(bd, "PREPORDIRREENIT")
            Dim normal As New NOMINAS With {.AÑO = año, .MES = 6, .FECHAINICIO = New Date(año, 6, 1), .FECHAFIN = New Date(año, 6, 30), .DESCRIPCION = "JUNIO " & año,
                                            .IDTIPO = CalculosTests.Enumeracion(bd, "TIPONOM.N").IDENUMERACION}
            Dim productividad As New NOMINAS With {.AÑO = año, .MES = 6, .DESCRIPCION = "PRODUCTIVIDAD " & año, .IDTIPO = CalculosTests.Enumeracion(bd, "TIPONOM.P").IDENUMERACION}
            bd.NOMINAS.AddObject(normal) : bd.NOMINAS.AddObject(productividad)
            Dim gratificacion = CalculosTests.Concepto(bd, "GRATIFICACION " & año)
            Dim a = CalculosTests.Persona(bd, "FICHERO", 1500D, 0D), b = CalculosTests.Persona(bd, "HOJA", 1500D, 0D)
            a.NIF = "F" & Guid.NewGuid.ToString("N").Substring(0, 8) : b.NIF = "H" & Guid.NewGuid.ToString("N").Substring(0, 8)
            bd.SaveChanges()
            AccionesNominas.IncorporaIncidencias(bd, New IO.StringReader(a.NIF & ";1;30"), normal.IDNOMINAS, normal, gratificacion, gratificacion.IDCONCEPTOSGENERALES,
                                                 Nothing, True, True, True, False, True, Sub(x) Assert.Fail(x))
            bd.SaveChanges()
            Dim wb As New Workbook
            wb.Worksheets(0).Cells("J14").Value = b.NIF
            wb.Worksheets(0).Cells("AP14").Value = 300.0
            wb.Worksheets(0).Cells("AR14").Value = 1200.0
            Dim f = IO.Path.GetTempFileName()
            wb.SaveDocument(f, DocumentFormat.Xls)
            AccionesNominas.VuelcaProductividad(bd, productividad.IDNOMINAS, f)
            IO.File.Delete(f)
            uno = a.IDPERSONA : dos = b.IDPERSONA : idNomina = normal.IDNOMINAS
        End Using

        Dim nominas = Genera(idNomina, uno, dos)

        Dim linea = Function(p As Integer, c As String) nominas.Single(Function(x) x.IDPERSONA = p).NOMINATRABAJADORLINEA.Single(Function(x) x.CONCEPTOSGENERALES IsNot Nothing AndAlso x.CONCEPTOSGENERALES.NOMBRE = c).TOTALRETRIBUCIONES
        Assert.Equal(30D, linea(uno, "GRATIFICACION " & año))
        Assert.Equal(300D, linea(dos, "PRODUCTIVIDAD"))
    End Sub

    ' The payroll engine on the incidences that the copy, the file import and the regularisation leave in one payroll: a gratification of 150 and one imported as 2;40 (the
    ' amount is the total for its quantity), both of one concept, and the regularisation's RESS of -9.85 on the seeded
    ' concept. The two lines merge into one of 190; the RESS line gives back 9.85. The person is labour staff (TIPPER.LABORAL,
    ' set by id as the person file sets it): her post's and her incidence's lines carry their concepts' labour application.
    <Fact>
    Public Sub DosIncidenciasDeUnConceptoSeFundenYLaDeRessSeAplica()
        Dim idPersona, idNomina As Integer
        Using bd = CalculosTests.Conexion()
            CalculosTests.Concepto(bd, "PREECOITACOM") : CalculosTests.Concepto(bd, "PREPORDIRREENIT")
            Dim nomina As New NOMINAS With {.AÑO = 2026, .MES = 7, .FECHAINICIO = #7/1/2026#, .FECHAFIN = #7/31/2026#, .DESCRIPCION = "JULIO " & Guid.NewGuid.ToString("N"),
                                            .IDTIPO = CalculosTests.Enumeracion(bd, "TIPONOM.N").IDENUMERACION}
            bd.NOMINAS.AddObject(nomina)
            Dim gratificacion = CalculosTests.Concepto(bd, "GRATIFICACION " & Guid.NewGuid.ToString("N"))
            Dim ress = bd.CONCEPTOSGENERALES.First(Function(x) x.NOMBRE = "RESS")
            Dim p = CalculosTests.Persona(bd, "DOS INCIDENCIAS", 1500D, 0D)
            p.IDTIPO = CalculosTests.Enumeracion(bd, "TIPPER.LABORAL").IDENUMERACION
            Dim idSueldo = p.PUESTOSTRABAJO.Single.CONCEPTOSPUESTOSDETRABAJO.Single.IDCONCEPTOGENERAL
            For Each c In {gratificacion, bd.CONCEPTOSGENERALES.Single(Function(x) x.IDCONCEPTOSGENERALES = idSueldo)}
                c.APLICACIONPRESUPUESTARIALABORAL = "13000"
            Next
            p.NIF = "D" & Guid.NewGuid.ToString("N").Substring(0, 8)
            For Each i In {({gratificacion, 150D}), ({ress, -9.85D})}
                p.INCIDENCIAS.Add(New INCIDENCIAS With {.NOMINAS = nomina, .MESNOMINA = 7, .AÑONOMINA = 2026, .FECHAINICIO = nomina.FECHAINICIO, .FECHAFIN = nomina.FECHAFIN,
                                                        .CONCEPTOSGENERALES = i(0), .CANTIDAD = 1D, .IMPORTE = i(1), .IRPF = 0, .IRPFFICHA = True, .TEXTO = ""})
            Next
            bd.SaveChanges()
            AccionesNominas.IncorporaIncidencias(bd, New IO.StringReader(p.NIF & ";2;40"), nomina.IDNOMINAS, nomina, gratificacion, gratificacion.IDCONCEPTOSGENERALES,
                                                 Nothing, True, True, True, False, True, Sub(x) Assert.Fail(x))
            bd.SaveChanges()
            idPersona = p.IDPERSONA : idNomina = nomina.IDNOMINAS
        End Using

        Dim lineas = Genera(idNomina, idPersona).Single.NOMINATRABAJADORLINEA

        Dim gratificaciones = lineas.Where(Function(x) x.CONCEPTOSGENERALES.NOMBRE.StartsWith("GRATIFICACION ")).ToList
        Assert.Equal(190D, gratificaciones.Single.TOTALRETRIBUCIONES)
        Assert.All({gratificaciones.Single, lineas.Single(Function(x) x.DESCRIPCIONCONCEPTO = "SUELDO BASE")}, Sub(x) Assert.EndsWith(".13000", x.APLICACIONPRESUPUESTARIA))
        Assert.Equal(-9.85D, lineas.Single(Function(x) x.CONCEPTOSGENERALES.NOMBRE = "RESS").TOTALDEDUCCIONES)
    End Sub

End Class
