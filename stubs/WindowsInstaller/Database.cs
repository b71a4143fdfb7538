// Stands in for the Windows Installer database of Microsoft.Deployment.WindowsInstaller, whose msi.dll
// exists only on Windows: only the members the callers use. msiinfo (Debian package msitools) exports
// the table a query names; a query of the form SELECT `Column` FROM `Table` WHERE `Column` = 'value'
// is answered from it.
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace Microsoft.Deployment.WindowsInstaller
{
    public class Database : IDisposable
    {
        private readonly string filePath;

        public Database(string filePath)
        {
            // A Windows path as the callers write it: msiinfo is given the same file with this system's separators.
            this.filePath = filePath.Replace('\\', Path.DirectorySeparatorChar);
        }

        /// <summary>The first row's value of the selected column; null when no row matches.</summary>
        public object ExecuteScalar(string sql)
        {
            var query = Regex.Match(sql, @"^\s*SELECT\s+`?(\w+)`?\s+FROM\s+`?(\w+)`?\s+WHERE\s+`?(\w+)`?\s*=\s*'([^']*)'\s*$", RegexOptions.IgnoreCase);
            if (!query.Success)
                throw new NotSupportedException("Query not supported: " + sql);

            // The export is the table's column names, their types, the table's name and key, then a line per row.
            var lines = Export(query.Groups[2].Value);
            var columns = lines[0].Split('\t').ToList();
            int selected = columns.IndexOf(query.Groups[1].Value), compared = columns.IndexOf(query.Groups[3].Value);
            return lines.Skip(3).Select(line => line.Split('\t')).FirstOrDefault(row => row[compared] == query.Groups[4].Value)?[selected];
        }

        private string[] Export(string table)
        {
            var start = new ProcessStartInfo("msiinfo", $"export \"{filePath}\" {table}")
            {
                UseShellExecute = false,
                RedirectStandardOutput = true,
                RedirectStandardError = true
            };
            using (var msiinfo = Process.Start(start))
            {
                var output = msiinfo.StandardOutput.ReadToEnd();
                var error = msiinfo.StandardError.ReadToEnd();
                msiinfo.WaitForExit();
                if (msiinfo.ExitCode != 0)
                    throw new InvalidOperationException($"msiinfo could not read {table} of {filePath}: {error}");
                return output.Split(new[] { "\r\n", "\n" }, StringSplitOptions.RemoveEmptyEntries);
            }
        }

        public void Dispose() { }
    }
}
