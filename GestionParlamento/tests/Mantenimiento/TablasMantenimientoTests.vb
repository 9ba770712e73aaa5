Imports bdParlamento
Imports GestionParlamento
Imports Xunit
Imports zendaVex

Namespace Mantenimiento

    ' The rows the maintenance screens write (banks, holidays, courses and rooms), the SILTRA tranche opened
    ' from its period and the seeded administrator. Each test works inside a transaction that is rolled back.
    Public Class TablasMantenimientoTests

        ''' <summary>The screens' save: zendaVex's ProcesoEdicion.Guardar on the screen's record (or, on a grid screen, its rows).</summary>
        Private Shared Function Guarda(bd As parlamentoEntities, Registro As Object, Tabla As String, ByRef Errores As Hashtable) As Boolean
            Return ProcesoEdicion.Guardar(bd, Registro, Tabla, Nothing, Nothing, Errores)
        End Function

        Private Shared Function Enumeracion(bd As parlamentoEntities, Grupo As String, Descripcion As String) As ENUMERACIONES
            Dim e As New ENUMERACIONES With {.CODIGO = Grupo & "." & Guid.NewGuid.ToString("N").Substring(0, 8), .DESCRIPCION = Descripcion,
                .IDGRUPOENUMERACION = bd.GRUPOSENUMERACIONES.First(Function(g) g.GRUPO = Grupo).IDGRUPOENUMERACION}
            bd.ENUMERACIONES.AddObject(e)
            Return e
        End Function

        ' The new rows of ucBancos (CODIGO, NOMBRE, BIC, OBSOLETO) and ucFiestas (FECHA, DESCRIPCION) are saved
        ' by the grid screens' save (their record is the table's query) with every column they fill.
        <Fact>
        Public Sub LosBancosYLasFiestasNuevasGuardanLasColumnasQueRellenanSusPantallas()
            Using bd = PantallasNominas.NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                Dim bancos = {New BANCOS With {.CODIGO = "2100", .NOMBRE = "BANCO UNO", .BIC = "CAIXESBBXXX", .OBSOLETO = False},
                              New BANCOS With {.CODIGO = "0049", .NOMBRE = "BANCO DOS", .BIC = "BSCHESMMXXX", .OBSOLETO = True}}
                Dim fiestas = {New FIESTAS With {.FECHA = #1/6/2099#, .DESCRIPCION = "EPIFANÍA"},
                               New FIESTAS With {.FECHA = #12/25/2099#, .DESCRIPCION = "NAVIDAD"}}
                For Each b In bancos : bd.BANCOS.AddObject(b) : Next
                For Each f In fiestas : bd.FIESTAS.AddObject(f) : Next
                Dim errores As Hashtable = Nothing
                Assert.False(Guarda(bd, (From b In bd.BANCOS), "BANCOS", errores))
                Assert.False(Guarda(bd, (From f In bd.FIESTAS Select f), "FIESTAS", errores))

                Dim idsB = bancos.Select(Function(b) b.IDBANCOS).ToList, idsF = fiestas.Select(Function(f) f.IDFIESTAS).ToList
                Dim leidos = bd.BANCOS.Where(Function(b) idsB.Contains(b.IDBANCOS)).OrderBy(Function(b) b.IDBANCOS).Select(Function(b) New With {b.CODIGO, b.NOMBRE, b.BIC, b.OBSOLETO}).ToList
                Assert.Equal({"2100 BANCO UNO CAIXESBBXXX False", "0049 BANCO DOS BSCHESMMXXX True"}, leidos.Select(Function(b) String.Join(" ", b.CODIGO, b.NOMBRE, b.BIC, b.OBSOLETO)))
                Assert.Equal({"EPIFANÍA", "NAVIDAD"}, bd.FIESTAS.Where(Function(f) idsF.Contains(f.IDFIESTAS)).OrderBy(Function(f) f.FECHA).Select(Function(f) f.DESCRIPCION).ToList)
                tx.Rollback()
            End Using
        End Sub

        ' A room keeps its name and location (UBISALA, ucSalas' grid), a course its room (ucCurso's SALASTABLE.IDSALA)
        ' and teaching mode (MODIMP); a course naming a room that does not exist is not saved.
        <Fact>
        Public Sub LasSalasGuardanSuUbicacionYLosCursosSuSalaYSuModo()
            Using bd = PantallasNominas.NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                Dim planta = Enumeracion(bd, "UBISALA", "PLANTA BAJA"), sotano = Enumeracion(bd, "UBISALA", "SÓTANO")
                Dim presencial = Enumeracion(bd, "MODIMP", "PRESENCIAL"), distancia = Enumeracion(bd, "MODIMP", "A DISTANCIA")
                bd.SaveChanges()
                Dim salas = {New SALAS With {.DENOMINACION = "SALA A", .IDUBICACION = planta.IDENUMERACION},
                             New SALAS With {.DENOMINACION = "SALA B", .IDUBICACION = sotano.IDENUMERACION}}
                For Each s In salas : bd.SALAS.AddObject(s) : Next
                Dim errores As Hashtable = Nothing
                Assert.False(Guarda(bd, Nothing, "SALAS", errores))
                Dim cursos = {New CURSOS With {.DENOMINACION = "CURSO 1", .IDSALA = salas(0).IDSALA, .MODIMP = presencial.IDENUMERACION},
                              New CURSOS With {.DENOMINACION = "CURSO 2", .SALASTABLE = salas(1), .MODIMP = distancia.IDENUMERACION}}
                For Each c In cursos
                    Assert.False(Guarda(bd, c, "CURSOS", errores))
                Next

                Dim ids = cursos.Select(Function(c) c.IDCURSO).ToList
                Dim leidos = bd.CURSOS.Where(Function(c) ids.Contains(c.IDCURSO)).OrderBy(Function(c) c.IDCURSO).
                    Select(Function(c) New With {c.SALASTABLE.IDSALA, c.SALASTABLE.DENOMINACION, c.SALASTABLE.IDUBICACION, c.MODIMP}).ToList
                Assert.Equal({salas(0).IDSALA, salas(1).IDSALA}, leidos.Select(Function(c) c.IDSALA))
                Assert.Equal({"SALA A", "SALA B"}, leidos.Select(Function(c) c.DENOMINACION))
                Assert.Equal({planta.IDENUMERACION, sotano.IDENUMERACION}, leidos.Select(Function(c) c.IDUBICACION.Value))
                Assert.Equal({presencial.IDENUMERACION, distancia.IDENUMERACION}, leidos.Select(Function(c) c.MODIMP.Value))

                Dim sinSala As New CURSOS With {.DENOMINACION = "CURSO 3", .IDSALA = salas.Max(Function(s) s.IDSALA) + 1000}
                Assert.True(Guarda(bd, sinSala, "CURSOS", errores))
                Assert.Contains("foreign key", CStr(errores("Guardar")))
                tx.Rollback()
            End Using
        End Sub

        ' The SILTRA tranche editor (ucTramoSiltra) is opened from its period (ucPeriodoSiltra), no longer from the menu,
        ' which could not give it the period: a new tranche belongs to that period, an existing one opens as it is,
        ' and a period that does not exist is refused.
        <Fact>
        Public Sub TramoSiltraNuevoDeSuPeriodoYExistente()
            Using bd = PantallasNominas.NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                Assert.False(bd.MENUS.Any(Function(m) m.APLICACION = "uctramosiltra"))
                Dim p As New PERIODOSSILTRA With {.FECHAINICIO = #5/1/2099#, .FECHAFIN = #5/31/2099#, .DIAS = 31D}
                Dim existente As New TRAMOSSILTRA With {.IMPORTE = 100D}
                p.TRAMOSSILTRA.Add(existente)
                bd.PERIODOSSILTRA.AddObject(p)
                bd.SaveChanges()

                Dim nuevo = ReglasTramoSiltra.ObtieneTramo(bd, p.IDPERIODOSILTRA, Nothing)
                nuevo.IMPORTE = 200D
                Dim errores As Hashtable = Nothing
                Assert.False(Guarda(bd, nuevo, "TRAMOSSILTRA", errores))
                Dim id = p.IDPERIODOSILTRA
                Assert.Equal({100D, 200D}, bd.TRAMOSSILTRA.Where(Function(t) t.IDPERIODOSILTRA = id).OrderBy(Function(t) t.IDTRAMOSILTRA).Select(Function(t) t.IMPORTE.Value).ToList)
                Assert.Same(existente, ReglasTramoSiltra.ObtieneTramo(bd, id, CObj(existente.IDTRAMOSILTRA)))
                Assert.Throws(Of InvalidOperationException)(Sub() ReglasTramoSiltra.ObtieneTramo(bd, id + 1000, Nothing))
                tx.Rollback()
            End Using
        End Sub

        ' The seeded administrator has a name of its own, so it goes through the permission rules like any account: its
        ' group gives it every right, and an authorisation of its own (consult only) stops it saving a bank.
        <Fact>
        Public Sub ElAdministradorSembradoTieneLosPermisosDeSuGrupoYLosSuyosPropios()
            Using bd = PantallasNominas.NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                Dim admin = Inicio.ObtieneUsuario(bd, "ADMINISTRADOR")
                Assert.Equal(1, admin.IDUSUARIO)
                Dim barraBancos = Function() ReglasBarra.ParaCabLin(EstadosCablin.Navegando, Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", admin.IDUSUARIO), False, "Bancos")
                Assert.True(barraBancos().Guardar And barraBancos().Nuevo)

                bd.AUTORIZACIONESUSUARIOS.AddObject(New AUTORIZACIONESUSUARIOS With {.IDUSUARIO = admin.IDUSUARIO, .PERMITIRCONSULTAS = True,
                    .IDPERMISO = bd.PERMISOS.First(Function(x) x.CODIGOPERMISO = "AP.ADMINISTRATIVOS").IDPERMISO})
                bd.SaveChanges()
                Assert.False(barraBancos().Guardar Or barraBancos().Nuevo Or barraBancos().Eliminar)
                Assert.True(Comun.ObtienePermisos(bd, "AP.NOMINA", admin.IDUSUARIO).Modificar)
                tx.Rollback()
            End Using
        End Sub

    End Class

End Namespace
