/*
 * Exports objects from a SQL Server database to a CSV file, driven by command-line switches. Main
 * parses and validates the switches through the CmdLine subclass and splits the /cols list into
 * column names. It then resolves each bracketed name to a PropertyKind through Db and collects the
 * results in a Properties list. Db holds one lazily opened static connection that every query
 * shares, so ConnectionString, or Server and Name, must be set before the first call that reads
 * Con. GetData builds one pivot query from those kinds plus the optional template-folder,
 * not-empty and where filters, fills a DataTable, and Main writes its columns and rows through
 * CsvWriter.
 */
using Microsoft.Data.SqlClient;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Reflection;
using System.Text.RegularExpressions;

namespace Mimerex.ExportUtil
{
    /// <summary>
    /// Static data-access helpers. Every query method uses the shared Con and rethrows SqlException
    /// as a plain Exception that keeps the original as its inner exception.
    /// </summary>
    public class Db
    {
        /// <summary>
        /// Cached connection, created and opened on the first read of Con; no member here closes
        /// it.
        /// </summary>
        private static SqlConnection _Con;
        private static SqlConnection Con
        {
            get
            {
                if (_Con == null)
                {
                    // ConnectionString is null when neither /con nor both /server and /db were
                    // set, so that mistake surfaces here, on first use.
                    if (ConnectionString == null)
                    {
                        throw new Exception("Error oppening connection. Reason: bad connection string.");
                    }

                    _Con = new SqlConnection(ConnectionString);
                    _Con.Open();
                }

                return _Con;
            }
        }

        private static string _ConnectionString;
        public static string ConnectionString
        {
            get
            {
                // An explicit string wins. Otherwise a Windows-authentication string is composed:
                // server "srv\sql" and db "assets" give "Data source=srv\sql;Initial
                // catalog=assets;Integrated security=True;TrustServerCertificate=True". The
                // composed string is rebuilt on each read, not stored.
                if (_ConnectionString == null && _Server != null && _DbName != null)
                {
                    return "Data source=" + _Server + ";Initial catalog=" + _DbName + ";Integrated security=True;TrustServerCertificate=True";
                }

                return _ConnectionString;
            }
            set { _ConnectionString = value; }
        }

        private static string _Server;
        /// <summary>
        /// Write-only; it only feeds the composed connection string.
        /// </summary>
        public static string Server
        {
            set { _Server = value; }
        }

        private static string _DbName;
        public static string Name
        {
            set { _DbName = value; }
        }

