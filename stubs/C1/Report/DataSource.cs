// Stands in for the C1 controls (C1.C1Report.DataSource). The Access/Jet database the program names in its
// connection string is an SQLite file here: "Data Source=<file>" is opened through Mono.Data.Sqlite.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace C1.C1Report
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class DataSource
    {
        public string ConnectionString { get; set; } = "";
        public string RecordSource { get; set; } = "";
        /// <summary>A DataTable used instead of running RecordSource.</summary>
        [Browsable(false)] public object Recordset { get; set; }

        /// <summary>The column names of the record source. Where two joined tables share a column name, the
        /// name is given as [Table.Column].</summary>
        public string[] GetDBFieldList(bool includeAll)
        {
            DataTable t = GetData(true);
            if (t == null) return new string[0];
            var names = new string[t.Columns.Count];
            for (int i = 0; i < names.Length; i++) names[i] = t.Columns[i].ColumnName;
            return names;
        }

        /// <summary>The file named by "Data Source=" in the connection string, or null.</summary>
        internal string DatabaseFile
        {
            get
            {
                Match m = Regex.Match(ConnectionString ?? "", @"(?:^|;)\s*Data Source\s*=\s*(""[^""]*""|[^;]*)", RegexOptions.IgnoreCase);
                if (!m.Success) return null;
                string f = m.Groups[1].Value.Trim().Trim('"');
                if (Path.DirectorySeparatorChar == '/') f = f.Replace('\\', '/');
                return f.Length == 0 ? null : f;
            }
        }

        /// <summary>Loads the records (or only the columns with schemaOnly); null when there is no source at all.</summary>
        internal DataTable GetData(bool schemaOnly)
        {
            if (Recordset is DataTable dt) return dt;
            if (Recordset is DataView dv) return dv.ToTable();
            if (string.IsNullOrEmpty(ConnectionString) || string.IsNullOrEmpty(RecordSource)) return null;
            string file = DatabaseFile;
            SqliteConnection conn = null;
            try
            {
                if (file == null) throw new ArgumentException("The connection string names no Data Source.");
                if (!File.Exists(file)) throw new FileNotFoundException("Could not find file '" + file + "'.", file);
                // Every key of the connection string except Data Source, such as Provider or a
                // password, is dropped here, and the file is opened read-only through SQLite,
                // whereas C1 hands the whole string to OLE DB.
                conn = new SqliteConnection("Data Source=" + file + ";Read Only=True");
                conn.Open();
            }
            catch (Exception ex)
            {
                conn?.Dispose();
                throw new DataAccessException("Failed to open the data source.", ex);
            }
            try
            {
                using (conn)
                using (var cmd = conn.CreateCommand())
                {
                    string sql = RecordSource.Trim();
                    if (!Regex.IsMatch(sql, @"^(SELECT|WITH|PARAMETERS)\b", RegexOptions.IgnoreCase)) sql = "SELECT * FROM [" + sql.Trim('[', ']') + "]";
                    cmd.CommandText = sql;
                    using (var r = cmd.ExecuteReader())
                        return ReadTable(r, schemaOnly);
                }
            }
            catch (Exception ex)
            {
                throw new DataAccessException("Failed to read the record source: " + ex.Message, ex);
            }
        }

        static DataTable ReadTable(SqliteDataReader r, bool schemaOnly)
        {
            int n = r.FieldCount;
            var names = new string[n];
            var tables = new string[n];
            DataTable schema = null;
            try { schema = r.GetSchemaTable(); } catch { }
            for (int i = 0; i < n; i++)
            {
                names[i] = r.GetName(i);
                if (schema != null && schema.Columns.Contains("BaseTableName") && i < schema.Rows.Count)
                    tables[i] = schema.Rows[i]["BaseTableName"] as string;
            }
            var count = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);
            foreach (string s in names) count[s] = count.TryGetValue(s, out int c) ? c + 1 : 1;
            var t = new DataTable("Records");
            for (int i = 0; i < n; i++)
            {
                string name = names[i];
                if (count[name] > 1) name = "[" + (string.IsNullOrEmpty(tables[i]) ? "Column" + i : tables[i]) + "." + names[i] + "]";
                string unique = name;
                for (int k = 2; t.Columns.Contains(unique); k++) unique = name + k;
                t.Columns.Add(unique, typeof(object));
            }
            if (schemaOnly) return t;
            var values = new object[n];
            while (r.Read())
            {
                r.GetValues(values);
                t.Rows.Add(values);
            }
            return t;
        }

        internal DataSource Clone() { return (DataSource)MemberwiseClone(); }
        public override string ToString() { return RecordSource; }
    }
}
