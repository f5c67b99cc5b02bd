// Stand-in for the vendor ORM's database layer (DevExpress.Xpo.DB and the data layers of
// DevExpress.Xpo): connection strings, query results, and the data layer that opens MariaDB/MySQL
// connections through MySqlConnector. Written from the project's callers only.
//
// Connection strings: GetConnectionString(server, user, password, database) gives
// "XpoProvider=MySql;Server=...;User ID=...;Password=...;Database=...;..." (the MySqlConnector
// string with the provider part in front). Only the MySql provider can be opened here; the
// MSSql/PostgreSql builders produce their strings so the code that chooses between them runs.
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using MySqlConnector;

namespace DevExpress.Xpo.DB
{
    public enum SortingDirection { Ascending, Descending }

    public enum AutoCreateOption { DatabaseAndSchema, SchemaOnly, None, SchemaAlreadyExists }

    /// <summary>Result of Session.ExecuteQuery: ResultSet(0).Rows(i).Values(j).</summary>
    public class SelectedData
    {
        public SelectedData(params SelectStatementResult[] resultSet) { ResultSet = resultSet; }
        public SelectStatementResult[] ResultSet { get; }
    }

    public class SelectStatementResult
    {
        public SelectStatementResult(SelectStatementResultRow[] rows) { Rows = rows; }
        public SelectStatementResultRow[] Rows { get; }
    }

    public class SelectStatementResultRow
    {
        public SelectStatementResultRow(object[] values) { Values = values; }
        public object[] Values { get; }
    }

    internal static class ProviderStrings
    {
        public const string Key = "XpoProvider";

        public static string Build(string provider, string body) { return Key + "=" + provider + ";" + body; }

        /// <summary>Splits "XpoProvider=X;rest" into the provider name and the rest.</summary>
        public static void Split(string connectionString, out string provider, out string rest)
        {
            provider = null; rest = connectionString ?? "";
            var parts = rest.Split(';');
            var others = new List<string>();
            foreach (var p in parts)
            {
                int eq = p.IndexOf('=');
                if (eq > 0 && p.Substring(0, eq).Trim().Equals(Key, StringComparison.OrdinalIgnoreCase)) provider = p.Substring(eq + 1).Trim();
                else if (p.Trim().Length > 0) others.Add(p);
            }
            rest = string.Join(";", others);
        }
    }

    public class MySqlConnectionProvider
    {
        public const string XpoProviderTypeString = "MySql";
        public static string GetConnectionString(string server, string userId, string password, string database)
        {
            var b = new MySqlConnectionStringBuilder { Server = server, UserID = userId, Password = password, Database = database, CharacterSet = "utf8mb4", GuidFormat = MySqlGuidFormat.Char36, AllowUserVariables = true, ConvertZeroDateTime = true };
            return ProviderStrings.Build(XpoProviderTypeString, b.ConnectionString);
        }
        public static string GetConnectionString(string server, int port, string userId, string password, string database)
        {
            var b = new MySqlConnectionStringBuilder(ProviderBody(GetConnectionString(server, userId, password, database))) { Port = (uint)port };
            return ProviderStrings.Build(XpoProviderTypeString, b.ConnectionString);
        }
        internal static string ProviderBody(string s) { string p, rest; ProviderStrings.Split(s, out p, out rest); return rest; }
    }

    public class MSSqlConnectionProvider
    {
        public const string XpoProviderTypeString = "MSSqlServer";
        public static string GetConnectionString(string server, string userId, string password, string database)
        {
            return ProviderStrings.Build(XpoProviderTypeString, "data source=" + server + ";user id=" + userId + ";password=" + password + ";initial catalog=" + database + ";Persist Security Info=true");
        }
    }

    public class PostgreSqlConnectionProvider
    {
        public const string XpoProviderTypeString = "Postgres";
        public static string GetConnectionString(string server, string userId, string password, string database)
        {
            return ProviderStrings.Build(XpoProviderTypeString, "Server=" + server + ";User ID=" + userId + ";Password=" + password + ";Database=" + database + ";Encoding=UNICODE");
        }
    }
}

namespace DevExpress.Xpo
{
    using DevExpress.Xpo.DB;

    /// <summary>Where a session's objects are stored.</summary>
    public interface IDataLayer : IDisposable
    {
        string ConnectionString { get; }
    }

    /// <summary>A data layer over MariaDB/MySQL: a new pooled MySqlConnector connection per use.</summary>
    public class SimpleDataLayer : IDataLayer
    {
        private readonly string body;
        private readonly object typeLock = new object();
        private Dictionary<Type, int> typeIds;
        private Dictionary<int, Type> typesById;

