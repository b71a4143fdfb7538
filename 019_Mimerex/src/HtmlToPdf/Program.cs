/*
 * Program is the entry point. It first parses the arguments into the static fields Input and
 * PageSettings, then builds a converter from those settings and converts the input file.
 * ParseCmdLine has to run first, because the converter constructor reads PageSettings. The exit
 * code is 0 on success. It is 1 when the arguments are rejected, after the error is printed in red
 * and the help text is shown. It is 2 when Convert throws.
 */
using System;
using Mimerex.HtmlToPdf;

namespace Mimerex.HtmlToPdf
{
    /// <summary>
    /// Returns codes.
    /// </summary>
    public enum ReturnCode { Success = 0, ErrorBadParams = 1, ErrorDuringConversion = 2 };

    /// <summary>
    /// The application takes html file and converts it to pdf file. 
    /// </summary>
    class Program
    {

        /// <summary>
        /// Command line
        /// </summary>
        static CmdLine CmdLine = new CmdLine();

        /// <summary>
        /// Input HTML file.
        /// </summary>
        static string Input = string.Empty;

        /// <summary>
        /// Settings for page.
        /// </summary>
        static PageSettings PageSettings;

        #region Help
        /// <summary>
        /// Prints help message
        /// </summary>
        private static void ShowHelp()
        {
            Console.WriteLine(
@"
HELP:
=====
HtmlToPdf - Converts HTML file to PDF. Output is saved into temp folder.

Syntax: 
-------
HtmlToPdf.exe /input <HTML file> [/PageSettings <settings>]

Parameters:
-----------
  /input <HTML file>        - HTML file to convert
  /PageSettings <settings>  - page layout settings
");
        }
        #endregion

        /// <summary>
        /// Writes exception to console.
        /// </summary>
        private static void WriteRedLine(string str)
        {
            // Resets the colour after writing, so later console output is not red.
            Console.ForegroundColor = ConsoleColor.Red;
            Console.WriteLine(str);
            Console.ResetColor();
        }

        #region Main
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        static int Main(string[] args)
        {
            // Returns exit code 1 before any converter is created.
            if (! ParseCmdLine(args))
            {
                return (int)ReturnCode.ErrorBadParams;
            }

            // create converter
            var converter = new HtmlToPdfConverter(PageSettings);

            Console.WriteLine("Generating PDF file.\nDO NOT close this window.");

            try
            {
                // convert to pdf
                converter.Convert(Input);
                return (int)ReturnCode.Success;
            }
            catch (Exception e)
            {
                // Only the exception message is printed before exit code 2 is returned.
                WriteRedLine(e.Message);
                return (int)ReturnCode.ErrorDuringConversion;
            }
        }
        #endregion

        /// <summary>
        /// Parse command line
        /// </summary>
        static bool ParseCmdLine(string[] args)
        {
            try
            {
                // This catch handles CmdLineException for unknown, repeated or unbound tokens, and
                // any other exception raised during parsing.
                CmdLine.Parse(args);
            }
            catch (Exception e)
            {
                WriteRedLine(e.Message);
                ShowHelp();

                return false;
            }

            // IsPresent is true only if the "/input" flag appeared in the arguments.
            if (!CmdLine[CmdParam.Input].IsPresent)
            {
                WriteRedLine($"Error: Missing or bad parameter '{CmdLine[CmdParam.Input].Name}'");
                ShowHelp();
                return false;
            }

            Input = CmdLine[CmdParam.Input].Value;

            if (CmdLine[CmdParam.PageSettings].IsPresent)
            {
                // A Value is null when the flag is the last token or is followed directly by
                // another option.
                if (CmdLine[CmdParam.PageSettings].Value == null)
                {
                    WriteRedLine($"Error: Parameter '{CmdLine[CmdParam.PageSettings].Name}' needs value");
                    ShowHelp();

                    return false;
                }

                // Takes a settings string such as "Margins=5,5,10,10;PageNumbering=1".
                PageSettings = new PageSettings(CmdLine[CmdParam.PageSettings].Value);
            }
            else
            {
                // Without the flag, the default margins, Portrait orientation and no page
                // numbering are used.
                PageSettings = new PageSettings();
            }

            return true;
        }
    }

    /// <summary>
    /// The numeric values are the ids that the derived CmdLine registers, Input as 0 and
    /// PageSettings as 1; Count is not registered.
    /// </summary>
    public enum CmdParam
    {
        Input,
        PageSettings,

        Count
    }
}
