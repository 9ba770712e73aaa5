// Stand-in for Oracle.ManagedDataAccess.Client (Oracle's managed ADO.NET client), written from its callers
// (ucDevengos, ucPerceptores, ucDeclaracionDevengos: the Sicalwin imports): new OracleConnection(cs), Open(), Dispose(),
// new OracleDataAdapter(select, connection), Fill(DataSet, table). It hands on to MySql.Data: the database
// that plays Sicalwin is a MariaDB one. The connection string is Oracle's form, its Data Source in the
// easy-connect form host[:port]/database (e.g. "Data Source=127.0.0.1:3306/sicalwin;User Id=u;Password=p").
using System;
using System.Data;
using System.Data.Common;
using MySql.Data.MySqlClient;

namespace Oracle.ManagedDataAccess.Client
{
    public sealed class OracleConnection : IDisposable
    {
        internal readonly MySqlConnection Conexion;

        public OracleConnection(string connectionString)
        {
            Conexion = new MySqlConnection(CadenaMySql(connectionString));
        }

        public void Open() => Conexion.Open();

        public void Dispose() => Conexion.Dispose();

        static string CadenaMySql(string cadenaOracle)
        {
            var origen = new DbConnectionStringBuilder { ConnectionString = cadenaOracle };
            var destino = new MySqlConnectionStringBuilder();
            foreach (string clave in origen.Keys)
            {
                var valor = origen[clave].ToString();
                if (clave.Replace(" ", "").ToLowerInvariant() != "datasource") { destino[clave] = valor; continue; }
                // host[:port][/database]
                var partes = valor.TrimStart('/').Split('/');
                var servidor = partes[0].Split(':');
                destino.Server = servidor[0];
                if (servidor.Length > 1) destino.Port = uint.Parse(servidor[1]);
                if (partes.Length > 1) destino.Database = partes[1];
            }
            return destino.ConnectionString;
        }
    }

    public sealed class OracleDataAdapter
    {
        readonly MySqlDataAdapter adaptador;

        public OracleDataAdapter(string selectCommandText, OracleConnection selectConnection)
        {
            adaptador = new MySqlDataAdapter(selectCommandText, selectConnection.Conexion);
        }

        public int Fill(DataSet dataSet, string srcTable) => adaptador.Fill(dataSet, srcTable);
    }
}
