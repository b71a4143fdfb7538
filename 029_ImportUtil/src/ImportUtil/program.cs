/*
 * Runs a CSV import from the command line. Main parses and validates the switches, opens a SQL
 * Server connection, checks the database version and the optional parent node, picks a system
 * person, configures the Mimerex API with that open connection, and then hands an
 * ImportCsvSettings object to ImportCsv.Run. Validation stops at the first problem and prints it
 * in red, adding the help text when arguments are wrong. Exit codes are 0 for help or a finished
 * run, even when ImportCsv.Run threw; 1 for argument, version, file or unexpected errors; and -1
 * for a bad -parentnodeid.
 */
using Mimerex;
using Mimerex.API.AM;
using Mimerex.API.AM.Model;
using Mimerex.API.Utils;
using Microsoft.Data.SqlClient;
using System;
using System.IO;

namespace ImportUtil
{
    /// <summary>
    /// Each member's number is the key used to register and read a switch. Count follows the last
    /// switch and equals 14, the number of switches.
    /// </summary>
    public enum CmdParam
    {
        Input = 0,
        Conn,
        Help,
        HelpShort,
        Server,
        Db,
        Keyfields,
        DateTimeFormat,
        Class,
        Import,
        Force,
        Scrapped,
        ParentNodeId,
        Separator,

        Count,
    }



    class Program
    {
        #region Data Members
        /// <summary>
        /// Built in the static initializer, so all switch names are registered before Main calls
        /// Parse.
        /// </summary>
        static CmdLine cmd = new CmdLine();
        static IFormattedTextWriter outputWriter = new FormattedTextWriter();

        /// <summary>
        /// Null unless -keyfields is given. It then holds the lowercased names split on commas,
        /// with surrounding spaces kept.
        /// </summary>
        static string[] keyFields = null;
        static string DateTimeFormat = null;
        static string Separator = null;
        #endregion //Data Members


