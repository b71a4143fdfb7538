/*
 * Represents a PDF name object. The text is stored with certain characters replaced by '#' plus
 * their hexadecimal code, and ToString adds the leading '/' before the name is written. Equality,
 * hashing and the == operators all compare the stored, already encoded text with ordinal string
 * comparison, so two names built from the same input are equal. Parent, hidden flag, generation
 * and position are plain fields kept alongside the name. They take no part in comparison or
 * copying.
 */
using System;
using System.Text;

/// <summary>
/// PDF name object, that is a sequence of characters defined by the PDF specification. Case-sensitive.
/// </summary>
public sealed class PdfName: PdfObject2 {
    /// <summary>
    /// Special characters checked while escaping a name.
    /// </summary>
    public static string DelimiterChars = "!\"$&%'*,-./:;?@\\[]()^_`{}+<>=|~";

    /// <summary>
    /// Characters that EncodeName replaces. The string constructor encodes only when at least one
    /// of them is present; any other text is stored exactly as given.
    /// </summary>
    private static readonly char[] UNSUPPORTED_CHARACTERS = new char[] { '#', (char)0x09, (char)0x0a, (char)0x0c, (char)0x0d, (char)0x20 };

    #region fields

    private Holder m_parent;
    private bool m_hidden;
    private int m_generation;
    private string m_name = string.Empty;
    private int m_position = -1;

    #endregion

    #region constructors

    /// <summary>
    /// Create an empty PdfName.
    /// </summary>
    public PdfName(): base() {
    }

    /// <summary>
    /// Create a PdfName with the specified value. All the unsupported characters will be encoded.
    /// </summary>
    /// <param name="name">The name.</param>
    /// <exception cref="ArgumentNullException">If name is null.</exception>
    public PdfName(string name): base() {
        if (name == null) {
            throw new ArgumentNullException(nameof(name));
        }
        // Encoding is skipped when nothing needs replacing, so in the common case the caller's
        // string is stored without being rebuilt.
        if (name.IndexOfAny(UNSUPPORTED_CHARACTERS) != -1) {
            m_name = EncodeName(name);
        } else {
            m_name = name;
        }
    }

    #endregion

    #region properties

    /// <summary>
    /// Get the name.
    /// </summary>
    public string GetName() {
        return m_name;
    }

    /// <summary>
    /// Set the name. If the name contains unsupported characters, they will be encoded. The initial '/' character, if any, will be removed.
    /// </summary>
    public void SetName(string value) {
        // The comparison is made against the stored encoded text before any '/' is stripped, so
        // setting the current value again does nothing.
        if (value != m_name) {
            string name = value;
            if (value != null) {
                // Null and empty values bypass stripping and encoding and are stored as they are.
                // Any non-empty value is always run through EncodeName, unlike the constructor,
                // which encodes only when needed.
                if (value.Length > 0) {
                    // Only a single leading '/' is removed before encoding, e.g. "/Type" is stored
                    // as "Type" and "//A" as "/A".
                    name = (value.Substring(0, 1) == "/" ? value.Substring(1) : value);
                    m_name = EncodeName(name);
                    return;
                }
            }
            m_name = name;
        }
    }

    /// <summary>
    /// Get or set the holder of this object.
    /// </summary>
    public Holder Parent {
        get {
            return m_parent;
        }
        set {
            m_parent = value;
        }
    }

    /// <summary>
    /// Get or set whether this object is hidden.
    /// </summary>
    public bool IsHidden {
        get {
            return m_hidden;
        }
        set {
            m_hidden = value;
        }
    }

    /// <summary>
    /// Get or set the generation of this object.
    /// </summary>
    public int Generation {
        get {
            return m_generation;
        }
        set {
            m_generation = value;
        }
    }

    /// <summary>
    /// Get or set the position of this object, -1 when not set.
    /// </summary>
    public int Position {
        get {
            return m_position;
        }
        set {
            m_position = value;
        }
    }

    /// <summary>
    /// Get the default value, which is always null for a name.
    /// </summary>
    public PdfObject2 DefaultValue {
        get {
            return null;
        }
    }

    #endregion

    #region methods

    /// <summary>
    /// Applies Encode once for each character in UNSUPPORTED_CHARACTERS, in array order. Each pass
    /// works on the output of the previous one.
    /// </summary>
    private static string EncodeName(string value) {
        string buffer = value;
        foreach (char character in UNSUPPORTED_CHARACTERS) {
            buffer = Encode(buffer, character);
        }
        return buffer;
    }
    // encodes the specified character in hexa (i.e. #2F)
    private static string Encode(string value, char character) {
        // The {0:X} format writes the character code in uppercase hexadecimal, e.g. Encode("a b",
        // ' ') returns "a#20b".
        return value.Replace(character.ToString(), string.Format("#{0:X2}", (int)character));
    }

