using System;
using Microsoft.Data.SqlClient;

namespace Mimerex
{
    public class GarteMex
    {
        public const string CurrentGarteMex = "111sp1";
        public const string CurrentMimerexVersion = "MIMEREX 11.1 SP1";
        public static bool CheckDbVersion(SqlConnection con, out string errMsg)
        {
            string r = "";
            using (SqlCommand cmd = new SqlCommand("SELECT * FROM tDb", con))
            using (SqlDataReader reader = cmd.ExecuteReader())
            {
                // Only the first row of tDb is read; with no row the version stays "". An
                // iDbVersion that is DBNull or not an int becomes 0, so it fails the check with
                // version "0".
                if (reader.Read())
                switch ((reader["iDbVersion"] as int?) ?? 0)
                {
                    case 100:
                        // Only when iDbVersion is 100 does the text Version column carry the
                        // version compared against CurrentGarteMex.
                        r = reader["Version"].ToString();
                        break;
                    default:
                        // Any other iDbVersion is shown as its number, e.g. 99 gives "99", which
                        // can never equal "111sp1" and so always fails the check.
                        r = string.Format("{0}", (reader["iDbVersion"] as int?) ?? 0);
                        break;
                }
            }
            if (r != CurrentGarteMex)
            {
                errMsg = string.Format("Error: Database is version {0}, program requires version {1}", r, CurrentGarteMex);
                return false;
            }
            errMsg = "";
            return true;
        }
    }
}