        /// <summary>
        /// The constructor takes a connection string, whereas XPO's SimpleDataLayer is built over
        /// an IDataStore such as the one from XpoDefault.GetConnectionProvider. A string with no
        /// XpoProvider part is read here as a MySqlConnector string.
        /// </summary>
        public SimpleDataLayer(string connectionString)
        {
            ConnectionString = connectionString;
            string provider;
            ProviderStrings.Split(connectionString, out provider, out body);
            // Only the MySql provider opens here, and any other named provider throws
            // NotSupportedException. XPO itself opens MSSqlServer and Postgres connection strings
            // through their own providers.
            if (provider != null && !provider.Equals(MySqlConnectionProvider.XpoProviderTypeString, StringComparison.OrdinalIgnoreCase))
                throw new NotSupportedException("Only the MySql provider (MariaDB) is available here, not " + provider);
            var b = new MySqlConnectionStringBuilder(body);
            if (!b.ContainsKey("GuidFormat") || b.GuidFormat == MySqlGuidFormat.Default) b.GuidFormat = MySqlGuidFormat.Char36;
            b.AllowUserVariables = true;
            b.ConvertZeroDateTime = true;
            body = b.ConnectionString;
        }

        public string ConnectionString { get; }
        internal string DatabaseName => new MySqlConnectionStringBuilder(body).Database;

        public DbConnection Open()
        {
            var c = new MySqlConnection(body);
            c.Open();
            return c;
        }

        /// <summary>The number the XPObjectType table gives a class (the ObjectType column's value); a class
        /// another program registered after this one read the table is found there, not added twice.</summary>
        internal int GetTypeId(Type t)
        {
            lock (typeLock)
            {
                LoadTypes();
                int id;
                if (typeIds.TryGetValue(t, out id)) return id;
                using (var c = Open())
                {
                    Schema.EnsureObjectTypeTable(c);
                    using (var cmd = c.CreateCommand())
                    {
                        cmd.CommandText = "INSERT IGNORE INTO `XPObjectType` (`TypeName`, `AssemblyName`) VALUES (@t, @a)";
                        Sql.AddParam(cmd, "@t", t.FullName); Sql.AddParam(cmd, "@a", t.Assembly.GetName().Name);
                        cmd.ExecuteNonQuery();
                        cmd.CommandText = "SELECT `OID` FROM `XPObjectType` WHERE `TypeName` = @t";
                        id = Convert.ToInt32(cmd.ExecuteScalar());
                    }
                }
                typeIds[t] = id; typesById[id] = t;
                return id;
            }
        }

        internal Type GetTypeById(int id)
        {
            lock (typeLock)
            {
                LoadTypes();
                Type t;
                if (!typesById.TryGetValue(id, out t)) { typeIds = null; LoadTypes(); typesById.TryGetValue(id, out t); }
                return t;
            }
        }

        private void LoadTypes()
        {
            if (typeIds != null) return;
            typeIds = new Dictionary<Type, int>(); typesById = new Dictionary<int, Type>();
            using (var c = Open())
            {
                Schema.EnsureObjectTypeTable(c);
                using (var cmd = c.CreateCommand())
                {
                    cmd.CommandText = "SELECT `OID`, `TypeName` FROM `XPObjectType`";
                    using (var r = cmd.ExecuteReader())
                        while (r.Read())
                        {
                            Type t = ClassMap.FindType(r.GetString(1));
                            if (t != null) { typeIds[t] = r.GetInt32(0); typesById[r.GetInt32(0)] = t; }
                        }
                }
            }
        }

        public virtual void Dispose() { }
    }

    public class ThreadSafeDataLayer : SimpleDataLayer
    {
        /// <summary>
        /// This stub adds nothing to SimpleDataLayer, so both classes act the same. In XPO,
        /// ThreadSafeDataLayer is the layer meant for use from several threads at once, and
        /// SimpleDataLayer is not.
        /// </summary>
        public ThreadSafeDataLayer(string connectionString) : base(connectionString) { }
    }

    /// <summary>Helpers for commands with parameters.</summary>
    internal static class Sql
    {
        public static string Q(string name) { return "`" + name.Replace("`", "``") + "`"; }
        public static void AddParam(DbCommand cmd, string name, object value)
        {
            var p = cmd.CreateParameter();
            p.ParameterName = name;
            p.Value = value ?? DBNull.Value;
            cmd.Parameters.Add(p);
        }
        public static DbCommand Command(DbConnection c, DbTransaction tx, string sql, IList<object> args)
        {
            var cmd = c.CreateCommand();
            cmd.Transaction = tx;
            cmd.CommandText = sql;
            if (args != null) for (int i = 0; i < args.Count; i++) AddParam(cmd, "@p" + i, args[i]);
            return cmd;
        }
    }
}
