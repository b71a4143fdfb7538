using ImportUtil;
using Microsoft.Data.SqlClient;
using Mimerex.API.AM.Model;
using Mimerex.API.Context;
using Mimerex.API.Setting;
using Mimerex.API.Utils;
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

namespace Mimerex.API.AM
{
    /// <summary>
    /// Checks the asset objects of a CSV file and, when asked, stores them. The first line names the
    /// columns: NodeId (an object's id), Name (its name in the tree) and properties (property kind
    /// names, matched without case and accents). A line updates the object its key columns find, or
    /// makes a new object of the import's class from the class's template; with no key columns every
    /// line is a new object. An empty cell leaves the value as it is.
    /// </summary>
    public static class ImportCsv
    {
        public static void Run(ImportCsvSettings settings)
        {
            var output = settings.TextOutput;
            var provider = ProviderSetting.ConnectionProvider;
            var con = (SqlConnection)provider.GetDbConnection();
            if (con.State != ConnectionState.Open) con.Open();
            try
            {
                output.WriteLine("Database: " + (settings.DbName ?? ProviderSetting.ApplicationContextProvider.GetDatabaseName()) + (settings.ServerName == null ? "" : " on " + settings.ServerName));
                var lines = ReadCsv(settings.InputFile, settings.Separator[0]);
                if (lines.Count < 2) throw new Exception("Error: The CSV file holds no objects.");

                var header = lines[0];
                int nameColumn = header.FindIndex(h => h.Equals("Name", StringComparison.OrdinalIgnoreCase));
                // the property kind of each column; 0 for NodeId and Name
                var kinds = header.Select(h => h.Equals("NodeId", StringComparison.OrdinalIgnoreCase) || h.Equals("Name", StringComparison.OrdinalIgnoreCase) ? 0
                    : Scalar(con, null, "select intKindId from tblKind where txtName = @name collate Latin1_General_CI_AI", ("name", h)) as int?
                        ?? throw new Exception("Error: Column '" + h + "' is not a property.")).ToList();
                int classId = settings.ImportObjectKind == null ? 0
                    : Scalar(con, null, "select lintClassId from tblDict where txtText = @name collate Latin1_General_CI_AI", ("name", settings.ImportObjectKind)) as int?
                        ?? throw new Exception("Error: Object kind '" + settings.ImportObjectKind + "' not found.");
                var keys = settings.KeyFields.Select(k => header.FindIndex(h => h.Equals(k, StringComparison.OrdinalIgnoreCase)) is int column && column >= 0
                    ? new UniqueField(kinds[column], header[column], column, k == "nodeid")
                    : throw new Exception("Error: Key column '" + k + "' is not in the CSV file.")).ToList();
                int parentId = settings.ImportedObjectsParentId > 0 ? settings.ImportedObjectsParentId
                    : (int)Scalar(con, null, "select top 1 intNodeId from tblNode where lintParentId is null and lintClassId <> 3 order by intNodeId");

                // the lines to store, with the object each updates (0: a new object)
                var objects = new List<(int NodeId, List<string> Cells)>();
                int errors = 0;
                for (int i = 1; i < lines.Count; i++)
                {
                    var cells = lines[i];
                    string error = null;
                    var found = new List<int>();
                    if (cells.Count != header.Count)
                        error = "The line has " + cells.Count + " columns, the header " + header.Count + ".";
                    else if (keys.Any(k => k.Global) && !int.TryParse(cells[keys[0].ColPos], out _))
                        error = "NodeId '" + cells[keys[0].ColPos] + "' is not a number.";
                    else
                    {
                        for (int c = 0; c < cells.Count && settings.DateTimeFormat != null; c++)
                            if (kinds[c] > 0 && DateTime.TryParseExact(cells[c], settings.DateTimeFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, out var date))
                                cells[c] = date.ToString(date.TimeOfDay == TimeSpan.Zero ? "yyyy-MM-dd" : "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
                        if (keys.Count > 0) found = Find(con, settings.IncludeScrapped, classId, keys, cells);
                        if (found.Count > 1)
                            error = found.Count + " objects match the key (" + string.Join(", ", found) + ").";
                        else if (found.Count == 0 && keys.Any(k => k.Global))
                            error = "Object " + cells[keys[0].ColPos] + " not found.";
                        else if (found.Count == 0 && classId == 0)
                            error = "A new object needs the object kind (-class).";
                        else if (found.Count == 0 && (nameColumn < 0 || cells[nameColumn] == ""))
                            error = "A new object needs a name.";
                    }
                    if (error != null)
                    {
                        errors++;
                        Write(output, ConsoleColor.Red, "Line " + (i + 1) + ": Error: " + error);
                        continue;
                    }
                    objects.Add((found.Count == 1 ? found[0] : 0, cells));
                    output.WriteLine("Line " + (i + 1) + ": " + (found.Count == 1 ? "updates object " + found[0] : "new object '" + cells[nameColumn] + "'"));
                }
                output.WriteLine("Checked " + (lines.Count - 1) + " lines: " + objects.Count(o => o.NodeId == 0) + " new objects, " + objects.Count(o => o.NodeId != 0) + " to update, " + errors + " errors.");

                if (!settings.ImportToDb)
                    return;
                if (errors > 0 && !settings.SkipErrors)
                {
                    Write(output, ConsoleColor.Red, "Nothing imported: the file has errors (-force imports the lines without errors).");
                    return;
                }
                Store(con, provider, classId, parentId, header, kinds, nameColumn, objects);
                Write(output, ConsoleColor.Green, "Imported " + objects.Count + " objects.");
            }
            finally
            {
                provider.ReleaseConnection(con);
            }
        }

        /// <summary>The active objects (and, if asked, the disposed ones) whose key columns hold the line's values.</summary>
        private static List<int> Find(SqlConnection con, bool includeScrapped, int classId, List<UniqueField> keys, List<string> cells)
        {
            var sql = new StringBuilder("select n.intNodeId from vNodeClass n where (n.IsActive = 1 or @scrapped = 1 and n.bolScrapped = 1 and n.bolHidden = 0)");
            using (var cmd = new SqlCommand { Connection = con })
            {
                cmd.Parameters.AddWithValue("scrapped", includeScrapped);
                // NodeId finds an object of any class
                if (classId > 0 && !keys.Any(k => k.Global))
                {
                    sql.Append(" and n.lintClassId = @class");
                    cmd.Parameters.AddWithValue("class", classId);
                }
                foreach (var key in keys)
                {
                    string value = "@value" + key.ColPos, kind = "@kind" + key.ColPos;
                    sql.Append(key.Global ? " and n.intNodeId = " + value
                        : key.id == 0 ? " and n.txtName = " + value + " collate Latin1_General_CI_AI"
                        : " and exists(select 1 from tblProperty p where p.lintNodeId = n.intNodeId and p.lintKindId = " + kind + " and p.txtValue = " + value + " collate Latin1_General_CI_AI)");
                    cmd.Parameters.AddWithValue(value, key.Global ? (object)int.Parse(cells[key.ColPos]) : cells[key.ColPos]);
                    cmd.Parameters.AddWithValue(kind, key.id);
                }
                cmd.CommandText = sql.ToString();
                var found = new List<int>();
                using (var reader = cmd.ExecuteReader())
                    while (reader.Read())
                        found.Add((int)reader["intNodeId"]);
                return found;
            }
        }

        /// <summary>Makes the new objects and writes the names and property values, in one transaction.</summary>
        private static void Store(SqlConnection con, IDbConnectionProvider provider, int classId, int parentId, List<string> header, List<int> kinds, int nameColumn, List<(int NodeId, List<string> Cells)> objects)
        {
            var transaction = con.BeginTransaction();
            provider.TransactionCreated(transaction);
            try
            {
                foreach (var (id, cells) in objects)
                {
                    int nodeId = id;
                    if (nodeId == 0)
                        nodeId = (int)Scalar(con, transaction, "declare @id int exec @id = spCreateNodeFromTemplate @class, @name, @parent, NULL, 0, NULL select @id",
                            ("class", classId), ("name", cells[nameColumn]), ("parent", parentId));
                    else if (nameColumn >= 0 && cells[nameColumn] != "")
                        Scalar(con, transaction, "update tblNode set txtName = @name where intNodeId = @node", ("name", cells[nameColumn]), ("node", nodeId));
                    for (int c = 0; c < header.Count; c++)
                    {
                        if (kinds[c] == 0 || cells[c] == "") continue;
                        var propertyId = Scalar(con, transaction, "select intPropertyId from tblProperty where lintNodeId = @node and lintKindId = @kind and ParentNodeId is null", ("node", nodeId), ("kind", kinds[c]));
                        Scalar(con, transaction, propertyId == null
                                ? "insert into tblProperty (lintNodeId, lintKindId, txtValue) values (@node, @kind, @value)"
                                : "exec spUpdatePropertyValue @property, @value",
                            ("node", nodeId), ("kind", kinds[c]), ("property", propertyId), ("value", cells[c]));
                    }
                }
                transaction.Commit();
            }
            catch
            {
                transaction.Rollback();
                throw;
            }
            finally
            {
                provider.TransactionEnded();
            }
        }

        private static object Scalar(SqlConnection con, SqlTransaction transaction, string sql, params (string Name, object Value)[] parameters)
        {
            using (var cmd = new SqlCommand(sql, con, transaction))
            {
                foreach (var (name, value) in parameters)
                    cmd.Parameters.AddWithValue(name, value ?? DBNull.Value);
                return cmd.ExecuteScalar();
            }
        }

        private static void Write(IFormattedTextWriter output, ConsoleColor color, string line)
        {
            output.SetTextColor(color);
            output.WriteLine(line);
            output.ResetColor();
        }

        /// <summary>The lines of a CSV file (RFC 4180, with the given separator), blank lines left out.</summary>
        private static List<List<string>> ReadCsv(Stream input, char separator)
        {
            string text;
            using (var reader = new StreamReader(input))
                text = reader.ReadToEnd();
            var lines = new List<List<string>>();
            var line = new List<string>();
            var cell = new StringBuilder();
            bool quoted = false;
            for (int i = 0; i <= text.Length; i++)
            {
                char c = i < text.Length ? text[i] : '\n';
                if (quoted && c == '"' && i + 1 < text.Length && text[i + 1] == '"')
                    cell.Append(text[++i]);
                else if (c == '"')
                    quoted = !quoted;
                else if (quoted || c != separator && c != '\r' && c != '\n')
                    cell.Append(c);
                else
                {
                    line.Add(cell.ToString());
                    cell.Clear();
                    if (c == separator) continue;
                    if (c == '\r' && i + 1 < text.Length && text[i + 1] == '\n') i++;
                    if (line.Count > 1 || line[0] != "") lines.Add(line);
                    line = new List<string>();
                }
            }
            return lines;
        }
    }
}
