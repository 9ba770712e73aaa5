Imports System.Data.Entity.Core
Imports System.Linq
Imports Xunit

Public Class ModeloTests

    ''' <summary>
    ''' Every test opens new contexts on the "BD." appSettings database, with log level Normal and
    ''' an empty application and IP. Reads in a later Using block therefore come from the database,
    ''' not from the first context's cache.
    ''' </summary>
    Private Shared Function Conexion() As parlamentoEntities
        Return Utilidades.NuevaConexion(Utilidades.ObtieneCBD(), NivelLogs.Normal, "", "")
    End Function

    Private Shared Function NuevaPersona(bd As parlamentoEntities, nombre As String) As PERSONAS
        ' All test persons share the surname PRUEBA and the same NIF; only NOMBRE differs between
        ' them.
        Dim p As New PERSONAS With {.NOMBRE = nombre, .APELLIDOS = "PRUEBA", .NIF = "00000000T"}
        ' The person is only added to the context, so the caller's SaveChanges inserts it together
        ' with whatever refers to it.
        bd.PERSONAS.AddObject(p)
        Return p
    End Function

    <Fact>
    Public Sub CabeceraDeNominaConLineasYPeriodosSiltraSeLeeDeNuevoPorSusNavegaciones()
        Dim id As Integer
        Using bd = Conexion()
            Dim nomina As New NOMINAS With {.AÑO = 2026, .MES = 11, .DESCRIPCION = "NOVIEMBRE"}
            ' The payroll, person, lines and SILTRA period are reached only through navigation
            ' properties. Adding cab at the AddObject call adds the whole graph, so one
            ' SaveChanges inserts every row.
            Dim cab As New NOMINATRABAJADORCABECERA With {.NOMINAS = nomina, .PERSONAS = NuevaPersona(bd, "ANA")}
            cab.NOMINATRABAJADORLINEA.Add(New NOMINATRABAJADORLINEA With {.IMPORTE = 1200.5D, .DESCRIPCIONCONCEPTO = "SUELDO"})
            cab.NOMINATRABAJADORLINEA.Add(New NOMINATRABAJADORLINEA With {.IMPORTE = 100D, .DESCRIPCIONCONCEPTO = "TRIENIOS"})
            Dim periodo As New PERIODOSSILTRA With {.FECHAINICIO = #11/1/2026#, .FECHAFIN = #11/30/2026#}
            periodo.TRAMOSSILTRA.Add(New TRAMOSSILTRA With {.IMPORTE = 1300.5D})
            cab.PERIODOSSILTRA.Add(periodo)
            bd.NOMINATRABAJADORCABECERA.AddObject(cab)
            bd.SaveChanges()
            ' The key is read after SaveChanges so the second context can look up the same header.
            id = cab.IDNOMINATRABAJADOR
        End Using
        Using bd = Conexion()
            Dim cab = bd.NOMINATRABAJADORCABECERA.First(Function(x) x.IDNOMINATRABAJADOR = id)
            ' APELLIDOSNOMBRE is expected as surname, comma and space, then name: "PRUEBA" and
            ' "ANA" give "PRUEBA, ANA".
            Assert.Equal("PRUEBA, ANA", cab.PERSONAS.APELLIDOSNOMBRE)
            Assert.Equal(11, cab.NOMINAS.MES.Value)
            ' 1200.5 + 100 = 1300.5, which equals the single SILTRA tranche checked below.
            Assert.Equal(1300.5D, cab.NOMINATRABAJADORLINEA.Sum(Function(l) l.IMPORTE.Value))
            Assert.Equal(#11/30/2026#, cab.PERIODOSSILTRA.Single().FECHAFIN.Value)
            Assert.Equal(1300.5D, cab.PERIODOSSILTRA.Single().TRAMOSSILTRA.Single().IMPORTE.Value)
        End Using
    End Sub

    <Fact>
    Public Sub SituacionIrpfAnteriorVuelveALaRetencionDelCalculoPrevio()
        Dim id As Integer
        Using bd = Conexion()
            Dim p = NuevaPersona(bd, "LUIS")
            ' The current situation (15 calculated, 16 applied) matches the newer June entry; the
            ' January entry holds 12 and 12.5.
            p.SITUACIONACTUALIRPF = New SITUACIONACTUALIRPF With {.TIPODERETENCIONCALCULADO = 15D, .TIPODERETENCIONAAPLICAR = 16D}
            p.HISTORICOIRPF.Add(New HISTORICOIRPF With {.FECHACALCULO = #1/10/2026#, .TIPODERETENCIONCALCULADO = 12D, .TIPODERETENCIONAAPLICAR = 12.5D})
            p.HISTORICOIRPF.Add(New HISTORICOIRPF With {.FECHACALCULO = #6/10/2026#, .TIPODERETENCIONCALCULADO = 15D, .TIPODERETENCIONAAPLICAR = 16D})
            bd.SaveChanges()
            id = p.IDPERSONA
        End Using
        Using bd = Conexion()
            Dim p = bd.PERSONAS.First(Function(x) x.IDPERSONA = id)
            ' The test expects the call to restore the applied rate of the earlier entry and drop
            ' the latest history row.
            p.EstableceSituacionIRPFAnterior(bd)
            bd.SaveChanges()
        End Using
        Using bd = Conexion()
            Dim p = bd.PERSONAS.First(Function(x) x.IDPERSONA = id)
            Assert.Equal(12.5D, p.SITUACIONACTUALIRPF.TIPODERETENCIONAAPLICAR.Value)
            Assert.Equal(#1/10/2026#, p.HISTORICOIRPF.Single().FECHACALCULO.Value)
            ' With only one history entry left there is no earlier one to go back to, and a second
            ' call is expected to throw.
            Assert.Throws(Of InvalidOperationException)(Sub() p.EstableceSituacionIRPFAnterior(bd))
        End Using
    End Sub

    <Fact>
    Public Sub PermisosDelAdministradorYDeUnGrupo()
        Using bd = Conexion()
            Dim permiso = bd.PERMISOS.First(Function(x) x.CODIGOPERMISO = "AP.NOMINA")
            ' "consulta" belongs to group 2, which the rule below grants only consulting and
            ' printing on AP.NOMINA.
            Dim usuario As New USUARIOS With {.USUARIO = "consulta", .IDGRUPO = 2}
            ' the account the rule names (the seed's administrator has a name of its own), in a group without those rights
            Dim jefe As New USUARIOS With {.USUARIO = "Ramiro", .IDGRUPO = 2}
            bd.USUARIOS.AddObject(usuario) : bd.USUARIOS.AddObject(jefe)
            bd.AUTORIZACIONESGRUPOS.AddObject(New AUTORIZACIONESGRUPOS With {.IDGRUPO = 2, .PERMISOS = permiso, .PERMITIRCONSULTAS = True, .PERMITIRIMPRESIONES = True})
            ' SaveChanges comes first because ObtienePermisos is given the generated IDUSUARIO
            ' keys and reads the group rows.
            bd.SaveChanges()
            Dim administrador = ModuloGeneracionInformacion.ObtienePermisos(bd, "AP.NOMINA", jefe.IDUSUARIO)
            ' Group 2 does not grant Modificar, Eliminar or Otros, so these must come from the
            ' account itself.
            Assert.True(administrador.Modificar AndAlso administrador.Eliminar AndAlso administrador.Otros)
            Dim grupo = ModuloGeneracionInformacion.ObtienePermisos(bd, "AP.NOMINA", usuario.IDUSUARIO)
            ' Exportar is expected true although the group row sets only consulting and printing.
            Assert.True(grupo.Consultar AndAlso grupo.Exportar)
            Assert.False(grupo.Modificar OrElse grupo.Nuevos)
            ' AP.PERSONAL has no row for group 2, so no right is expected.
            Assert.False(ModuloGeneracionInformacion.ObtienePermisos(bd, "AP.PERSONAL", usuario.IDUSUARIO).Consultar)
        End Using
    End Sub

    <Fact>
    Public Sub ConContraseñaErroneaLaConexionFallaConElErrorDelProveedor()
        Dim datos = Utilidades.ObtieneCBD()
        datos.Contraseña = "incorrecta"
        ' NuevaConexion does not open the connection, so the wrong password only fails at the
        ' first query, inside Assert.Throws.
        Using bd = Utilidades.NuevaConexion(datos)
            Dim ex = Assert.Throws(Of EntityException)(Sub() bd.USUARIOS.Count())
            ' The provider's MySqlException arrives wrapped as the InnerException of an
            ' EntityException.
            Assert.IsType(Of MySql.Data.MySqlClient.MySqlException)(ex.InnerException)
            Assert.Contains("Access denied", ex.InnerException.Message)
        End Using
    End Sub

End Class
