/*
 * Checks ProcesoEdicion's save and delete and Metadatos.LongitudMaxima against a live MySQL
 * server, using a one-table Entity Framework model backed by a temporary table that each fixture
 * creates. The before and after hooks log the row count into orden, so the assertions show whether
 * each hook ran and whether it saw the table before or after the change.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.Entity;
using System.Data.Entity.Core.Objects;
using System.Data.Entity.Infrastructure;
using System.Linq;
using MySql.Data.MySqlClient;
using Xunit;

namespace zendaVex.Tests
{
    public class Prueba
    {
        public int ID { get; set; }
        public string NOMBRE { get; set; }
    }

    [DbConfigurationType(typeof(MySql.Data.Entity.MySqlEFConfiguration))]
    public class ContextoPruebas : DbContext
    {
        /// <summary>
        /// A null initializer keeps Entity Framework from creating or checking the schema, which
        /// exists only as the temporary table.
        /// </summary>
        static ContextoPruebas() { Database.SetInitializer<ContextoPruebas>(null); }
        /// <summary>
        /// True makes the context own the connection, so disposing it closes the session and MySQL
        /// drops the temporary table.
        /// </summary>
        public ContextoPruebas(MySqlConnection c) : base(c, true) { }
        public DbSet<Prueba> PRUEBAS { get; set; }
        protected override void OnModelCreating(DbModelBuilder mb)
        {
            mb.Entity<Prueba>().ToTable("zv_pruebas").HasKey(x => x.ID).Property(x => x.NOMBRE).HasMaxLength(20).IsRequired();
        }
    }

    /// <summary>Save and delete order against MariaDB (a temporary table on the context's own connection).</summary>
    public class ProcesoEdicionTests : IDisposable
    {
        private readonly ContextoPruebas db;
        private readonly ObjectContext oc;
        private readonly List<string> orden = new List<string>();

        public ProcesoEdicionTests()
        {
            var cs = Environment.GetEnvironmentVariable("PARLAMENTO_TEST_CS") ?? "server=127.0.0.1;port=3306;database=parlamento;uid=parlamento;pwd=parlamento;pooling=false";
            db = new ContextoPruebas(new MySqlConnection(cs));
            oc = ((IObjectContextAdapter)db).ObjectContext;
            // Kept open so every command shares one session, since a MySQL temporary table is
            // visible only to the connection that created it.
            oc.Connection.Open();
            oc.ExecuteStoreCommand("CREATE TEMPORARY TABLE zv_pruebas (ID INT AUTO_INCREMENT PRIMARY KEY, NOMBRE VARCHAR(20) NOT NULL)");
        }

        public void Dispose() { db.Dispose(); }

        /// <summary>
        /// COUNT(*) comes back from MySQL as a 64-bit value, hence the long query narrowed to int.
        /// </summary>
        private int Filas() => oc.ExecuteStoreQuery<long>("SELECT COUNT(*) FROM zv_pruebas").First() is long n ? (int)n : 0;

        /// <summary>
        /// Logs antes with the row count, then sets the cancel flag and, if error is given, a
        /// message under key campo.
        /// </summary>
        private AntesOperacion Antes(bool cancelar = false, string error = null) => (ref bool c, ref Hashtable m) =>
        {
            orden.Add("antes:" + Filas());
            c = cancelar;
            if (error != null) m["campo"] = error;
        };

        private Action Despues() => () => orden.Add("despues:" + Filas());

        [Fact]
        public void Guardar_NuevoRegistro_AntesGuardaDespues()
        {
            var p = new Prueba { NOMBRE = "uno" };
            Hashtable m;
            Assert.False(ProcesoEdicion.Guardar(oc, p, "PRUEBAS", Antes(), Despues(), out m));
            Assert.Equal(new[] { "antes:0", "despues:1" }, orden);
            Assert.True(p.ID > 0);
            Assert.Equal(p.ID, ProcesoEdicion.ValorPropiedad(p, "id"));
        }

        [Fact]
        public void Guardar_CanceladoOConErrores_NoGuardaNiAvisaDespues()
        {
            Hashtable m;
            // A cancel or any message from the before hook both make Guardar return true without
            // inserting or calling the after hook.
            Assert.True(ProcesoEdicion.Guardar(oc, new Prueba { NOMBRE = "a" }, "PRUEBAS", Antes(cancelar: true), Despues(), out m));
            Assert.True(ProcesoEdicion.Guardar(oc, new Prueba { NOMBRE = "b" }, "PRUEBAS", Antes(error: "mal"), Despues(), out m));
            Assert.Equal("mal", m["campo"]);
            Assert.Equal(new[] { "antes:0", "antes:0" }, orden);
            Assert.Equal(0, Filas());
        }

        [Fact]
        public void Guardar_FallaDeLaBase_DevuelveElMensaje()
        {
            Hashtable m;
            // NOMBRE null breaks the NOT NULL column; the failure comes back under key Guardar,
            // and with no before hook orden stays empty.
            Assert.True(ProcesoEdicion.Guardar(oc, new Prueba { NOMBRE = null }, "PRUEBAS", null, Despues(), out m));
            Assert.NotNull(m["Guardar"]);
            Assert.Empty(orden);
        }

        [Fact]
        public void Eliminar_AntesBorraDespues_YCancelarLoConserva()
        {
            var p = new Prueba { NOMBRE = "dos" };
            Hashtable m;
            ProcesoEdicion.Guardar(oc, p, "PRUEBAS", null, null, out m);
            Assert.True(ProcesoEdicion.Eliminar(oc, p, Antes(cancelar: true), Despues(), out m));
            Assert.False(ProcesoEdicion.Eliminar(oc, p, Antes(), Despues(), out m));
            Assert.Equal(new[] { "antes:1", "antes:1", "despues:0" }, orden);
        }

        [Fact]
        public void LongitudMaxima_DelModelo()
        {
            Assert.Equal(20, Metadatos.LongitudMaxima(oc, "PRUEBAS", "nombre"));
            Assert.Equal(0, Metadatos.LongitudMaxima(oc, "PRUEBAS", "NOEXISTE"));
        }
    }
}
