using System.IO;
using System.Linq;
using Mimerex.API.Utils;

namespace Mimerex.API.AM.Model
{
    /// <summary>
    /// What ImportCsv.Run reads, where it reports, and whether and how it stores.
    /// </summary>
    public class ImportCsvSettings
    {
        public Stream InputFile { get; set; }

        public string ConnectionString { get; set; }

        public string DbName { get; set; }

        public string ServerName { get; set; }

        public IFormattedTextWriter TextOutput { get; set; }

        /// <summary>Store the objects; otherwise they are only checked.</summary>
        public bool ImportToDb { get; set; }

        /// <summary>The format of date values in the file; they are stored as yyyy-MM-dd[ HH:mm:ss].</summary>
        public string DateTimeFormat { get; set; }

        /// <summary>The class (tblDict name) of the objects: found objects must be of it, new ones are made of it.</summary>
        public string ImportObjectKind { get; set; }

        /// <summary>Look for the objects among the disposed (scrapped) ones too.</summary>
        public bool IncludeScrapped { get; set; }

        /// <summary>Store the lines without errors even when others have errors.</summary>
        public bool SkipErrors { get; set; }

        public string Separator { get; set; }

        /// <summary>The node that new objects are made under; 0 is the top of the asset tree.</summary>
        public int ImportedObjectsParentId { get; set; }

        /// <summary>The columns that find an existing object, lower-case; none: every line is a new object.</summary>
        public string[] KeyFields { get; private set; } = new string[0];

        public void SetKeyFields(string[] keyFields)
        {
            KeyFields = keyFields?.Select(k => k.Trim()).ToArray() ?? new string[0];
        }
    }
}
