using Mimerex;

namespace Mimerex.HtmlToPdf
{
    /// <summary>
    /// Command Line params for the application
    /// </summary>
    class CmdLine : Mimerex.CmdLine
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public CmdLine()
        {
            AddParam("input", (int)CmdParam.Input);
            AddParam("pagesettings", (int)CmdParam.PageSettings);
        }

        public Mimerex.CmdLine.CmdLineParameter this[CmdParam cmdParam] => base[(int)cmdParam];
    }
}
