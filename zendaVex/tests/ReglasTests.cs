/*
 * Checks how ReglasBarra turns record state, permissions and a read-only flag into toolbar buttons
 * and text, plus its access check and tab ids.
 */
using Xunit;

namespace zendaVex.Tests
{
    public class ReglasTests
    {
        private static Permisos Todos() => new Permisos { Consultar = true, Nuevos = true, Modificar = true, Eliminar = true, Impresion = true, Exportar = true };

        [Fact]
        public void NuevoRegistro_GuardaSegunNuevos_NoAñadeNiElimina()
        {
            var b = ReglasBarra.ParaCabLin(EstadosCablin.Alta, new Permisos { Consultar = true, Nuevos = true }, false, "Bancos");
            Assert.True(b.Guardar);
            Assert.False(b.Nuevo);
            Assert.False(b.Eliminar);
            // In a new-record state Guardar follows Nuevos, not Modificar.
            Assert.False(ReglasBarra.ParaCabLin(EstadosCablin.Nuevo, new Permisos { Consultar = true, Modificar = true }, false, "x").Guardar);
        }

        [Fact]
        public void RegistroExistente_SigueModificarEliminarYNuevos()
        {
            var p = new Permisos { Consultar = true, Modificar = false, Eliminar = true, Nuevos = true };
            // For an existing record Guardar follows Modificar, while Eliminar and Nuevo follow
            // their own permissions.
            var b = ReglasBarra.ParaCabLin(EstadosCablin.Mantenimiento, p, false, "Bancos");
            Assert.False(b.Guardar);
            Assert.True(b.Eliminar);
            Assert.True(b.Nuevo);
            Assert.Contains("Modificando", b.Texto);
        }

        [Fact]
        public void SoloLectura_NiGuardaNiEliminaNiAñade()
        {
            // The read-only flag turns off every editing button even with all permissions, but
            // leaves Actualizar on.
            var b = ReglasBarra.ParaCabLin(EstadosCablin.ModificandoRegistro, Todos(), true, "x");
            Assert.False(b.Guardar | b.Eliminar | b.Nuevo);
            Assert.True(b.Actualizar);
        }

        [Fact]
        public void SinConsultar_PermisoDenegado()
        {
            // Without Consultar, access is denied even when Modificar is set; Consultar by itself
            // is enough.
            var ex = Assert.Throws<TSException>(() => ReglasBarra.CompruebaAcceso(new Permisos { Modificar = true }, "Bancos"));
            Assert.Equal("PERMISO_DENEGADO", ex.Codigo);
            ReglasBarra.CompruebaAcceso(new Permisos { Consultar = true }, "Bancos");
        }

        [Fact]
        public void UnaPestañaPorRegistro()
        {
            // A known id gives table dot id; with a null id, the flag true repeats the same id on
            // each call while false yields a new one each time.
            Assert.Equal("TARJETAS.12", ReglasBarra.IdPestaña("TARJETAS", 12, true));
            Assert.Equal(ReglasBarra.IdPestaña("TARJETAS", null, true), ReglasBarra.IdPestaña("TARJETAS", null, true));
            Assert.NotEqual(ReglasBarra.IdPestaña("TARJETAS", null, false), ReglasBarra.IdPestaña("TARJETAS", null, false));
        }
    }
}
