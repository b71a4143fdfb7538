/*
 * Reads the version recorded in the first row of table tDb on an already open connection and
 * compares it with the version this program requires, returning false with an error message on a
 * mismatch.
 */
using System;
using Microsoft.Data.SqlClient;
//
// Utility to support MIMEREX v11.2 Db
//
namespace Mimerex
{
    public class GarteMex
    {
        /// <summary>
        /// The database version must equal this text exactly for CheckDbVersion to pass.
        /// </summary>
        public const string CurrentGarteMex = "112";
        public const string CurrentMimerexVersion = "MIMEREX 11.2";

        // Checks database version
        public static bool CheckDbVersion(SqlConnection con, out string errMsg)
        {
            string strDbVer = "";
            string sSql = "SELECT * FROM tDb";
            using (SqlCommand oCmd = new SqlCommand(sSql, con))
            using (SqlDataReader oRdr = oCmd.ExecuteReader())
            {
                // Only the first row of tDb is read; with no row the version stays "".
                if (oRdr.Read())
                {
                    // A NULL or non-integer value becomes 0, so the version reads "0" and the
                    // check fails.
                    int iDbVersion = (oRdr["iDbVersion"] as int?) ?? 0;
                    // A value of 100 means the real version is taken as text from the Version
                    // column.
                    if (iDbVersion == 100)
                        strDbVer = oRdr["Version"].ToString();
                    else
                        strDbVer = string.Format("{0}", iDbVersion);
                }
            }
            // This is an exact, case-sensitive string match, so "112" passes but "112.0" or an
            // empty version fails.
            if (strDbVer != CurrentGarteMex)
            {
                errMsg = string.Format(
                    "Error: Database is version {0}, program requires version {1}", 
                    strDbVer, CurrentGarteMex);
                return false;
            }
            errMsg = "";
            return true;
        }
    }
 }