    /// <summary>
    /// Escape a string so it can be saved in a pdf. Carriage returns are escaped.
    /// </summary>
    /// <param name="input">The string to be escaped.</param>
    /// <returns>The escaped string.</returns>
    /// <exception cref="ArgumentNullException">If input is null.</exception>
    public static string EscapeLiteral(string input) {
        if (input == null) {
            throw new ArgumentNullException(nameof(input));
        }
        // An empty input is returned as is, before any buffer is allocated.
        if (input == string.Empty) {
            return input;
        }
        StringBuilder buffer = new StringBuilder();
        for (int i = 0, length = input.Length; i < length; i++) {
            char character = input[i];
            int index = DelimiterChars.IndexOf(character);
            switch ((int)character) {
                // A carriage return becomes the two characters backslash and 'r'. Every other
                // character, including line feeds, parentheses and backslashes, is appended
                // unchanged.
                case 0x0D:    // '\r'
                    buffer.Append("\\r");
                    break;
                case 0x0A:    // '\n'
                    buffer.Append('\n');
                    break;
                case 0x28:    // '('
                case 0x29:    // ')'
                case 0x5C:    // '\\'
                    buffer.Append(character);
                    break;
                default:
                    buffer.Append(character);
                    break;
            }
        }
        return buffer.ToString();
    }

    /// <summary>
    /// Write this name to the specified accessor.
    /// </summary>
    /// <param name="writer">The target accessor.</param>
    /// <exception cref="ArgumentNullException">If writer is null.</exception>
    public void WriteTo(IValueAccessor writer) {
        if (writer == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75581623));
        }
        // The accessor receives the '/'-prefixed text produced by ToString, not the bare stored
        // name.
        writer.SetLabel(ToString());
    }

    /// <summary>
    /// Create a copy of this name.
    /// </summary>
    /// <param name="writer">The document writer.</param>
    /// <returns>The copy.</returns>
    public PdfObject2 Duplicate(DocumentWriter2 writer) {
        // The copy takes only the stored name text, as is. Its parent, hidden flag, generation and
        // position stay at their defaults: null, false, 0 and -1.
        PdfName copy = new PdfName();
        copy.m_name = m_name;
        return copy;
    }

    #endregion

    #region static operators

    /// <summary>
    /// Create a PdfName from the specified string value.
    /// </summary>
    /// <param name="value">The PdfName value as a string.</param>
    public static explicit operator PdfName(string value) {
        if (value == null) {
            throw new ArgumentNullException(nameof(value));
        }
        return new PdfName(value);
    }

    /// <summary>
    /// Check if a PdfName is equal with an object.
    /// </summary>
    public static bool operator ==(PdfName left, object right) {
        bool result;
        object leftObject = left;
        // leftObject is typed as object, so this test and the null tests use reference equality
        // instead of re-entering the overloaded operators.
        if (leftObject == right) {
            result = true;
        } else if (leftObject == null || right == null) {
            result = false;
        } else {
            // A right operand of any other type, such as a plain string, is never equal, even when
            // its text matches the name.
            PdfName other = right as PdfName;
            if ((object)other == null) {
                result = false;
            } else {
                result = left.GetName() == other.GetName();
            }
        }
        return result;
    }

    /// <summary>
    /// Check if a PdfName is not equal with an object.
    /// </summary>
    public static bool operator !=(PdfName left, object right) {
        return !(left == right);
    }

    /// <summary>
    /// Check if two PdfName objects are equal.
    /// </summary>
    public static bool operator ==(PdfName left, PdfName right) {
        bool result = false;
        // The casts to object keep these tests on reference equality. Without them the checks
        // would call this same operator and recurse without end.
        if ((object)left == (object)right) {
            result = true;
        } else if ((object)left == null || (object)right == null) {
            result = false;
        } else {
            result = left.GetName() == right.GetName();
        }
        return result;
    }

    /// <summary>
    /// Check if two PdfName objects are not equal.
    /// </summary>
    public static bool operator !=(PdfName left, PdfName right) {
        return !(left == right);
    }

    #endregion

    #region ToString

    /// <summary>
    /// Overriden ToString method. Returns the escaped value of the name, prefixed with the '/' char.
    /// </summary>
    public override string ToString() {
        string s = "/";
        // The stored name is already encoded, and EscapeLiteral changes only carriage returns,
        // e.g. the name "Type" yields "/Type".
        return s + EscapeLiteral(GetName());
    }

    #endregion

    #region Equals

    /// <summary>
    /// Check if a given object is equal with this instance.
    /// </summary>
    /// <param name="obj">The object of check with.</param>
    /// <returns>True if obj is equal with the current instance.</returns>
    public override bool Equals(object obj) {
        PdfName pn = obj as PdfName;
        if ((object)pn == null) {
            return false;
        }
        // Agrees with the == operators and GetHashCode: only the stored name text is compared, so
        // equal names hash alike and work as dictionary keys.
        return pn.GetName() == GetName();
    }

    #endregion

    #region GetHashCode

    /// <summary>
    /// Returns the hashcode of this instance.
    /// </summary>
    /// <returns>The hashcode.</returns>
    public override int GetHashCode() {
        return GetName().GetHashCode();
    }

    #endregion
}