        /// <summary>
        /// Throws with the message from GarteMex.CheckDbVersion when that call returns false. Main
        /// calls this before any other query, so this is also where the connection first opens.
        /// </summary>
        public static void CheckDbVersion()
        {
            try
            {
                string message;
                if (!GarteMex.CheckDbVersion(Con, out message))
                {
                    throw new Exception(message);
                }
            }
            catch (SqlException e)
            {
                throw new Exception(@"Database error:
", e);
            }
        }

        /// <summary>
        /// Returns the class IDs of the objects directly under the folder named folderName as a
        /// comma-separated string, such as "12,15,15". Duplicates are kept. The string is spliced
        /// into the "in (...)" clause of GetData.
        /// </summary>
        public static string GetTemplateClasses(string folderName)
        {
            var classes = "";
            try
            {
                // Follows two parent links: a node of class 3, then its child whose name matches
                // folderName without regard to case or accents, then that child's direct children,
                // skipping rows where a node is its own parent.
                using (SqlCommand com = new SqlCommand(@"select o.lintClassId
from tblNode n
	join tblNodeParent np on np.lintParentNodeId=n.intNodeId and n.lintClassId=3
	join tblNode nf on nf.intNodeId=np.lintNodeId and nf.txtName=@name collate Latin1_General_CI_AI
	join tblNodeParent nfp on nfp.lintParentNodeId=nf.intNodeId
	join tblNode o on o.intNodeId=nfp.lintNodeId
where nfp.lintNodeId!=nfp.lintParentNodeId", Con))
                {
                    com.Parameters.Add("name", SqlDbType.NVarChar, 255).Value = folderName;
                    using (SqlDataReader dr = com.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            classes += dr["lintClassId"].ToString() + ",";
                        }
                        // An unknown folder and a folder with no children both return no rows, so
                        // they share this error.
                        if (classes.Length == 0) throw new Exception("Error: Template \"" + folderName + "\" not exists or contains no subobjects.");
                        classes = classes.TrimEnd(',');
                        return classes;
                    }
                }
            }
            catch (SqlException e)
            {
                throw new Exception(@"Database error:
", e);
            }
        }

        /// <summary>
        /// Looks up a property kind with LIKE, ignoring case and accents, so wildcard characters in
        /// name act as patterns. Exactly one row must match: no row, an ID that reads as 0, or a
        /// second row each throws. Returns the name as stored in the database, which GetData uses
        /// as the column alias.
        /// </summary>
        public static PropertyKind GetPropertyKindByName(string name)
        {
            try
            {
            using (SqlCommand com = new SqlCommand("select intKindId,txtName from tblKind where txtName like @name collate Latin1_General_CI_AI", Con))
            {
                com.Parameters.Add("name", SqlDbType.NVarChar, 255).Value = name;
                using (SqlDataReader dr = com.ExecuteReader())
                {
                    if (!dr.Read()) throw new Exception("Error: Property '" + name + "' not found.");

                    // "as int?" gives null for DBNull or a non-int value, and GetValueOrDefault
                    // turns that into 0, which the next check rejects.
                    int kindId = (dr["intKindId"] as int?).GetValueOrDefault();
                    if (kindId == 0)
                    {
                        throw new Exception("Error: Can't determine ID of '" + name + "' property.");
                    }

                    var propName = dr["txtName"].ToString();

                    if (dr.Read())
                    {
                        throw new Exception("Error: Multiple property definiton for '" + name + "'.");
                    }

                    return new PropertyKind(kindId, propName);
                }
            }
            }
            catch (SqlException e)
            {
                throw new Exception(@"Database error:
", e);
            }
        }

        /// <summary>
        /// Builds and runs one select. An inner query over active vNodeClass rows exposes the five
        /// special columns plus one pivoted column per property kind. An outer query projects the
        /// CSV columns and applies the rewritten filter. classIdList must not be null; an empty
        /// string skips the class filter. A notEmptyKindId of 0 means no not-empty filter.
        /// </summary>
        public static DataTable GetData(Properties csvProps, int notEmptyKindId, string classIdList, string where)
        {
            Properties whereProps = new Properties();
            string whereFinal = "";
            if (where != null && where.Length > 0)
            {
                // Matches each "[name]" in the filter; the group "column" holds the text between
                // the brackets.
                var r = new Regex("[[](?<column>[^]]*)]");
                Match t = r.Match(where);
                int tmpIndex = 0;
                while (true)
                {
                    if (!t.Success)
                    {
                        whereFinal += where.Substring(tmpIndex);
                        break;
                    }

                    string cname = t.Groups["column"].Value;
                    // Bracketed special attributes such as [@class] already match the inner
                    // aliases, so they are copied unchanged.
                    if (cname.StartsWith("@"))
                    {
                        whereFinal += where.Substring(tmpIndex, t.Index + t.Length - tmpIndex);
                        tmpIndex = t.Index + t.Length;
                        t = t.NextMatch();
                        continue;
                    }

                    // Each property name is resolved to its database spelling so it matches the
                    // pivot alias. For example, "[serial number] like 'A%'" becomes "[Serial
                    // Number] like 'A%'" when the stored name is "Serial Number". A kind that is
                    // not among the CSV columns is queued so the inner query still exposes it.
                    PropertyKind kind = GetPropertyKindByName(cname);
                    if (!csvProps.ContainsKey(kind.Id))
                    {
                        whereProps.Add(kind);
                    }
                    whereFinal += where.Substring(tmpIndex, t.Index - tmpIndex);
                    whereFinal += "[" + kind.Name.Replace("]", "]]") + "]";
                    tmpIndex = t.Index + t.Length;
                    t = t.NextMatch();
                }
            }

            // Combined list: CSV kinds first, then filter-only kinds, then the not-empty kind.
            Properties props = new Properties();
            foreach (PropertyKind kind in csvProps)
            {
                props.Add(kind);
            }
            foreach (PropertyKind kind in whereProps)
            {
                props.Add(kind);
            }
            if (notEmptyKindId > 0 && !csvProps.ContainsKey(notEmptyKindId))
            {
                // The alias is just the ID, because the not-empty condition reads p.[id] directly
                // and this column is never exported.
                props.Add(new PropertyKind(notEmptyKindId, string.Format("{0}", notEmptyKindId)));
            }

            string propsList = "";
            string propsIdList = "";
            string propsCatList = "";
            foreach (PropertyKind kind in props)
            {
                // Special attributes have Id 0 and are left out. Kinds 7 "Price" and 9 "Serial"
                // give "7,9", "[7],[9]" and the select lines "p.[7] [Price]" and "p.[9] [Serial]".
                if (kind.Id > 0)
                {
                    propsIdList += string.Format("{0},", kind.Id);
                    propsCatList += string.Format("[{0}],", kind.Id);
                    propsList += string.Format("        p.[{0}] [{1}],\r\n", kind.Id, kind.Name.Replace("]", "]]"));
                }
            }
            // Strips the separator after the last entry.
            propsList = propsList.TrimEnd(new char[] { ',', '\r', '\n' });
            propsIdList = propsIdList.TrimEnd(',');
            propsCatList = propsCatList.TrimEnd(',');

            // The outer select lists only csvProps, so filter-only and not-empty columns are
            // queried but not exported. Special names such as "@id" select the inner aliases of
            // the same name.
            string com = @"select
" + csvProps.GetAsSqlSelectNameList() + @"
from (
    select
        nc.intNodeId [@id],
        nc.txtName [@name],
        nc.txtPath [@path],
        nc.txtClass [@class],
        nc.txtLDAPGUID [@adguid]
" + (propsList.Length > 0 ? "," + propsList : "") + @"
    from vNodeClass nc";
            if (propsIdList.Length > 0)
            {
                // The pivot turns (node, kind, value) rows into one column per kind ID. max picks
                // a single value when a node has several rows for one kind. The left join keeps
                // objects that have no values, leaving those columns null.
                com += @"
        left join (
            select lintNodeId, lintKindId, isnull(txtValue ,'') txtValue
            from vPropertyKindInherited 
            where lintKindId in (" + propsIdList + @")
        ) pb pivot (
            max(txtValue)
            for lintKindId in (" + propsCatList + @")
        ) p on p.lintNodeId=nc.intNodeId";
            }

            com += @"
    where nc.IsActive = 1";
            if (classIdList.Length > 0)
            {
                com += @"
        and nc.lintClassId in (" + classIdList + ")";
            }
            // This refers to p, which exists because a positive notEmptyKindId was added to props
            // and so to the pivot.
            if (notEmptyKindId > 0)
            {
                com += string.Format(@"
        and isnull(p.[{0}],'')!=''", notEmptyKindId);
            }

            com += @"
) t";
            // The filter runs against the derived table t, where property columns carry their
            // database names.
            if (whereFinal.Length > 0)
            {
                com += @"
where " + whereFinal;
            }

            try
            {
                // Fill leaves the already open shared connection open for later use.
                using (SqlDataAdapter da = new SqlDataAdapter(com, Con))
                {
                    DataTable dt = new DataTable();
                    da.Fill(dt);
                    return dt;
                }
            }
            catch (SqlException e)
            {
                throw new Exception(@"Database error:
", e);
            }
        }
    }

    /// <summary>
    /// Registers the eight switches by name under their CmdParam values and adds an enum-typed
    /// indexer over the base int indexer.
    /// </summary>
    class CmdLine : Mimerex.CmdLine
    {
        public CmdLine()
        {
            AddParam("csv", (int)CmdParam.csv);
            AddParam("db", (int)CmdParam.db);
            AddParam("server", (int)CmdParam.server);
            AddParam("con", (int)CmdParam.con);
            AddParam("cols", (int)CmdParam.cols);
            AddParam("notempty", (int)CmdParam.notempty);
            AddParam("templatefolder", (int)CmdParam.teplatefolder);
            AddParam("where", (int)CmdParam.where);
        }

        /// <summary>
        /// Hides the base int indexer so callers pass CmdParam values directly.
        /// </summary>
        public new CmdLineParameter this[CmdParam cmdParam]
        {
            get
            {
                return base[(int)cmdParam];
            }
        }
    }

    /// <summary>
    /// Each value is the registration key of one switch; Count comes after the last switch.
    /// </summary>
    public enum CmdParam
    {
        csv = 0,
        db,
        server,
        con,
        cols,
        notempty,
        teplatefolder,
        where,
        Count,
    }

    class Program
    {
        /// <summary>
        /// Shared parser; its constructor registers every switch before Main runs.
        /// </summary>
        private static CmdLine CmdLine = new CmdLine();
        /// <summary>
        /// Column names from /cols in order, with brackets removed.
        /// </summary>
        private static List<string> Columns = new List<string>();

        private static void ShowHelp()
        {
            Console.WriteLine(@"
Syntax: 
-------
ExportUtil /csv <file> {[/con <conn. string>] | [/server <name> /db <name>]}
           /cols <columnlist> 
           {[/NotEmpty <column>] | [/TemplateFolder <name>] | [/where <filter>]}


Params:
-------
 /csv <filepath>        - path and filename to exported CSV. 
                          File will be overwritten!
 /con <conn. string>    - MIMEREX Asset database connection string (see note).
 /db <name>             - MIMEREX database name (see note).
 /server <name>         - SQL Server instance name (see note).
 /cols <columnlist>     - List of exported columns (see below).
 /NotEmpty <column>     - Export objects, where <column> value is not empty.
                          Column not need to be listed in /cols.
 /TemplateFolder <name> - Name of the template folder which contains object.
                          Only these object classes will be exported.
 /where <filter>        - Filter in SQL syntax - see documentation on the web.

Columns:
--------
List of exported columns. Can be:
  1) special object atributes:
     - @id       - object ID.
     - @name     - object name in the Asset tree.
     - @class    - object class.
     - @path     - tree path.
     - @adguid   - GUID from Active Directory.
  2) any of the object property name (with or without diacritics). Property
     names must be enclosed with brackets ([name]).

Note:
-----
You can use ""/con"" switch and specify exact connection string, or just use
simple ""/server"" and ""/db"" switches with correct SQL server and database 
name.

Example:
--------
ExportUtil /csv ""d:\Data\Export.csv"" /server server\sql2005 /db mimerex
           /cols ""@id,@name,[serial number],[price]"" 
           /where ""[@class] LIKE N'Mobile phone'""
"
            );
        }

        private static void ShowBanner()
        {
            string ver = Assembly.GetExecutingAssembly().GetName().Version.ToString();
            ver = ver.Substring(0, ver.LastIndexOf("."));
            Console.WriteLine(@"MIMEREX Asset Management object export v{0}
Copyright (c) 2020 MIMEREX, spol. s r.o.
", ver);
        }

        private static void WriteRedLine(string str)
        {
            // ResetColor restores the console color so later output is unaffected.
            Console.ForegroundColor = ConsoleColor.Red;
            Console.WriteLine(str);
            Console.ResetColor();
        }

        private static void WriteYellowLine(string str)
        {
            Console.ForegroundColor = ConsoleColor.Yellow;
            Console.WriteLine(str);
            Console.ResetColor();
        }

        private static void WriteGreenLine(string str)
        {
            Console.ForegroundColor = ConsoleColor.DarkGreen;
            Console.WriteLine(str);
            Console.ResetColor();
        }

        /// <summary>
        /// Returns 0 on success and 1 on any parse, validation, database or write failure.
        /// </summary>
        static int Main(string[] args)
        {
            ShowBanner();
            try
            {
                CmdLine.Parse(args);
            }
            catch (Exception e)
            {
                WriteRedLine(e.Message);
                ShowHelp();
                return 1;
            }

            // /csv and /cols are required. /con may be absent only when both /server and /db are
            // present.
            foreach (CmdParam p in new CmdParam[] { CmdParam.csv, CmdParam.con, CmdParam.cols })
            {
                if (CmdLine[p].IsPresent == false)
                {
                    if (p != CmdParam.con || CmdLine[CmdParam.server].IsPresent == false || CmdLine[CmdParam.db].IsPresent == false)
                    {
                        WriteRedLine(string.Format("Error: Missing parameter '{0}'", CmdLine[p].Name));
                        ShowHelp();
                        return 1;
                    }
                }
            }

            // A switch that is the last argument, or is followed by another switch, is present but
            // has a null Value.
            foreach (CmdParam p in new CmdParam[] { CmdParam.db, CmdParam.csv, CmdParam.server, CmdParam.con, CmdParam.cols, CmdParam.notempty, CmdParam.teplatefolder, CmdParam.where })
            {
                if (CmdLine[p].IsPresent && CmdLine[p].Value == null)
                {
                    WriteRedLine(string.Format("Error: Parameter '{0}' needs value", CmdLine[p].Name));
                    ShowHelp();
                    return 1;
                }
            }

            if (CmdLine[CmdParam.con].IsPresent == true)
            {
                Db.ConnectionString = CmdLine[CmdParam.con].Value;
            }

            // When /con is given as well, it still wins, because ConnectionString prefers an
            // explicit string.
            if (CmdLine[CmdParam.db].IsPresent == true && CmdLine[CmdParam.server].IsPresent == true)
            {
                Db.Server = CmdLine[CmdParam.server].Value;
                Db.Name = CmdLine[CmdParam.db].Value;
            }

            // Splits "@id,@name,[serial number],[price]" into "@id", "@name", "serial number" and
            // "price". Bracketed names may contain commas, one comma after a closing bracket is
            // consumed, and any other leading character is rejected, including a space after a
            // comma.
            string cols = CmdLine[CmdParam.cols].Value;
            while (cols.Length > 0)
            {
                int comma;
                if (cols.Substring(0, 1) == "[")
                {
                    var closeBracket = cols.IndexOf(']');
                    if (closeBracket < 0)
                    {
                        WriteRedLine(string.Format("Error: Parsing columns - closing bracket (']') not found.\nError near: {0}", cols));
                        return 1;
                    } 
                    Columns.Add(cols.Substring(1, closeBracket - 1));
                    cols = cols.Substring(closeBracket + 1);
                    if (cols.Length > 0 && cols.Substring(0, 1) == ",")
                    {
                        cols = cols.Substring(1);
                    }
                }
                else if (cols.Substring(0, 1) == "@")
                {
                    // An @ name runs up to the next comma, or to the end when there is none.
                    comma = cols.IndexOf(',');
                    if (comma < 0)
                    {
                        Columns.Add(cols);
                        cols = "";
                    }
                    else
                    {
                        Columns.Add(cols.Substring(0, comma));
                        cols = cols.Substring(comma + 1);
                    }
                }
                else
                {
                    WriteRedLine(string.Format("Error: Parsing columns - unexpected character '{0}'.\nError near: {1}", cols.Substring(0, 1), cols));
                    return 1;
                }
            }

            var csvProps = new Properties();
            int notEmptyKindId = 0;
            try
            {
                Db.CheckDbVersion();

                //templates:
                string classes = "";
                // Without /TemplateFolder, classes stays empty and GetData adds no class filter.
                if (CmdLine[CmdParam.teplatefolder].IsPresent)
                {
                    classes = Db.GetTemplateClasses(CmdLine[CmdParam.teplatefolder].Value);
                }

                foreach (string col in Columns)
                {
                    if (col.StartsWith("@"))
                    {
                        if (col != "@id" && col != "@name" && col != "@path" && col != "@class" && col != "@adguid")
                        {
                            throw new Exception("Error: Unknown special atribute '" + col + "'.");
                        }

                        // Id 0 keeps special attributes out of the pivot lists, while their names
                        // still select the inner aliases.
                        PropertyKind kind = new PropertyKind(0, col);
                        csvProps.Add(kind);
                        continue;
                    }

                    PropertyKind kind2 = Db.GetPropertyKindByName(col);
                    csvProps.Add(kind2);
                }

                if (CmdLine[CmdParam.notempty].IsPresent)
                {
                    // Only the ID is kept. The column is filtered in SQL but exported only if it
                    // is also listed in /cols.
                    PropertyKind kind = Db.GetPropertyKindByName(CmdLine[CmdParam.notempty].Value);
                    notEmptyKindId = kind.Id;
                }

                string where = null;
                if (CmdLine[CmdParam.@where].IsPresent)
                {
                    where = CmdLine[CmdParam.@where].Value;
                }
                Console.WriteLine("Executing SQL query");
                DataTable dt = Db.GetData(csvProps, notEmptyKindId, classes, where);
                if (dt.Rows.Count == 0)
                {
                    WriteRedLine("Error: DB contains no suitable object to export.");
                    return 1;
                }

                using (Mimerex.Global.CsvWriter writer = new Mimerex.Global.CsvWriter(CmdLine[CmdParam.csv].Value))
                {
                    int record = 0;
                    var properties = new List<string>();
                    // Header names come from the DataTable, so property columns use the database
                    // spelling, not the typed one.
                    foreach (DataColumn p in dt.Columns)
                    {
                        properties.Add(p.ColumnName);
                    }
                    writer.WriteHeaders(properties);
                    foreach (DataRow row in dt.Rows)
                    {
                        record++;
                        var cells = new List<string>();

                        foreach (object item in row.ItemArray)
                        {
                            // A property an object lacks comes back as DBNull, which ToString
                            // writes as an empty cell.
                            cells.Add(item.ToString());
                        }
                        writer.WriteCells(cells);

                        // Reports progress every 1000 rows.
                        if (record % 1000 == 0)
                        {
                            Console.WriteLine(string.Format("Line: {0}", record));
                        }
                    }
                    writer.Close();
                    Console.WriteLine(string.Format("Exported {0} lines", record));
                }
            }
            catch (Exception e)
            {
                WriteRedLine(e.ToString());
                return 1;
            }
            return 0;
        }
    }

    public class Properties : List<PropertyKind>
    {
        /// <summary>
        /// Linear scan. Special attributes all have Id 0, so ContainsKey(0) is true whenever any of
        /// them is present.
        /// </summary>
        public bool ContainsKey(int id)
        {
            foreach (PropertyKind p in this)
            {
                if (p.Id == id) return true;
            }
            return false;
        }

        public string GetAsSqlSelectNameList()
        {
            var res = "";
            foreach (PropertyKind p in this)
            {
                res += "   [" + p.Name.Replace("]", "]]") + "],\r\n";
            }
            res = res.TrimEnd(new char[] { ',', '\r', '\n' });
            return res;
        }
    }

    /// <summary>
    /// Id is the kind ID, or 0 for a special attribute. Name is the column name used in the SQL.
    /// </summary>
    public class PropertyKind
    {
        public int Id;
        public string Name;
        public PropertyKind(int id, string name)
        {
            Id = id;
            Name = name;
        }
    }
}
