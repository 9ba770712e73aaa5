/*
 * Checks how LecturaPermisos.Obtiene combines a user's own authorization row with its group's row,
 * against a MySQL database. A minimal EF model maps the four tables to temporary tables that the
 * constructor creates and fills on one open connection. xUnit builds a new instance per test, so
 * every test starts from the same small data set: users 1 and 2 in group 10, user 3 in group 20,
 * one permission, a user row for user 1 and a group row for group 10.
 */
using System;
using System.Data.Entity;
using System.Data.Entity.Core.Objects;
using System.Data.Entity.Infrastructure;
using MySql.Data.MySqlClient;
using Xunit;

namespace zendaVex.Tests
{
    public class USUARIOS { public int IDUSUARIO { get; set; } public int? IDGRUPO { get; set; } }
    public class PERMISOS { public int IDPERMISO { get; set; } public string CODIGOPERMISO { get; set; } }
    public class AUTORIZACIONESUSUARIOS
    {
        public int ID { get; set; } public int? IDUSUARIO { get; set; } public int IDPERMISO { get; set; } public virtual PERMISOS PERMISOS { get; set; }
        public string PERMITIRCONSULTAS { get; set; } public string PERMITIRNUEVOS { get; set; } public string PERMITIRMODIFICACIONES { get; set; }
        public string PERMITIRELIMINACIONES { get; set; } public string PERMITIRIMPRESIONES { get; set; } public string OTROSPERMISOS { get; set; }
    }
    public class AUTORIZACIONESGRUPOS
    {
        public int ID { get; set; } public int? IDGRUPO { get; set; } public int IDPERMISO { get; set; } public virtual PERMISOS PERMISOS { get; set; }
        public string PERMITIRCONSULTAS { get; set; } public string PERMITIRNUEVOS { get; set; } public string PERMITIRMODIFICACIONES { get; set; }
        public string PERMITIRELIMINACIONES { get; set; } public string PERMITIRIMPRESIONES { get; set; } public string OTROSPERMISOS { get; set; }
    }

    [DbConfigurationType(typeof(MySql.Data.Entity.MySqlEFConfiguration))]
    public class ContextoPermisos : DbContext
    {
        /// <summary>
        /// A null initializer stops EF from creating or checking the schema; the tables are made by
        /// the test itself.
        /// </summary>
        static ContextoPermisos() { Database.SetInitializer<ContextoPermisos>(null); }
        /// <summary>
        /// true makes the context own the connection, so disposing it closes the session and MySQL
        /// drops the temporary tables.
        /// </summary>
        public ContextoPermisos(MySqlConnection c) : base(c, true) { }
        protected override void OnModelCreating(DbModelBuilder mb)
        {
            mb.Entity<USUARIOS>().ToTable("zv_usu").HasKey(x => x.IDUSUARIO);
            mb.Entity<PERMISOS>().ToTable("zv_per").HasKey(x => x.IDPERMISO);
            // Each authorization row requires its permission through IDPERMISO, so the PERMISOS
            // navigation and its CODIGOPERMISO are reachable from every row.
            mb.Entity<AUTORIZACIONESUSUARIOS>().ToTable("zv_autu").HasRequired(x => x.PERMISOS).WithMany().HasForeignKey(x => x.IDPERMISO);
            mb.Entity<AUTORIZACIONESGRUPOS>().ToTable("zv_autg").HasRequired(x => x.PERMISOS).WithMany().HasForeignKey(x => x.IDPERMISO);
        }
    }

    public class LecturaPermisosTests : IDisposable
    {
        private readonly ContextoPermisos db;
        private readonly ObjectContext oc;

