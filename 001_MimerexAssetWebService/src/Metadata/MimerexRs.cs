using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Serialization;
using Microsoft.Data.SqlClient;

namespace Metadata
{
    /// <summary>
    /// The console's remote recordsets. A query is the UTF-8 text of a T-SQL batch. A recordset is a
    /// DataSet written by the XmlSerializer (its schema and its rows as a DiffGram), holding the rows
    /// of the query. With key information its table is named after the table the query reads from
    /// and has that table's primary key, so that the console can send it back changed to UpdateData.
    /// </summary>
    public class MimerexRs
    {
        private static readonly XmlSerializer Serializer = new XmlSerializer(typeof(DataSet));

        public byte[] GetData(byte[] query, SqlConnection conn, bool includeKeyInfo)
        {
            var sql = Encoding.UTF8.GetString(query);
            var table = new DataTable("Recordset");
            new SqlDataAdapter(sql, conn).Fill(table);
            if (includeKeyInfo)
            {
                table.TableName = Regex.Match(sql, @"\bfrom\s+([\w.\[\]]+)", RegexOptions.IgnoreCase).Groups[1].Value;
                var keys = PrimaryKey(table.TableName, conn).Select(name => table.Columns[name]).ToArray();
                if (keys.Length > 0 && keys.All(column => column != null)) table.PrimaryKey = keys;
            }
            var recordset = new DataSet("Recordset");
            recordset.Tables.Add(table);
            return Write(recordset);
        }

        public async Task<byte[]> GetDataAsync(string connectionString, byte[] query, CancellationToken cancellationToken)
        {
            using (var conn = new SqlConnection(connectionString))
            {
                await conn.OpenAsync(cancellationToken);
                var data = await Task.Run(() => GetData(query, conn, false), cancellationToken);
                cancellationToken.ThrowIfCancellationRequested();
                return data;
            }
        }

        /// <summary>Writes the added, changed and deleted rows of the recordset to its table in one transaction; returns the recordset as stored.</summary>
        public byte[] UpdateData(byte[] data, SqlConnection conn)
        {
            DataSet recordset;
            using (var stream = new MemoryStream(data))
                recordset = (DataSet)Serializer.Deserialize(stream);
            using (var tr = conn.BeginTransaction())
            {
                foreach (DataTable table in recordset.Tables)
                {
                    if (table.PrimaryKey.Length == 0)
                        throw new InvalidOperationException($"The recordset {table.TableName} has no key information.");
                    foreach (DataRow row in table.Rows)
                        Update(table, row, conn, tr);
                }
                tr.Commit();
            }
            recordset.AcceptChanges();
            return Write(recordset);
        }

        public static int ExecuteQuery(byte[] query, SqlConnection conn, int commandTimeout)
        {
            using (var cmd = new SqlCommand(Encoding.UTF8.GetString(query), conn) { CommandTimeout = commandTimeout })
                return cmd.ExecuteNonQuery();
        }

        private static void Update(DataTable table, DataRow row, SqlConnection conn, SqlTransaction tr)
        {
            var cmd = new SqlCommand(null, conn, tr);
            string Value(DataColumn column, DataRowVersion version)
            {
                var value = row[column, version];
                if (value == DBNull.Value) return "null";
                cmd.Parameters.AddWithValue("@p" + cmd.Parameters.Count, value);
                return "@p" + (cmd.Parameters.Count - 1);
            }
            string Key() => string.Join(" and ", table.PrimaryKey.Select(key => $"[{key.ColumnName}] = {Value(key, DataRowVersion.Original)}"));

            var columns = table.Columns.Cast<DataColumn>();
            switch (row.RowState)
            {
                case DataRowState.Added:
                    // A key column the console numbers itself (AutoIncrement) is the table's identity: the database numbers the row.
                    var identity = table.PrimaryKey.FirstOrDefault(column => column.AutoIncrement);
                    columns = columns.Where(column => column != identity && row[column] != DBNull.Value).ToList();
                    cmd.CommandText = $"insert into {table.TableName} ({string.Join(", ", columns.Select(c => $"[{c.ColumnName}]"))}) " +
                        $"values ({string.Join(", ", columns.Select(c => Value(c, DataRowVersion.Current)))})";
                    if (identity != null)
                    {
                        cmd.CommandText += " select scope_identity()";
                        row[identity] = Convert.ChangeType(cmd.ExecuteScalar(), identity.DataType);
                        return;
                    }
                    break;
                case DataRowState.Modified:
                    cmd.CommandText = $"update {table.TableName} set " +
                        string.Join(", ", columns.Except(table.PrimaryKey).Select(c => $"[{c.ColumnName}] = {Value(c, DataRowVersion.Current)}")) +
                        " where " + Key();
                    break;
                case DataRowState.Deleted:
                    cmd.CommandText = $"delete from {table.TableName} where {Key()}";
                    break;
                default:
                    return;
            }
            cmd.ExecuteNonQuery();
        }

        private static string[] PrimaryKey(string tableName, SqlConnection conn)
        {
            using (var cmd = new SqlCommand(@"select k.COLUMN_NAME from INFORMATION_SCHEMA.TABLE_CONSTRAINTS c
join INFORMATION_SCHEMA.KEY_COLUMN_USAGE k on k.CONSTRAINT_NAME = c.CONSTRAINT_NAME and k.TABLE_NAME = c.TABLE_NAME
where c.CONSTRAINT_TYPE = 'PRIMARY KEY' and lower(c.TABLE_NAME) = lower(@table)", conn))
            {
                cmd.Parameters.Add("@table", SqlDbType.NVarChar, 128).Value = tableName.Split('.').Last().Trim('[', ']');
                var dr = cmd.ExecuteReader();
                var names = new System.Collections.Generic.List<string>();
                while (dr.Read()) names.Add((string)dr[0]);
                return names.ToArray();
            }
        }

        private static byte[] Write(DataSet recordset)
        {
            using (var stream = new MemoryStream())
            {
                Serializer.Serialize(stream, recordset);
                return stream.ToArray();
            }
        }
    }
}
