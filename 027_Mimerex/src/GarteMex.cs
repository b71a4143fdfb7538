/*
 * Checks that a database matches this program's version by reading the first row of tDb and
 * comparing the version it finds with CurrentGarteMex, returning false with an error message on
 * mismatch.
 */
using Microsoft.Data.SqlClient;

namespace Mimerex
{
    public class GarteMex
    {
        public const string CurrentGarteMex = "111sp1";

        public const string CurrentMimerexVersion = "MIMEREX 11.1 SP1";

        /// <summary>
        /// The connection must already be open for ExecuteReader to run, and only the first row of
        /// tDb is read.
        /// </summary>
        public static bool CheckDbVersion(SqlConnection con, out string errMsg)
        {
            int iDbVersion;
            string sVersion = "";

            string sQuery = $"SELECT * FROM tDb";

            using (SqlCommand oCmd = new SqlCommand(sQuery, con))
            using (SqlDataReader dr = oCmd.ExecuteReader())
            {
                // If tDb returns no row, the version stays "".
                if (dr.Read())
                {
                    // A NULL or non-int iDbVersion becomes 0.
                    iDbVersion = (dr["iDbVersion"] as int?).GetValueOrDefault();

                    // Only 100 defers to the Version text column; any other number becomes its
                    // digits, so 95 yields "95" and fails the later check.
                    if(iDbVersion == 100)
                        sVersion = dr["Version"].ToString();
                    else 
                        sVersion = $"{iDbVersion}";
                }
            }


            // The comparison is exact and case-sensitive, so an empty version from a missing row
            // also fails here.
            if (sVersion != GarteMex.CurrentGarteMex)
            {
                errMsg = $"Error: Database is version {sVersion}, program requires version {GarteMex.CurrentGarteMex}";
                return false;
            }

            errMsg = "";
            return true;
        }
    }
}