        public LecturaPermisosTests()
        {
            // PARLAMENTO_TEST_CS overrides the connection; otherwise a local default is used, with
            // pooling off.
            db = new ContextoPermisos(new MySqlConnection(Environment.GetEnvironmentVariable("PARLAMENTO_TEST_CS") ?? "server=127.0.0.1;port=3306;database=parlamento;uid=parlamento;pwd=parlamento;pooling=false"));
            oc = ((IObjectContextAdapter)db).ObjectContext;
            // Opened explicitly and kept open: MySQL temporary tables exist only in the session
            // that created them, so the context's queries must run on this same connection.
            oc.Connection.Open();
            // Flag columns shared by both authorization tables, in the order the INSERTs below
            // supply values; flags are stored as '1' or '0' text.
            const string f = "PERMITIRCONSULTAS VARCHAR(5), PERMITIRNUEVOS VARCHAR(5), PERMITIRMODIFICACIONES VARCHAR(5), PERMITIRELIMINACIONES VARCHAR(5), PERMITIRIMPRESIONES VARCHAR(5), OTROSPERMISOS VARCHAR(5)";
            oc.ExecuteStoreCommand("CREATE TEMPORARY TABLE zv_usu (IDUSUARIO INT PRIMARY KEY, IDGRUPO INT)");
            oc.ExecuteStoreCommand("CREATE TEMPORARY TABLE zv_per (IDPERMISO INT PRIMARY KEY, CODIGOPERMISO VARCHAR(40))");
            oc.ExecuteStoreCommand("CREATE TEMPORARY TABLE zv_autu (ID INT PRIMARY KEY, IDUSUARIO INT, IDPERMISO INT, " + f + ")");
            oc.ExecuteStoreCommand("CREATE TEMPORARY TABLE zv_autg (ID INT PRIMARY KEY, IDGRUPO INT, IDPERMISO INT, " + f + ")");
            oc.ExecuteStoreCommand("INSERT INTO zv_usu VALUES (1, 10), (2, 10), (3, 20)");
            oc.ExecuteStoreCommand("INSERT INTO zv_per VALUES (5, 'AP.ADMINISTRATIVOS')");
            // User 1 has its own row allowing only queries, while group 10 allows queries, new,
            // modify, delete and print; OTROSPERMISOS is '0' in both.
            oc.ExecuteStoreCommand("INSERT INTO zv_autu VALUES (1, 1, 5, '1', '0', '0', '0', '0', '0')");
            oc.ExecuteStoreCommand("INSERT INTO zv_autg VALUES (1, 10, 5, '1', '1', '1', '1', '1', '0')");
        }

        /// <summary>
        /// Disposing the context also closes the owned connection, so the next test's instance
        /// starts with no temporary tables.
        /// </summary>
        public void Dispose() { db.Dispose(); }

        [Fact]
        public void ElUsuarioPrevaleceSobreSuGrupo()
        {
            var p = LecturaPermisos.Obtiene(oc, "AP.ADMINISTRATIVOS", 1);
            Assert.True(p.Consultar);
            // Although group 10 allows everything but Otros, user 1's own row wins entirely, not
            // flag by flag.
            Assert.False(p.Nuevos | p.Modificar | p.Eliminar | p.Impresion);
        }

        [Fact]
        public void SinFilaPropia_LaDelGrupo_YExportarSigueAImpresion()
        {
            // User 2 has no own row, so group 10's row applies; Exportar is true though no column
            // holds it, following Impresion.
            var p = LecturaPermisos.Obtiene(oc, "AP.ADMINISTRATIVOS", 2);
            Assert.True(p.Consultar & p.Nuevos & p.Modificar & p.Eliminar & p.Impresion & p.Exportar);
            Assert.False(p.Otros);
        }

        [Fact]
        public void SinAutorizacion_NadaPermitido()
        {
            Assert.False(LecturaPermisos.Obtiene(oc, "AP.ADMINISTRATIVOS", 3).Consultar);
            // User 3's group 20 has no row, and no rows exist for AP.NOMINA, so both give no query
            // permission.
            Assert.False(LecturaPermisos.Obtiene(oc, "AP.NOMINA", 1).Consultar);
        }
    }
}
