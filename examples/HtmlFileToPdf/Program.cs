using System;

namespace HtmlFileToPdf
{
    /// <summary>
    /// Example: converts an HTML file to a PDF of the same name beside it (HtmlToPdfDorsator.MainClass).
    /// Argument: file.html
    /// </summary>
    static class Program
    {
        static int Main(string[] args)
        {
            if (args.Length < 1)
            {
                Console.WriteLine("usage: HtmlFileToPdf.exe file.html");
                return 2;
            }
            var result = HtmlToPdfDorsator.MainClass.Run(args[0]);
            Console.WriteLine(result == 1 ? "Written: " + System.IO.Path.ChangeExtension(args[0], ".pdf") : "Conversion failed");
            return result == 1 ? 0 : 1;
        }
    }
}
