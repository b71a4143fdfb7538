/*
 * Reads the version stored in the first row of tDb over the caller's open connection, compares it
 * with the version this program requires, and reports any mismatch through errMsg.
 */
using System;
using System.Collections.Generic;
using Microsoft.Data.SqlClient;

namespace Mimerex
{
    public class GarteMex
    {
		public const string CurrentGarteMex="111sp1";
		public const string CurrentMimerexVersion="MIMEREX 11.1 SP1";

        //check database version
        public static bool CheckDbVersion(SqlConnection con, out string errMsg)
        {
			string sDbVersion = "";
            using (SqlCommand cmd = new SqlCommand("SELECT * FROM tDb", con))
            {
                using (SqlDataReader sqlRd = cmd.ExecuteReader())
                {
                    // With no row in tDb the version stays "".
                    if (sqlRd.Read())
                    {
						// A null or non-integer iDbVersion becomes 0, so the version compared is
						// "0".
						int DbVersion = (sqlRd["iDbVersion"] as int?).GetValueOrDefault();
						// Only 100 uses the text Version column; any other value, such as 95,
						// becomes "95".
						if(DbVersion == 100)
							sDbVersion = sqlRd["Version"].ToString();	// take string value if exists
						else
							sDbVersion = $"{DbVersion}";		// otherwise use number value
                    }
                }
            }
            // The comparison is exact and case-sensitive.
            if (sDbVersion != GarteMex.CurrentGarteMex)
            {
                errMsg = $"Error: Database is version {sDbVersion}, program requires version {GarteMex.CurrentGarteMex}";
				return false;
            }
			errMsg = "";
			return true;
        }
    }
}
