using System;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using STATUS.Processors;

namespace STATUS
{
    /// <summary>The loaded inspection data: a CSV file with a header line and the columns ActualSize
    /// (flaw size), Amplitude (signal response, or 1/0 for hit/miss) and Noise (noise values).</summary>
    public static class Model
    {
        public static string FileName;
        public static DataTable Data;
        public static DataTable DataNoise;
        public static ProcessorDataList SourceData;
        /// <summary>Whether the report ends with the inspection data.</summary>
        public static bool OutputData;

        public static void Load(string fileName)
        {
            var lines = File.ReadAllLines(fileName).Where(line => line.Trim().Length > 0).ToArray();
            var table = new DataTable(Path.GetFileNameWithoutExtension(fileName));
            foreach (var name in lines[0].Split(','))
                table.Columns.Add(name.Trim(), typeof(double));
            foreach (var line in lines.Skip(1))
                table.Rows.Add(line.Split(',').Select(cell => cell.Trim().Length == 0 ? (object)DBNull.Value : double.Parse(cell, CultureInfo.InvariantCulture)).ToArray());

            var sourceData = new ProcessorDataList();
            foreach (DataRow row in table.Rows)
                sourceData.Add(new ProcessorDataItem { ActualSize = (double)row["ActualSize"], Amplitude = (double)row["Amplitude"] });

            FileName = fileName;
            Data = DataNoise = table;
            SourceData = sourceData;
        }
    }
}

namespace STATUS.Grid.Controls
{
    public static class Model
    {
        /// <summary>Confidence in percent.</summary>
        public static double Gama = 95;
    }
}
