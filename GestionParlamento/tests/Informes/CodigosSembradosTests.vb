Imports System.IO
Imports bdParlamento
Imports GestionParlamento
Imports GestionParlamento.Tests.InformesCombinacion
Imports GestionParlamento.Tests.PantallasNominas
Imports Xunit

' Scan of the rows read by a fixed code: the jobs that stopped on a template the seed lacked, run on the
' seeded rows inside a rolled-back transaction.
Public Class CodigosSembradosTests

    ' After writing the Model 190 file, ucGeneracion190 prints template 190 over the data it wrote.
    <Fact>
    Public Sub ElModelo190SeImprimeConSusTotalesYPerceptores()
        Dim año = New Random().Next(3000, 9000)
        Dim n = New Random().Next(10000000, 99999999).ToString
        Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
            Dim p As New PERCEPTORES With {.NIFPERCEPTOR = n & "Z", .APELLIDOSNOMBREDENOMINACION = "PONENTE IMPRESO " & n, .CODIGOPROVINCIA = "30"}
            bd.DEVENGOS.AddObject(New DEVENGOS With {.PERCEPTORES = p, .CLAVE = bd.ENUMERACIONES.First(Function(e) e.CODIGO = "CLAVDEV.A"), .FECHA = New Date(año, 4, 1),
                                                     .PERCEPCIONESINTEGRAS = 1234.5D, .RETENCIONES = 185.18D, .FECHAFISCALIZACION = New Date(año, 4, 15)})
            bd.SaveChanges()
            Dim f = Path.GetTempFileName()
            Dim situacion = "", registros = 0, percepciones = 0.0, retenciones = 0.0
            Dim datos = Modelo190Parlamento.GeneraFichero190(bd, año, f, situacion, registros, percepciones, retenciones)
            File.Delete(f)

            Dim t = CombinacionTests.Texto(Utilidades.ObtieneImpreso(bd, bd.PLANTILLAS.First(Function(x) x.CODIGO = "190"), New List(Of norbeno.Modelo190.DatosModelo190) From {datos}, Nothing))
            For Each s In {"EJERCICIO " & año & " S0000000A ENTIDAD DECLARANTE", "Nº DE REGISTROS 1", "PERCEPCIONES 1234,50", "RETENCIONES 185,18",
                           n & "Z PONENTE IMPRESO " & n & " A00 " & 1234.5D.ToString("N2") & " " & 185.18D.ToString("N2")}
                Assert.Contains(s, t)
            Next
            tx.Rollback()
        End Using
    End Sub

    ' The rows the code reads by a fixed description are seeded in the groups that their combos list (the SILTRA
    ' bases file's band types, sexes, leaving causes, time-control incidence types, shifts, official groups, mutual
    ' societies, session types).
    <Fact>
    Public Sub LasEnumeracionesLeidasPorDescripcionEstanSembradasEnSusGrupos()
        Dim leidas As New Dictionary(Of String, String()) From {
            {"TIPTRAXML", {"C", "H", "I"}}, {"SEXO", {"HOMBRE", "MUJER"}}, {"CAUBAJ", {"JUBILACIÓN", "ULTIMO MES LEGISLATURA"}},
            {"TICH", {"NORMAL", "IGNORAR", "INASISTENCIA", "HORA INICIO MAÑANA", "HORA FIN MAÑANA"}}, {"DIALAB", {"MAÑANA", "TARDE"}},
            {"TURHOR", {"MAÑANA", "TARDE"}}, {"GRUPOFUNCIONARIO", {"A1", "A2", "B", "C1", "C2", "E", "I", "II", "III", "IV", "V"}},
            {"MUT", {"SEGURIDAD SOCIAL", "MUFACE", "MUGEJU", "ISFAS"}}, {"TIPSES", {"DIPUTACIÓN PERMANENTE"}}}
        Using bd = NominasTests.Conexion()
            For Each g In leidas
                Dim grupo = g.Key
                Dim descripciones = bd.ENUMERACIONES.Where(Function(x) x.GRUPOSENUMERACIONES.GRUPO = grupo).Select(Function(x) x.DESCRIPCION).ToList
                Assert.All(g.Value, Sub(d) Assert.Contains(d, descripciones))
            Next
        End Using
    End Sub

    ' ucPersonas offers GEINHO and ENVCORSAL; GEINHO (ucGenInc) prints the punches with an incidence of the chosen
    ' persons between the two dates.
    <Fact>
    Public Sub LasIncidenciasDeHorarioSeImprimenEntreFechas()
        Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
            Dim ofrecidas = Comun.ObtienePlantillas(bd, {"GRUPLA.PERSONAS"}, False).Select(Function(x) x.idPlantilla).ToList
            Dim geinho = bd.PLANTILLAS.First(Function(x) x.CODIGO = "GEINHO")
            Assert.Contains(geinho.IDPLANTILLA, ofrecidas)
            Assert.Contains(bd.PLANTILLAS.First(Function(x) x.CODIGO = "ENVCORSAL").IDPLANTILLA, ofrecidas)
            Dim i As New INCIDENCIASCONTROLHORARIO With {.CODIGO = "T24M", .DESCRIPCION = "MEDICO PRUEBA"}
            Dim p As New PERSONAS With {.NOMBRE = "PICA", .APELLIDOS = "INCIDENCIA" & Guid.NewGuid.ToString("N").Substring(0, 6).ToUpper, .NIF = "24000002B"}
            p.PICADAS.Add(New PICADAS With {.HORA = #3/2/2036 9:15:00 AM#, .INCIDENCIASCONTROLHORARIO = i})
            p.PICADAS.Add(New PICADAS With {.HORA = #3/2/2036 8:00:00 AM#})
            p.PICADAS.Add(New PICADAS With {.HORA = #3/9/2036 10:00:00 AM#, .INCIDENCIASCONTROLHORARIO = i})
            bd.PERSONAS.AddObject(p)
            bd.SaveChanges()

            Dim l = AccionesPersonas.ObtieneIncidenciasHorario(bd, New List(Of PERSONAS) From {p}, #3/1/2036#, #3/5/2036#)
            Dim t = CombinacionTests.Texto(Utilidades.ObtieneImpreso(bd, geinho, l,
                                                                    New Hashtable From {{"FechaInicio", CType(#3/1/2036#, Date?)}, {"FechaFin", CType(#3/5/2036#, Date?)}}))
            Assert.Contains("DEL 01/03/2036 AL 05/03/2036", t)
            Assert.Contains("24000002B " & p.APELLIDOSNOMBRE & " 02/03/2036 09:15 T24M MEDICO PRUEBA", t)
            Assert.DoesNotContain("08:00", t) : Assert.DoesNotContain("09/03/2036", t)
            tx.Rollback()
        End Using
    End Sub

End Class
