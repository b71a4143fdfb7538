/*
 * Command-line entry point that validates the switches, checks the database version and locale,
 * and then draws the node's relation diagram in Visio. The startup connection serves only these
 * checks and is closed before drawing; NodeRelations opens its own connection from the same
 * string. Exit code 3 means a wrong argument count or unparsable arguments, 1 means any later
 * failure, and 0 means success.
 */
using System;
using Microsoft.Data.SqlClient;
using System.Globalization;
using System.Threading;
using Mimerex.GenerateNodeRelationshipDiagram.CommandLine;
using System.Runtime.InteropServices;
using System.Data.SqlTypes;

namespace Mimerex.GenerateNodeRelationshipDiagram
{
    class Program
    {
        static int nodeId = 0;
        /// <summary>
        /// Parameters are read through the CmdParam indexer after Parse has filled them.
        /// </summary>
        static CmdLine CmdLine = new CmdLine();
        static SqlConnection con;
        static string ConStr;
       
        private static void ShowHelp()
        {
            Console.WriteLine(
@"
HELP:
=====
Syntax: 
-------
GenerateNodeRelationshipDiagram.exe (/conn <conn. string>) (/nodeId <number>)

Params:
-------

 /Conn <conn. string> - MIMEREX Asset database connection string (see note).
 /Mode <mode>         - Mode value can be one of the folowing values:
                        ImpactDiagram - diagram for ""impact"" analysis
                        ContextDiagram - diagram for ""context"" analysis
                        Note: default is the ""impact"" diagram.
 /NodeId <number>     - Object ID in database
  
Note:
-----
Connection string is something like:
Data Source=.\sqlexpress;Initial Catalog=mimerex;Integrated Security=True;TrustServerCertificate=True
");
        }

        private static void WriteRedLine(string str)
        {
            Console.ForegroundColor = ConsoleColor.Red;
            Console.WriteLine(str);
            Console.ResetColor();
        }

        static int Main(string[] args)
        {
            // Fewer than four arguments cannot hold both required switches with their values, as
            // in /conn <string> /nodeid 5.
            if (args.Length < 4)
            {
                WriteRedLine("Program with bad params count!");
                ShowHelp();
                return 3;
            }

            try
            {
                //Parse from command line
                CmdLine.Parse(args);
            }
            catch (Exception ex)
            {
                WriteRedLine(ex.Message);
                ShowHelp();
                return 3;
            }

            //nodeId
            if (!CmdLine[CmdParam.NodeId].IsPresent)
            {
                WriteRedLine(string.Format("Error: Missing or bad parameter '{0}'", CmdLine[CmdParam.NodeId].Name));
                ShowHelp();
                return 1;
            }
            nodeId = Convert.ToInt32(CmdLine[CmdParam.NodeId].Value);

            //conn
            if (!CmdLine[CmdParam.Conn].IsPresent)
            {
                WriteRedLine(string.Format("Error: Missing parameter '{0}'", CmdLine[CmdParam.Conn].Name));
                ShowHelp();
                return 1;
            }

            var mode = NodeRelations.Mode.ImpactDiagram;
            // Mode is optional and is matched case-insensitively against the enum names; without
            // it the impact diagram is drawn.
            if (CmdLine[CmdParam.Mode].IsPresent)
            {
                var sMode = CmdLine[CmdParam.Mode].Value;
                if (sMode == null)
                {
                    WriteRedLine(string.Format("Error: Missing value for parameter '{0}'", CmdLine[CmdParam.Mode].Name));
                    ShowHelp();
                    return 1;
                }
                switch (sMode.ToLower())
                {
                    case "contextdiagram":
                        mode = NodeRelations.Mode.ContextDiagram;
                        break;
                    case "impactdiagram":
                        mode = NodeRelations.Mode.ImpactDiagram;
                        break;
                    default:
                        WriteRedLine("Error: unknown value '" + sMode + "' for parameter 'mode'");
                        ShowHelp();
                        return 1;
                }
            }

            //Check connection	
            try
            {
                ConStr = CmdLine[CmdParam.Conn].Value;
                con = new SqlConnection(ConStr);

                //Open databaze
                con.Open();
                // The version check runs before any other query, so a database of another version
                // is rejected before tDb is read for its locale.
                if (!GarteMex.CheckDbVersion(con, out string errMsg))
                {
                    WriteRedLine(errMsg);
                    return 1;
                }

                //Find LocaleId
                using (SqlCommand cmd = new SqlCommand("SELECT iDbLocaleId FROM tDb", con))
                {
                    // iDbLocaleId is read as a culture identifier and applied to both cultures of
                    // the thread, so the resource strings used for shape labels follow the
                    // database locale.
                    int locale = (int)cmd.ExecuteScalar();
                    Thread.CurrentThread.CurrentCulture = new CultureInfo(locale);
                    Thread.CurrentThread.CurrentUICulture = new CultureInfo(locale);
                }
            }
            catch (Exception e)
            {
                WriteRedLine(e.ToString());
                return 1;
            }
            finally
            {
                if (con != null)
                    con.Close();
            }

            try
            {
                // The base directory is where the custom stencil file is looked up.
                var dw = new ProcessFlowDrawer(AppDomain.CurrentDomain.BaseDirectory);
                // For each relation both end shapes are dropped before connecting, because
                // ConnectObjects needs to find them; layout runs once after all relations are
                // drawn.
                foreach (var rel in new NodeRelations(ConStr, nodeId, mode))
                {
                    dw.DropBeginNodeShape(rel);
                    dw.DropEndNodeShape(rel);
                    dw.ConnectObjects(rel);
                }
                dw.PageLayout();
            }
            catch (SqlException e)
            {
                WriteRedLine("Error: " + e.Message);
                return 1;
            }
            catch (COMException)
            {
                WriteRedLine("Error: Microsoft Visio is missing!");
                return 1;
            }
            catch (Exception e)
            {
                WriteRedLine(e.ToString());
                return 1;
            }

            return 0;
        }
    }
}
