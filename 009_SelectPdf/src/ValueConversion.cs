/// <summary>
/// Converts a boxed sbyte, short, int or double to an int or a double and returns false, with the
/// value set to 0, for any other type or null. A double is truncated toward zero when converted to
/// int, so 2.9 gives 2 and -2.9 gives -2.
/// </summary>
internal static class ValueConversion
{
	public static bool TryGetInt(object coll, out int value)
	{
		object tmp = coll;
		if(tmp is sbyte)
		{
			value = (sbyte)coll;
			return true;
		}
		else if (tmp is short)
		{
			value = (short)coll;
			return true;
		}
		else if (tmp is int)
		{
			value = (int)coll;
			return true;
		}
		else if (tmp is double)
		{
			value = (int)(double)coll;
			return true;
		}

		value = 0;
		return false;
	}

	public static bool TryGetDouble(object coll, out double value)
	{
		object tmp = coll;
		if(tmp is sbyte)
		{
			value = (sbyte)coll;
			return true;
		}
		else if (tmp is short)
		{
			value = (short)coll;
			return true;
		}
		else if (tmp is int)
		{
			value = (int)coll;
			return true;
		}
		else if (tmp is double)
		{
			value = (double)coll;
			return true;
		}

		value = 0;
		return false;
	}

	public static byte[] CopyBytes(byte[] src)
	{
		byte[] dst = src == null ? null : (byte[])src.Clone();

		return dst;
	}
}
