using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace Mimerex.Global
{
    /// <summary>
    /// Writes a CSV file (RFC 4180: comma-separated, UTF-8): a header line, then one line per record.
    /// A cell holding a comma, a quote or a line break is quoted, its quotes doubled.
    /// </summary>
    public class CsvWriter : IDisposable
    {
        private readonly StreamWriter _Writer;

        public CsvWriter(string path)
        {
            _Writer = new StreamWriter(path, false, Encoding.UTF8);
        }

        public void WriteHeaders(List<string> headers)
        {
            WriteCells(headers);
        }

        public void WriteCells(List<string> cells)
        {
            _Writer.Write(string.Join(",", cells.Select(Quote)) + "\r\n");
        }

        private static string Quote(string cell)
        {
            return cell.IndexOfAny(new[] { ',', '"', '\r', '\n' }) < 0 ? cell : "\"" + cell.Replace("\"", "\"\"") + "\"";
        }

        public void Close()
        {
            _Writer.Close();
        }

        public void Dispose()
        {
            _Writer.Dispose();
        }
    }
}
