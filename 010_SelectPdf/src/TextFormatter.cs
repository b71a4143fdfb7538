/// <summary>
/// Builds strings by joining input text with fixed StringTable fragments, sometimes after
/// PathParser.Parse splits base64 data using a password. FormatKeyId and FormatFingerprint first
/// reject null or empty inputs, then accept only a parse result whose syk() is 2 and use the wme
/// text of syk(1). Failures raise RecordException: code 101 for missing data, 102 for a missing
/// password or a rejected parse, and 104 for a bad count.
/// </summary>
internal sealed class TextFormatter
{
    public static string FormatWithCount(string value, int count)
    {
        // A positive count is placed between two fragments, and -1 appends a fixed fragment. Zero
        // and any other negative value throw with code 104.
        if (count > 0)
        {
            return value + StringTable.qdu(-1703258363) + count.ToString() + StringTable.qdu(-1703258339);
        }

        if (count == -1)
        {
            return value + StringTable.qdu(-1702894992);
        }

        // Reached only when count is 0 or a negative value other than -1.
        throw new RecordException(StringTable.qdu(-1702902491), 104);
    }

    public static string FormatKeyId(string base64Data, string pass)
    {
        // Data is checked before the password, so when both are empty the data error (code 101) is
        // the one raised.
        CheckKeyIdData(base64Data);
        CheckKeyIdPassword(pass);
        PathBuilder parsed = PathParser.Parse(base64Data, pass);
        if (parsed.syk() != 2)
        {
            throw new RecordException(StringTable.qdu(-1702895103), 102);
        }

        return StringTable.qdu(-1703237276) + parsed.syk(1).wme();
    }

    public static string FormatFingerprint(string base64Data, string pass)
    {
        CheckFingerprintData(base64Data);
        CheckFingerprintPassword(pass);
        PathBuilder parsed = PathParser.Parse(base64Data, pass);
        if (parsed.syk() != 2)
        {
            throw new RecordException(StringTable.qdu(-1702895067), 102);
        }

        return StringTable.qdu(-1702895139) + parsed.syk(1).wme();
    }

    public static string FormatUserId(string text, string name)
    {
        // The name is converted with XmlNameHelper.ToKebabCase before the fragments are added
        // around it.
        return text + StringTable.qdu(-1702895148) + XmlNameHelper.ToKebabCase(name) + StringTable.qdu(-1702895111);
    }

    public static string FormatSignature(string name, string base64Data, string pass, string value)
    {
        // Unlike FormatKeyId and FormatFingerprint, this method runs no empty-input checks before
        // parsing.
        PathBuilder parsed = PathParser.Parse(base64Data, pass);
        if (parsed.syk() != 2)
        {
            throw new RecordException(StringTable.qdu(-1702895120), 102);
        }

        return name + StringTable.qdu(-1703258363) + parsed.syk(1).wme() + StringTable.qdu(-1703010467) + value + StringTable.qdu(-1702895111);
    }

    private static void CheckFingerprintData(string x0)
    {
        if (x0 == null || x0.Length == 0)
        {
            throw new RecordException(StringTable.qdu(-1702895192), 101);
        }
    }

    private static void CheckFingerprintPassword(string x0)
    {
        if (x0 == null || x0.Length == 0)
        {
            throw new RecordException(StringTable.qdu(-1702895284), 102);
        }
    }

    private static void CheckKeyIdData(string base64Data)
    {
        if (base64Data == null || base64Data.Length == 0)
        {
            throw new RecordException(StringTable.qdu(-1702895255), 101);
        }
    }

    private static void CheckKeyIdPassword(string x0)
    {
        if (x0 == null || x0.Length == 0)
        {
            throw new RecordException(StringTable.qdu(-1702895351), 102);
        }
    }
}
