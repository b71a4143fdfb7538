/*
 * Represents a named object written into a PDF, storing its path with certain characters replaced
 * by a formatted code of their numeric value. ToString adds a resolved prefix in front of the
 * path, and SetPath removes one leading prefix before escaping, so a name read back from its text
 * form does not gain a second prefix. Equality, hashing, both operator pairs and CompareTo all
 * look only at the escaped path. AttachTo fills an empty path from the writer's current sink name
 * before writing.
 */
using System;
using System.Diagnostics;

[Serializable]
internal sealed class ObjectUri : PdfObject , IComparable
{
    #region Private Members

    // Private members
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private static readonly char[] escapedChars;

	/// <summary>
	/// Stored and returned by accessors only; equality ignores it, as it ignores channelSink and
	/// isFrozen.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private PdfConformance2 context;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ColorMode2 channelSink;
    
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private string path = string.Empty;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool isFrozen = true;

    #endregion

    #region Constructors

    public ObjectUri()
	{
	}

	/// <summary>
	/// Null throws. Unlike SetPath, this constructor strips no leading prefix before escaping.
	/// </summary>
	public ObjectUri(string value)
	{
		if (value == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		path = EscapeAll(value);
	}

	#endregion

    #region Properties

    public PdfConformance2 GetContext()
	{
		return context;
	}

	public void SetContext(PdfConformance2 value)
	{
		context = value;
	}

	public ColorMode2 GetChannelSink()
	{
		return channelSink;
	}

	public void SetChannelSink(ColorMode2 value)
	{
		channelSink = value;
	}

	public bool GetIsFrozen()
	{
		return isFrozen;
	}

	public void SetIsFrozen(bool value)
	{
		isFrozen = value;
	}

	public string GetPath()
	{
		return path;
	}

	/// <summary>
	/// A value equal to the current path is ignored, and null or empty is stored as given without
	/// escaping. Otherwise a single leading prefix is removed and the rest is escaped.
	/// </summary>
	public void SetPath(string value)
	{
		if (value != path)
		{
			string text = value;
			if ((value != null) && (value.Length > 0))
			{
				text = value.Substring(0, 1) == StringResolver.Decode(-75671065) ? value.Substring(1) : value;
				path = EscapeAll(text);
            }
            else
            {
                path = text;
            }
		}
	}

    #endregion

    #region Private Methods

    /// <summary>
    /// Each pass also scans codes produced by earlier passes, so the array order matters if a code
    /// contains a later character.
    /// </summary>
    private static string EscapeAll(string text)
    {
        string str = text;
        foreach (char ch in escapedChars)
        {
			str = Escape(str, ch);
		}
		return str;
	}

	/// <summary>
	/// Replaces every occurrence of c, handing the format the character's numeric code, for example
	/// 32 for a space.
	/// </summary>
	private static string Escape(string text, char c)
	{
		return text.Replace(c.ToString(), string.Format(StringResolver.Decode(-75581526), (int) c));
	}

	#endregion

	#region Object Members

	public override string ToString()
	{
		return StringResolver.Decode(-75671065) + GetPath();
	}

	#endregion

	#region Equality Members

	public override bool Equals(object obj)
	{
		ObjectUri nameElement = obj as ObjectUri;
		if (nameElement == null)
		{
			return false;
		}
		return (nameElement.GetPath() == GetPath());
    }
    public override int GetHashCode()
    {
        return GetPath().GetHashCode();
    }
    /// <summary>
    /// Reference-equal operands, including two nulls, are equal. A right operand that is not an
    /// ObjectUri is never equal.
    /// </summary>
    public static bool operator ==(ObjectUri nameElementA, Object nameElementB)
    {
        if ((Object)nameElementA == nameElementB)
        {
            return true;
        }
        else if ((Object)nameElementA == null || (Object)nameElementB == null)
        {
            return false;
        }
        else
        {
            ObjectUri newNameElementB = (nameElementB as ObjectUri);

            if (newNameElementB == null)
            {
                return false;
            }
            else
            {
                return nameElementA.GetPath() == newNameElementB.GetPath();
            }
        }
    }
    public static bool operator !=(ObjectUri nameElementA, Object nameElementB)
    {
        return !(nameElementA == nameElementB);
    }
    /// <summary>
    /// Chosen over the object overload when both operands are statically ObjectUri; it gives the
    /// same results.
    /// </summary>
    public static bool operator ==(ObjectUri nameElementA, ObjectUri nameElementB)
    {
        bool retval = false;

        if ((Object)nameElementA == (Object)nameElementB)
        {
            retval = true;
        }
        else if ((Object)nameElementA == null || (Object)nameElementB == null)
        {
            retval = false;
        }
        else
        {
            retval = nameElementA.GetPath() == nameElementB.GetPath();
        }

        return retval;
    }
    public static bool operator !=(ObjectUri nameElementA, ObjectUri nameElementB)
    {
        return !(nameElementA == nameElementB);
    }

	/// <summary>
	/// A null writer throws. An empty path is replaced through SetPath, so the sink name is
	/// prefix-stripped and escaped, and it stays on this instance after the write.
	/// </summary>
	public void AttachTo(CompressingWriter context)
	{
		if (context == null)
		{
			throw new Exception(StringResolver.Decode(-75901133));
		}
		if ((GetPath() == null) || (GetPath() == string.Empty))
		{
			SetPath(context.GetCurrentSink().GetName());
		}
		context.WriteString(ToString());
    }

    #endregion

    #region IComparable Members

    /// <summary>
    /// Null and non-ObjectUri arguments throw. Otherwise this uses string.CompareTo, which is
    /// culture-sensitive, unlike the ordinal == used for equality.
    /// </summary>
    public int CompareTo(object obj)
    {
        if (obj == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        
        ObjectUri newNameElement = (obj as ObjectUri);

        if (newNameElement == null)
        {
            throw new Exception(StringResolver.Decode(-75898427));
        }
        
        return GetPath().CompareTo(newNameElement.GetPath());
    }

    #endregion
}
