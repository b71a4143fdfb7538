// Part of the SelectPdf and GemBox stand-ins (this one file is built into both): PDFsharp finds no
// fonts of its own outside Windows, so fontconfig's fc-match names a TrueType file (the kind PDFsharp
// embeds) for each family and style. The standard PDF names Helvetica, Times and Courier come out as
// their metric-compatible system faces.
using System.Diagnostics;
using System.IO;
using PdfSharp.Fonts;

internal sealed class FontConfigResolver : IFontResolver
{
    /// <summary>Makes this PDFsharp's font resolver, unless one is set already.</summary>
    internal static void Install()
    {
        if (GlobalFontSettings.FontResolver == null) GlobalFontSettings.FontResolver = new FontConfigResolver();
    }

    public FontResolverInfo ResolveTypeface(string familyName, bool bold, bool italic)
    {
        var pattern = familyName + ":fontformat=TrueType" + (bold ? ":bold" : "") + (italic ? ":italic" : "");
        var start = new ProcessStartInfo("fc-match", "-f %{file} \"" + pattern + "\"") { UseShellExecute = false, RedirectStandardOutput = true };
        using (var process = Process.Start(start))
        {
            var file = process.StandardOutput.ReadToEnd().Trim();
            process.WaitForExit();
            return File.Exists(file) ? new FontResolverInfo(file) : null;
        }
    }

    public byte[] GetFont(string faceName) => File.ReadAllBytes(faceName);
}
