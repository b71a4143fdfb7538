/*
 * Sends the import library's text output to the console, mapping color requests onto
 * Console.ForegroundColor and ResetColor.
 */
using Mimerex.API.Utils;
using System;

namespace ImportUtil
{
    class FormattedTextWriter : IFormattedTextWriter
    {
        public void ResetColor() => Console.ResetColor();

        public void SetTextColor(ConsoleColor color) => Console.ForegroundColor = color;

        public void WriteLine(string value) => Console.WriteLine(value);
    }
}
