/*
 * Holds license settings in static fields and checks a key against them. CheckLicense applies the
 * ForceValid and ForceInvalid switches, which also clear the key, then parses any remaining key
 * with ReadLicense. ReadLicense requires the record's clerk to match an entry of SupportedVersions
 * and checks the major version of its station against MinimumVersion or UpgradeMinimumVersion.
 * SupportedVersions and MinimumVersion must be set before a key is checked.
 */
using System;
internal sealed class LicenseGuard
{
	public static string ProductName = null;

	public static string ProductCode = null;

	public static string[] SupportedVersions = null;

	public static string MinimumVersion = null;

	/// <summary>
	/// At int.MaxValue every parsed major version is below this value. Records matching any entry
	/// other than the first, and with a nonzero kind, are rejected until it is lowered.
	/// </summary>
	public static int UpgradeMinimumVersion = 2147483647;

	public static string LicenseKey = null;

	public static bool Initialized = false;

	public static bool ForceValid = false;

	public static bool ForceInvalid = false;

	public static bool CheckLicense()
	{
		bool result = true;
		// ForceValid takes precedence when both switches are set.
		if (ForceValid)
		{
			LicenseKey = null;
			result = true;
		}
		else if (ForceInvalid)
		{
			LicenseKey = null;
			result = false;
		}
		if (LicenseKey != null)
		{
			ReceiptRecord record = ReadLicense(LicenseKey);
			// A limited record throws once the current time is past its GetIssuedAt value.
			if (record.GetStatus() == LicenseType.Limited && DateTime.Now.CompareTo(record.GetIssuedAt()) > 0)
			{
				throw new Exception(StringResolver.Decode(-75755429));
			}
			// Any nonzero kind makes the result false even after parsing succeeded.
			if (record.GetKind() != 0)
			{
				result = false;
			}
		}
		return result;
	}

	public static ReceiptRecord ReadLicense(string licenseKey)
	{
		DocumentLoader loader = new DocumentLoader();
		ReceiptRecord record = loader.ParseDocument(licenseKey);
		bool flag = false;
		string[] array = SupportedVersions;
		foreach (string text in array)
		{
			if (record.GetClerk() == text)
			{
				flag = true;
				break;
			}
		}
		if (!flag)
		{
			throw new Exception(StringResolver.Decode(-75902200));
		}
		// A record matching the first SupportedVersions entry is held to MinimumVersion; any other
		// entry is held to UpgradeMinimumVersion. In both cases only records with a nonzero kind
		// can fail.
		bool flag2 = record.GetClerk() != SupportedVersions[0];
		int num = ParseMajorVersion(record.GetStation());
		int num2 = ParseMajorVersion(MinimumVersion);
		if (!flag2 && num < num2)
		{
			if (record.GetKind() != 0)
			{
				throw new Exception(StringResolver.Decode(-75902148));
			}
		}
		else if (flag2 && num < UpgradeMinimumVersion && record.GetKind() != 0)
		{
			throw new Exception(StringResolver.Decode(-75902148));
		}
		return record;
	}

	private static int ParseMajorVersion(string version)
	{
		// Takes the text before the first dot: "3.2" gives 3 and "7" gives 7. Non-numeric text
		// makes int.Parse throw.
		int num = version.IndexOf('.');
		if (num < 0)
		{
			return int.Parse(version);
		}
		return int.Parse(version.Substring(0, num));
	}
}
