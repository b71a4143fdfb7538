/*
 * Compares the database version recorded in tDb with the version this program requires, and
 * reports a mismatch through errMsg.
 */
using System;
using Microsoft.Data.SqlClient;

namespace Mimerex
{
	public class GarteMex
	{
		public const string CurrentGarteMex = "112";

		public const string CurrentMimerexVersion = "MIMEREX 11.2";

		public static bool CheckDbVersion(SqlConnection con, out string errMsg)
		{
			var version = "";
			using (var cmd = new SqlCommand("SELECT * FROM tDb", con))
			{
				using (var sqlReader = cmd.ExecuteReader())
				{
					// Only the first row of tDb is read; if the table is empty, the version stays "".
					if (sqlReader.Read())
					{
						// A missing or non-integer iDbVersion reads as 0. The value 100 defers to
						// the Version column, and any other value is the version itself, so
						// iDbVersion 112 passes.
						var iDbVersion = sqlReader["iDbVersion"] as int? ?? 0;
						if (iDbVersion == 100)
							version = sqlReader["Version"].ToString();
						else
							version = $"{iDbVersion}";
					}
				}

			}
			if (version != CurrentGarteMex)
			{
				errMsg = $"Error: Database is version {version}, program requires version {CurrentGarteMex}";
				return false;
			}

			errMsg = "";
			return true;
		}
	}
}
