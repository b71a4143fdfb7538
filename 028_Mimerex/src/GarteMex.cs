/*
 * Checks that the database matches the version this program is built for. It reads the first row
 * of tDb and turns it into a version string, then compares that string with CurrentGarteMex. On a
 * mismatch it returns false with an error message.
 */
using System;
using System.Collections.Generic;
using Microsoft.Data.SqlClient;

namespace Mimerex
{
  /// <summary>
  /// Database version checker
  /// </summary>
  public class GarteMex
  {
    /// <summary>
    /// Database version (can be "100", "111sp1" or other)
    /// </summary>
    public const string CurrentGarteMex = "111sp1";
    /// <summary>
    /// Version of Mimerex
    /// </summary>
    public const string CurrentMimerexVersion = "MIMEREX 11.1 SP1";

    /// <summary>
    /// Check database version
    /// </summary>
    public static bool CheckDbVersion(SqlConnection con, out string errMsg)
    {
      // If tDb has no rows this stays empty, so the check fails.
      string actualDbVersion = "";
      using (SqlCommand cmd = new SqlCommand("SELECT * FROM tDb", con))
      {
        using (var reader = cmd.ExecuteReader())
        {
          if (reader.Read())
          {
            // A null or non-int value becomes 0 and gives "0".
            int iDbVersion = (reader["iDbVersion"] as int?).GetValueOrDefault();
            // With iDbVersion 100, the text Version column holds the real version. A plain number
            // like 111 gives "111", which never equals "111sp1".
            if (iDbVersion == 100)
            {
              actualDbVersion = reader["Version"].ToString();
            }
            else
            {
              actualDbVersion = string.Format("{0}", iDbVersion);
            }
          }
        }
      }
      if (actualDbVersion != GarteMex.CurrentGarteMex)
      {
        errMsg = string.Format("Error: Database is version {0}, program requires version {1}",
          actualDbVersion, GarteMex.CurrentGarteMex);
        return false;
      }

      errMsg = "";
      return true;
    }

  }
}
