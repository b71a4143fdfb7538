/*
 * Parses a licence string and checks it against the product. Its number must be one of
 * ProductInfo.Codes. A licence whose major version is too old is then rejected unless its kind is
 * None: the first code must reach the current major version, while other codes need at least 26.
 */
using System;

internal sealed class LicenseValidator
{
	public static OrderRecord ParseVersion(string text)
	{
		OrderRecord record = new LicenseParser().Parse(text);
		bool known = false;
		foreach (string code in ProductInfo.Codes)
		{
			if (record.Number() == code)
			{
				known = true;
				break;
			}
		}
		if (!known)
		{
			throw new Exception(StringTable.GetString(-1703360592));
		}
		bool otherProduct = record.Number() != ProductInfo.Codes[0];
		int licensedMajor = GetMajorVersion(record.Clerk());
		int currentMajor = GetMajorVersion(StringTable.GetString(-1703360684));
		if (!otherProduct && licensedMajor < currentMajor || otherProduct && licensedMajor < 26)
		{
			if (record.Kind() != RecordKind.None)
			{
				throw new Exception(StringTable.GetString(-1703360671));
			}
		}
		return record;
	}

	private static int GetMajorVersion(string version)
	{
		// The major version is the text before the first dot, or the whole string; "12.3" gives
		// 12, and non-digit text makes int.Parse throw.
		int dot = version.IndexOf('.');
		if (dot < 0)
		{
			return int.Parse(version);
		}
		return int.Parse(version.Substring(0, dot));
	}
}
