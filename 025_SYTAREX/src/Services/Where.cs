using System.Collections.Generic;

namespace SYTAREX.Services
{
    /// <summary>
    /// The parts of a SQL where clause; ToString joins them with AND.
    /// </summary>
    public class Where : List<string>
    {
        /// <summary>
        /// Empty parts are left out.
        /// </summary>
        public new void Add(string part)
        {
            if (!string.IsNullOrWhiteSpace(part))
                base.Add(part.Trim());
        }

        public override string ToString() => string.Join(" AND ", this);
    }
}
