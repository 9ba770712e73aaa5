Imports bdParlamento
Imports MySql.Data.MySqlClient
Imports Xunit

Namespace Diputados

    ''' <summary>Sicalwin import, review marks, deputies of a session.</summary>
    Public Class DiputadosTests

        ' The MariaDB database that plays Sicalwin: the view named in CONF.SICALWIN-NV over a table the tests fill.
        ' (sql_notes off: MySql.Data 6.9.12 throws a NullReferenceException on a statement that leaves a note here.)
        Private Const ScriptSicalwin As String =
            "SET SESSION sql_notes = 0;
             CREATE DATABASE IF NOT EXISTS sicalwin CHARACTER SET utf8mb4;
             CREATE TABLE IF NOT EXISTS sicalwin.DEVENGOS190 (DNI varchar(20), NOMBRE varchar(200), CLAVE varchar(2),
               SUBCLAVE varchar(2), CONCEPTO varchar(200), EJERCICIO int, MES int, FECHA date, EJERCICIO_DEVENGO int,
               BASE decimal(14,2), CUOTA decimal(14,2), GASTOS decimal(14,2), TIPO_RETENCION decimal(5,2));
             CREATE OR REPLACE VIEW sicalwin.V_DEVENGOS190 AS SELECT * FROM sicalwin.DEVENGOS190;
             DELETE FROM sicalwin.DEVENGOS190;"

        ''' <summary>
        ''' A plain context with no transaction: these tests commit their data, so every payee and
        ''' session gets a fresh Nif() so that runs don't collide.
        ''' </summary>
        Private Shared Function Conexion() As parlamentoEntities
            Return Utilidades.NuevaConexion(Utilidades.ObtieneCBD(), NivelLogs.Normal)
        End Function

        ''' <summary>Empties the Sicalwin view and fills it with rows (DNI, NOMBRE, CLAVE, SUBCLAVE, FECHA, BASE, CUOTA).</summary>
        Friend Shared Sub Sicalwin(ParamArray filas As Object()())
            ' Reuses the application's server settings for a raw MySQL connection with no database
            ' selected, which is why every statement names sicalwin explicitly.
            Dim b = Utilidades.ObtieneCBD()
            Using cn As New MySqlConnection($"Server={b.Servidor};Port={b.Puerto};Uid={b.Usuario};Pwd={b.Contraseña}")
                cn.Open()
                ' Splits the script at each ';' and drops the blank piece after the last one; a
                ' ';' inside a statement would cut it in two.
                For Each sentencia In ScriptSicalwin.Split(";"c).Where(Function(x) x.Trim <> "")
                    ' Every statement runs on the same connection, so the session setting from the
                    ' first one still holds for the rest.
                    Call New MySqlCommand(sentencia, cn).ExecuteNonQuery()
                Next
                ' Each row fills only seven columns, f(0) to f(6) in the order DNI, NOMBRE, CLAVE,
                ' SUBCLAVE, FECHA, BASE, CUOTA; concept, years, month, expenses and withholding
                ' rate are fixed in the INSERT.
                For Each f In filas
                    Dim c As New MySqlCommand("INSERT INTO sicalwin.DEVENGOS190 VALUES (@d, @n, @c, @s, 'DIETAS', 2026, 3, @f, 2026, @b, @q, 0, 15)", cn)
                    c.Parameters.AddWithValue("@d", f(0)) : c.Parameters.AddWithValue("@n", f(1))
                    c.Parameters.AddWithValue("@c", f(2)) : c.Parameters.AddWithValue("@s", f(3))
                    c.Parameters.AddWithValue("@f", f(4)) : c.Parameters.AddWithValue("@b", f(5)) : c.Parameters.AddWithValue("@q", f(6))
                    c.ExecuteNonQuery()
                Next
            End Using
            ' Makes sure the application database has the SUBCLAVDEV.01 enumeration that rows with
            ' subkey "01" map to, adding it only once; First throws if the SUBCLAVDEV group is
            ' missing.
            Using bd = Conexion()
                If Not bd.ENUMERACIONES.Any(Function(x) x.CODIGO = "SUBCLAVDEV.01") Then
                    Dim g = bd.GRUPOSENUMERACIONES.First(Function(x) x.GRUPO = "SUBCLAVDEV").IDGRUPOENUMERACION
                    bd.ENUMERACIONES.AddObject(New ENUMERACIONES With {.CODIGO = "SUBCLAVDEV.01", .DESCRIPCION = "01", .IDGRUPOENUMERACION = g, .ACTIVO = True})
                    bd.SaveChanges()
                End If
            End Using
        End Sub

        ''' <summary>
        ''' "T" plus the first 8 hex digits of a new GUID in upper case, 9 characters, different on
        ''' each call, so committed payees from earlier runs don't match.
        ''' </summary>
        Friend Shared Function Nif() As String
            Return "T" & Guid.NewGuid().ToString("N").Substring(0, 8).ToUpper()
        End Function

        <Fact>
        Public Sub ImportarSicalwinCreaPerceptoresYDevengosUnaSolaVez()
            Dim a = Nif(), b = Nif()
            ' the same allowance in two months is two accruals; a repeated row is one
            Sicalwin({a, "PÉREZ, ANA", "L", "01", #3/10/2026#, 1000.5D, 150.08D},
                     {a, "PÉREZ, ANA", "L", "01", #2/10/2026#, 1000.5D, 150.08D},
                     {a, "PÉREZ, ANA", "L", "01", #2/10/2026#, 1000.5D, 150.08D},
                     {b, "GIL, LUIS", "L", "01", #3/10/2026#, 1000.5D, 150.08D})
            ' nP and nD receive the number of payees and accruals added; they are read after the
            ' call, so they must be passed ByRef.
            Dim nP, nD As Integer
            Using bd = Conexion()
                GestionDevengos.ImportaSicalwinDevengos(bd, nP, nD)
            End Using
            ' Four rows give two payees, a and b, and three accruals: a in March, a in February,
            ' and b in March; a's repeated February row adds nothing.
            Assert.Equal({2, 3}, {nP, nD})
            Using bd = Conexion()
                Dim p = bd.PERCEPTORES.Single(Function(x) x.NIFPERCEPTOR = a)
                Assert.Equal("PÉREZ, ANA", p.APELLIDOSNOMBREDENOMINACION)
                Dim d = p.DEVENGOS.OrderBy(Function(x) x.FECHA).ToList
                Assert.Equal({#2/10/2026#, #3/10/2026#}, d.Select(Function(x) x.FECHA))
                ' The key and subkey map to enumerations coded CLAVDEV. and SUBCLAVDEV. plus the
                ' raw value, and the accrual is tagged SICALWIN as its origin.
                Assert.Equal("CLAVDEV.L SUBCLAVDEV.01 SICALWIN", d(0).CLAVE.CODIGO & " " & d(0).SUBCLAVE.CODIGO & " " & d(0).ORIGENDATO)
                ' Accruals from this import get today as their review date, unlike those from
                ' ImportaSicalwinPerceptores.
                Assert.Equal(Today, d(1).FECHAFISCALIZACION.Value)
                ' a second import, on the same context too, adds nothing
                nP = 0 : nD = 0
                GestionDevengos.ImportaSicalwinDevengos(bd, nP, nD)
                GestionDevengos.ImportaSicalwinDevengos(bd, nP, nD)
                Assert.Equal({0, 0}, {nP, nD})
            End Using
        End Sub

        <Fact>
        Public Sub ImportarDesdePerceptoresUsaElPerceptorExistenteYNoMarcaFiscalizacion()
            Dim a = Nif()
            Using bd = Conexion()
                ' The payee exists beforehand under a different name from the one in the Sicalwin
                ' row.
                bd.PERCEPTORES.AddObject(New PERCEPTORES With {.NIFPERCEPTOR = a, .APELLIDOSNOMBREDENOMINACION = "YA EXISTE"})
                bd.SaveChanges()
            End Using
            Sicalwin({a, "OTRO NOMBRE", "L", "01", #4/1/2026#, 300D, 45D})
            Dim nP, nD As Integer
            Using bd = Conexion()
                ' The existing payee is reused, 0 new, and only its accrual is added, 1.
                GestionDevengos.ImportaSicalwinPerceptores(bd, nP, nD)
                Assert.Equal({0, 1}, {nP, nD})
                ' A second run on the same context with the counters left at {0, 1} still reads
                ' {0, 1}, so the earlier accrual is not added again.
                GestionDevengos.ImportaSicalwinPerceptores(bd, nP, nD)
                Assert.Equal({0, 1}, {nP, nD})
            End Using
            Using bd = Conexion()
                Dim p = bd.PERCEPTORES.Single(Function(x) x.NIFPERCEPTOR = a)
                ' The payee keeps its stored name rather than the one from the Sicalwin row, and
                ' the accrual has no review date.
                Assert.Equal("YA EXISTE", p.APELLIDOSNOMBREDENOMINACION)
                Assert.Null(p.DEVENGOS.Single().FECHAFISCALIZACION)
            End Using
        End Sub

        <Fact>
        Public Sub UnaClaveSinEnumeracionDetieneLaImportacionSinGuardarNada()
            Dim a = Nif(), b = Nif()
            ' the key of the later row is unknown: the import stops before it adds any payee, the earlier row's too
            Sicalwin({a, "CON CLAVE", "L", "01", #5/1/2026#, 10D, 1D},
                     {b, "SIN CLAVE", "Z", "01", #5/1/2026#, 10D, 1D})
            Using bd = Conexion()
                ' Both imports throw InvalidOperationException; the literal zeros stand in for the
                ' ByRef counters, which nothing reads afterwards.
                Assert.Throws(Of InvalidOperationException)(Sub() GestionDevengos.ImportaSicalwinDevengos(bd, 0, 0))
                Assert.Throws(Of InvalidOperationException)(Sub() GestionDevengos.ImportaSicalwinPerceptores(bd, 0, 0))
            End Using
            Using bd = Conexion()
                ' Neither payee exists afterwards, not even a, whose row comes before the one with
                ' the bad key.
                Assert.False(bd.PERCEPTORES.Any(Function(x) x.NIFPERCEPTOR = a OrElse x.NIFPERCEPTOR = b))
            End Using
        End Sub

        <Fact>
        Public Sub MarcarYDesmarcarDevengosComoFiscalizados()
            Dim p As New PERCEPTORES With {.NIFPERCEPTOR = Nif()}
            Dim d1 As New DEVENGOS With {.FECHA = #6/1/2026#}, d2 As New DEVENGOS With {.FECHA = #6/2/2026#}
            Using bd = Conexion()
                ' Both accruals are inserted with their payee in a single SaveChanges.
                p.DEVENGOS.Add(d1) : p.DEVENGOS.Add(d2)
                bd.PERCEPTORES.AddObject(p)
                bd.SaveChanges()
            End Using
            Using bd = Conexion()
                ' A fresh context, ordered by date, so l(0) is the earlier accrual.
                Dim l = bd.DEVENGOS.Where(Function(x) x.IDPERCEPTOR = p.IDPERCEPTOR).OrderBy(Function(x) x.FECHA).ToList
                ' With 2, only the accrual passed in gets today as its review date; the next
                ' context sees it without any SaveChanges here, so MarcaFiscalizacion saves on its
                ' own.
                GestionDevengos.MarcaFiscalizacion(bd, {l(0)}.ToList, 2)
            End Using
            Using bd = Conexion()
                Dim l = bd.DEVENGOS.Where(Function(x) x.IDPERCEPTOR = p.IDPERCEPTOR).OrderBy(Function(x) x.FECHA).ToList
                Assert.Equal(Today, l(0).FECHAFISCALIZACION.Value)
                Assert.Null(l(1).FECHAFISCALIZACION)
                ' With 3 both accruals, one marked and one not, end with no review date.
                GestionDevengos.MarcaFiscalizacion(bd, l, 3)
            End Using
            Using bd = Conexion()
                Assert.True(bd.DEVENGOS.Where(Function(x) x.IDPERCEPTOR = p.IDPERCEPTOR).All(Function(x) x.FECHAFISCALIZACION Is Nothing))
            End Using
        End Sub

        <Fact>
        Public Sub AgregarDiputadosAUnaSesion()
            ' A unique prefix for the session and the surnames, so the deputy list can be narrowed
            ' to this test's people.
            Dim s = Nif()
            Dim activo1, activo2, deBaja, otro As PERSONAS
            Dim sesion As New SESIONES With {.DESCRIPCION = "PLENO " & s, .FECHAHORAINICIO = #9/1/2026 10:00#}
            Using bd = Conexion()
                Dim altoCargo = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.ALTOCARGO").IDENUMERACION
                Dim laboral = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.LABORAL").IDENUMERACION
                activo1 = New PERSONAS With {.APELLIDOS = s & " C", .NOMBRE = "N", .IDTIPO = altoCargo}
                activo2 = New PERSONAS With {.APELLIDOS = s & " A", .NOMBRE = "N", .IDTIPO = altoCargo}
                ' A deputy whose allowances ended: attending the session puts them on the list
                ' only while that attendance lasts.
                deBaja = New PERSONAS With {.APELLIDOS = s & " B", .NOMBRE = "N", .IDTIPO = altoCargo, .FECHABAJADIETAS = #1/1/2026#}
                ' A different person type, never listed.
                otro = New PERSONAS With {.APELLIDOS = s & " D", .NOMBRE = "N", .IDTIPO = laboral}
                For Each x In {activo1, activo2, deBaja, otro}
                    bd.PERSONAS.AddObject(x)
                Next
                sesion.ASISTENCIASSESIONES.Add(New ASISTENCIASSESIONES With {.PERSONAS = deBaja})
                bd.SESIONES.AddObject(sesion)
                bd.SaveChanges()
            End Using
            ' the dialog lists active deputies and those attending, by name; the user ticks the two active ones
            Dim esperado = {activo2.IDPERSONA, deBaja.IDPERSONA, activo1.IDPERSONA}
            For vez = 1 To 2
                ' The list comes from a second context, so ActualizaAsistentes receives PERSONAS
                ' that bd does not track.
                Using bd = Conexion(), bdDialogo = Conexion()
                    Dim ses = bd.SESIONES.First(Function(x) x.IDSESION = sesion.IDSESION)
                    ' Ordered by name, the three filtered entries are surname suffixes A, B, C,
                    ' that is activo2, deBaja, activo1; otro is absent.
                    Dim lp = GestionSesiones.ObtieneDiputados(bdDialogo, ses.ASISTENCIASSESIONES.ToList).Where(Function(x) x.APELLIDOS.StartsWith(s)).ToList
                    Assert.Equal(esperado, lp.Select(Function(x) x.IDPERSONA))
                    ' Only the two without FECHABAJADIETAS are ticked, so deBaja's attendance is
                    ' removed; the caller saves.
                    GestionSesiones.ActualizaAsistentes(bd, ses, lp.Where(Function(x) Not x.FECHABAJADIETAS.HasValue).ToList)
                    bd.SaveChanges()
                End Using
                Using bd = Conexion()
                    ' IDPERSONA is nullable, hence .Value; the sets are compared in sorted order,
                    ' independent of row order.
                    Dim ids = bd.ASISTENCIASSESIONES.Where(Function(x) x.IDSESION = sesion.IDSESION).Select(Function(x) x.IDPERSONA.Value).ToList
                    Assert.Equal({activo2.IDPERSONA, activo1.IDPERSONA}.OrderBy(Function(i) i), ids.OrderBy(Function(i) i))
                End Using
                ' the same ticks again: the one who left is no longer listed and nobody is added twice
                esperado = {activo2.IDPERSONA, activo1.IDPERSONA}
            Next
        End Sub

    End Class

End Namespace