        #region Private Methods
        private static void ShowHelp()
        {
            outputWriter.WriteLine(
@"
Syntax: ImportUtil.exe <parameters>

Parameters:
  -input [CSV file]         - input CSV file
  -conn [connection string] - database connection string
  -server [servername]      - SQL server name (optional, if not specified 
                              connection string)
  -db [dbname]              - database name (optional, if not specified 
                              connection string)
  -separator                - specify separator used in CSV file
  -keyfields [key columns]  - list of key columns separated by comma (optional)
  -class [object kind]      - object kind
  -import                   - data will be stored to DB; if not set, data will
                              be only checked (optional)
  -force                    - data will be imported despite errors occurs; if 
                              not set and errors occurs, data will not be 
                              imported (optional)
  -scrapped                 - search for existing object in 
                              ""scrapped inventory""
  -parentnodeid [node Id]   - new objects will be imported into node
                              with specified Id
");
        }
        #endregion //Private Methods 


        #region Public Methods
        /// <summary>
        /// Prefers -conn. Otherwise it builds a Windows-authenticated string from -server and -db,
        /// and it returns null when neither form is complete. It is rebuilt from the parsed
        /// switches on every read.
        /// </summary>
        static string ConnectionString
        {
            get
            {
                if (cmd[CmdParam.Conn].IsPresent)
                {
                    return cmd[CmdParam.Conn].Value;
                }
                else if (cmd[CmdParam.Server].IsPresent && cmd[CmdParam.Db].IsPresent)
                {
                    // Example: "-server srv -db inv" gives "Data Source=srv;Initial
                    // Catalog=inv;Integrated Security=True;TrustServerCertificate=True".
                    return "Data Source=" + cmd[CmdParam.Server].Value + "" + ";Initial Catalog=" + cmd[CmdParam.Db].Value + ";Integrated Security=True;TrustServerCertificate=True";
                }
                return null;
            }
        }
        /// <summary>
        /// Resets the color after each line so later normal output is not left red.
        /// </summary>
        static private void WriteRedLine(string message)
        {
            outputWriter.SetTextColor(ConsoleColor.Red);
            outputWriter.WriteLine(message);
            outputWriter.ResetColor();
        }

        static int Main(string[] args)
        {
            outputWriter.WriteLine("---------------------- Import Util ----------------------");
            keyFields = null;
            DateTimeFormat = null;

            //analyze parameters
            try
            {
                // Throws on an unknown switch, a repeated switch, or a value with no preceding
                // switch. Each of these ends the run with code 1.
                cmd.Parse(args);
            }
            catch (Exception ex)
            {
                WriteRedLine(ex.Message);
                ShowHelp();
                return 1;
            }

            //show help in case of entered parameter -h or -help
            if ((cmd[CmdParam.HelpShort].IsPresent) || (cmd[CmdParam.Help].IsPresent))
            {
                ShowHelp();
                return 0;
            }

            //check cmdline params
            foreach (int cmdParamInt in new int[] { (int)CmdParam.Input, (int)CmdParam.Conn })
            {
                CmdParam cmdParam = (CmdParam)cmdParamInt;
                // -input is always required. -conn may be replaced by -server together with -db;
                // either of those alone still counts as missing -conn.
                if (!cmd[cmdParam].IsPresent)
                {
                    // special handling for option:  -conn or -server -db
                    if (!(cmdParam == CmdParam.Conn && cmd[CmdParam.Server].IsPresent && cmd[CmdParam.Db].IsPresent))
                    {
                        WriteRedLine(String.Format("  Error: Missing parameter '{0}'", cmd[cmdParam].Name));
                        ShowHelp();
                        return 1;
                    }
                }
            }
            // A switch given without a following value keeps Value null, as in "-input -import" or
            // "-class" as the last argument. These six switches need a value, while flags such as
            // -import and -force take none.
            foreach (int cmdParamInt in new int[] {
                            (int) CmdParam.Db,
                            (int) CmdParam.Input,
                            (int) CmdParam.Server,
                            (int) CmdParam.Conn,
                            (int) CmdParam.Class,
                            (int) CmdParam.Keyfields })
            {
                CmdParam cmdParam = (CmdParam)cmdParamInt;
                if (cmd[cmdParam].IsPresent)
                {
                    if (cmd[cmdParam].Value == null)
                    {
                        WriteRedLine(String.Format("  Error: Parameter '{0}' needs value", cmd[cmdParam].Name));
                        ShowHelp();
                        return 1;
                    }
                }
            }

            // analyze keyfields parameter
            if (cmd[CmdParam.Keyfields].IsPresent)
            {
                // Example: "NodeId,Name" becomes ["nodeid", "name"]. NodeId must be the only key,
                // so this fails, while "NodeId" alone passes. Entries are trimmed only for this
                // check.
                keyFields = cmd[CmdParam.Keyfields].Value.ToLower().Split(',');
                foreach (string keyField in keyFields)
                {
                    if (keyField.Trim() == "nodeid" && keyFields.Length > 1)
                    {
                        WriteRedLine("  Error: Parameter –keyfields with column NodeId cannot be used with any other column'");
                        ShowHelp();
                        return 1;
                    }
                }
            }

            // analyze datetimeformat parameter
            if (cmd[CmdParam.DateTimeFormat].IsPresent)
                DateTimeFormat = cmd[CmdParam.DateTimeFormat].Value;

            // analyze separator parameter
            if (cmd[CmdParam.Separator].IsPresent)
                Separator = cmd[CmdParam.Separator].Value;

            //Run import
            try
            {
                // From here on, the outer catch turns any exception, including connection or SQL
                // failures, into the full exception text and exit code 1.
                using (SqlConnection conn = new SqlConnection(ConnectionString))
                {
                    conn.Open();
                    string errorMessage;
                    // Stops before any import when GarteMex.CheckDbVersion rejects the database,
                    // printing the reason it returns.
                    if (!GarteMex.CheckDbVersion(conn, out errorMessage))
                    {
                        WriteRedLine(errorMessage);
                        return 1;
                    }

                    // ParentNodeId - check if it is valid int, check if exist in database
                    int parentNodeId = 0;
                    if (cmd.IsPresent((int)CmdParam.ParentNodeId))
                    {
                        // A missing value reaches TryParse as null and fails. So "-parentnodeid"
                        // without a number exits with -1, just like "-parentnodeid abc".
                        if (!int.TryParse(cmd.GetStringValue((int)CmdParam.ParentNodeId), out parentNodeId))
                        {
                            WriteRedLine($"Error: Parameter -parentnodeid must be a number");
                            return -1;
                        }

                        using (SqlCommand proj = new SqlCommand("SELECT intNodeId FROM tblNode WHERE intNodeId = @id", conn))
                        {
                            proj.Parameters.AddWithValue("@id", parentNodeId);
                            // ExecuteScalar returns null when no tblNode row has that id.
                            if (proj.ExecuteScalar() == null)
                            {
                                WriteRedLine($"Error: Object ID {parentNodeId} of parameter -parentnodeid does not exist in database");
                                return -1;
                            }
                        }
                    }

                    int idPerson;
                    // Uses the first person flagged as system. If the query finds no row, the id
                    // falls back to 1.
                    using (SqlCommand cmdAdmin = new SqlCommand("SELECT TOP 1 iPersonId FROM tPerson WHERE bPersonSystem = 1", conn))
                        idPerson = (int)(cmdAdmin.ExecuteScalar() ?? 1);
                    FileStream input = null;

                    APIConfig.InitLibrary();
                    // The library is initialised before the providers are installed. The open conn
                    // and a null transaction are passed, so API calls reuse this connection.
                    APIConfig.ConfigureMimerexAPI(idPerson, conn, null, ConnectionString);

                    // An absent or empty -separator falls back to the CSV column separator
                    // configured in the database, read after the API is configured.
                    if (string.IsNullOrEmpty(Separator))
                        Separator = Mimerex.API.Common.DbProperty.ImportCSVColumnSeparator;

                    try
                    {
                        // FileMode.Open needs an existing file. Any failure to open it is reported
                        // with one generic message and exit code 1.
                        input = new FileStream(cmd[CmdParam.Input].Value, FileMode.Open);
                    }
                    catch (Exception)
                    {
                        WriteRedLine($"Error: Can't access input CSV file.");
                        return 1;
                    }
                    // Db and Server stay null when only -conn is used. ImportedObjectsParentId is
                    // 0 when -parentnodeid is absent. Without -import the data is only checked.
                    var importSettings = new ImportCsvSettings
                    {
                        InputFile = input,
                        ConnectionString = ConnectionString,
                        DbName = cmd.GetStringValue((int)CmdParam.Db),
                        ServerName = cmd.GetStringValue((int)CmdParam.Server),
                        TextOutput = outputWriter,
                        ImportToDb = cmd[CmdParam.Import].IsPresent,
                        DateTimeFormat = DateTimeFormat,
                        ImportObjectKind = cmd.GetStringValue((int)CmdParam.Class),
                        IncludeScrapped = cmd.IsPresent((int)CmdParam.Scrapped),
                        SkipErrors = cmd.IsPresent((int)CmdParam.Force),
                        Separator = Separator,
                        ImportedObjectsParentId = parentNodeId
                    };

                    // Receives null when -keyfields was not given.
                    importSettings.SetKeyFields(keyFields);

                    try
                    {
                        // An exception from the import is printed in red but not rethrown, so the
                        // library is still disposed and Main returns 0.
                        ImportCsv.Run(importSettings);
                    }
                    catch (Exception ex)
                    {
                        WriteRedLine(ex.Message);
                    }

                    APIConfig.DisposeLibrary();

                    return 0;
                }
            }
            catch (Exception ex)
            {
                // ToString includes the exception type and stack trace, unlike the Message-only
                // output used elsewhere.
                WriteRedLine(ex.ToString());
                return 1;
            }
        }
        #endregion //Public Methods
    }
}
