/// <summary>
/// Recognizes two fixed names. For the first of them, TryCreate builds an ObjectList2 of the key
/// names from KeyNameTable. Every other input, including null, gives null.
/// </summary>
internal static class ValueHelpers
{
	public static bool IsSpecialValue(string a)
	{
		if (a == null)
		{
			return false;
		}
		// Null returns false, and a match with either name returns true.
		if (a == StringResolver.Decode(-75588881))
		{
			return true;
		}
		return a == StringResolver.Decode(-75588874);
	}

	internal static object TryCreate(string a)
	{
		if (a != null && a == StringResolver.Decode(-75588881))
		{
			return new ObjectList2(KeyNameTable.GetKeyNames());
		}
		return null;
	}
}
