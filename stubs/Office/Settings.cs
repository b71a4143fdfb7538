// Part of the Office stand-in: where it keeps its files. The folders are read from the registry
// key HKEY_CURRENT_USER\Software\OfficeStandIn (values MailStore, Outbox, Documents), as Office
// keeps its own settings there; without them they lie under the user's local application data
// (~/.local/share/OfficeStandIn/...).
using System;
using System.IO;
using System.Net;
using System.Windows.Forms;
using Microsoft.Win32;

namespace OfficeStandIn
{
    internal static class Settings
    {
        /// <summary>The mailbox: a folder tree of .eml and .msg files.</summary>
        public static string MailStore => Folder("MailStore");

        /// <summary>New mails that are sent, saved or displayed are written here.</summary>
        public static string Outbox => Folder("Outbox");

        /// <summary>Documents that a visible Word or Excel shows.</summary>
        public static string DocumentsFolder => Folder("Documents");

        private static string Folder(string name)
        {
            string path = Registry.GetValue(@"HKEY_CURRENT_USER\Software\OfficeStandIn", name, null) as string;
            if (string.IsNullOrEmpty(path))
                path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "OfficeStandIn", name);
            return Directory.CreateDirectory(path).FullName;
        }

        /// <summary>The clipboard's HTML fragment, or its text as HTML.</summary>
        public static string ClipboardHtml()
        {
            string html = Clipboard.GetText(TextDataFormat.Html);
            if (!string.IsNullOrEmpty(html))
            {
                int start = html.IndexOf("<html", StringComparison.OrdinalIgnoreCase);
                return start >= 0 ? html.Substring(start) : html;
            }
            return "<html><body><pre>" + WebUtility.HtmlEncode(Clipboard.GetText()) + "</pre></body></html>";
        }
    }
}
