/*
 * Registers every ImportUtil switch name with the base parser under its CmdParam number, so Parse
 * recognises forms such as "-input" or "/force". Registering a name or number twice throws
 * InvalidOperationException.
 */
using Mimerex;

namespace ImportUtil
{
    internal class CmdLine : Mimerex.CmdLine
    {
        public CmdLine()
        {
            AddParam("h", (int)CmdParam.HelpShort);
            AddParam("help", (int)CmdParam.Help);

            AddParam("input", (int)CmdParam.Input);
            AddParam("conn", (int)CmdParam.Conn);
            AddParam("server", (int)CmdParam.Server);
            AddParam("db", (int)CmdParam.Db);
            AddParam("keyfields", (int)CmdParam.Keyfields);
            AddParam("datetimeformat", (int)CmdParam.DateTimeFormat);
            AddParam("class", (int)CmdParam.Class);
            AddParam("import", (int)CmdParam.Import);
            AddParam("force", (int)CmdParam.Force);
            AddParam("scrapped", (int)CmdParam.Scrapped);
            AddParam("parentnodeid", (int)CmdParam.ParentNodeId);
            AddParam("separator", (int)CmdParam.Separator);
        }

        /// <summary>
        /// Hides the base int indexer so callers index by CmdParam. A value that was never
        /// registered, such as Count, throws KeyNotFoundException from the dictionary.
        /// </summary>
        new public Mimerex.CmdLine.CmdLineParameter this[CmdParam cmdParam]
        {
            get { return base[(int)cmdParam]; }
        }
    }
}
