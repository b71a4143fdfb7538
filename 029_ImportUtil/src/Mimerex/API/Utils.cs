using System;

namespace Mimerex.API.Utils
{
    /// <summary>
    /// Where the library writes its report, line by line, in colours.
    /// </summary>
    public interface IFormattedTextWriter
    {
        void ResetColor();
        void SetTextColor(ConsoleColor color);
        void WriteLine(string value);
    }
}
