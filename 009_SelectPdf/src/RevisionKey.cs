/*
 * Represents an object number and revision pair that compares and hashes by those two values only,
 * so it can serve as a dictionary or set key. It is built from numbers or parsed from text. It
 * prints through a format string that takes the number and then the revision, and ApplyTo writes
 * that printed text to a CompressingWriter. Context, Scope and IsEnabled travel with the key but
 * play no part in equality or hashing.
 */
using System;
using System.Globalization;

/// <summary>
/// Object number and revision pair.
/// </summary>
internal sealed class RevisionKey : PdfObject
{
    #region Fields

    /// <summary>
    /// Object number.
    /// </summary>
    private long number;

    /// <summary>
    /// Revision.
    /// </summary>
    private int revision;

    /// <summary>
    /// Context.
    /// </summary>
    private PdfConformance2 context;

    /// <summary>
    /// Scope.
    /// </summary>
    private ColorMode2 scope;

    /// <summary>
    /// Enabled flag, true by default.
    /// </summary>
    private bool isEnabled = true;

    #endregion

    #region Constructors

    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="number">Object number.</param>
    /// <param name="revision">Revision.</param>
    public RevisionKey(long number, int revision)
    {
        this.number = number;
        this.revision = revision;
    }

    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="number">Object number.</param>
    /// <param name="revision">Revision.</param>
    public RevisionKey(string number, string revision)
    {
        // Both strings are parsed with NumberStyles.Integer under the invariant culture, which
        // allows surrounding white space and a leading sign but no decimal point or group
        // separator. " 12 " parses as 12, while "1.5" fails. A failure on either string throws the
        // same exception.
        double parsedNumber = 0;
        if(!double.TryParse(
            number, NumberStyles.Integer, CultureInfo.InvariantCulture,
            out parsedNumber))
            throw new Exception(StringResolver.Decode(-75896863));

        double parsedRevision = 0;
        if(!double.TryParse(
            revision, NumberStyles.Integer, CultureInfo.InvariantCulture, 
            out parsedRevision))
            throw new Exception(StringResolver.Decode(-75896863));

        // Both parsed doubles pass through an int cast before being stored.
        this.number = (int)parsedNumber;
        this.revision = (int)parsedRevision;
    }

    #endregion

    #region Properties

    /// <summary>
    /// Get or set the context.
    /// </summary>
    public PdfConformance2 Context
    {
        get
        {
            return context;
        }
        set
        {
            context = value;
        }
    }

    /// <summary>
    /// Get or set the scope.
    /// </summary>
    public ColorMode2 Scope
    {
        get
        {
            return scope;
        }
        set
        {
            scope = value;
        }
    }

    /// <summary>
    /// Enabled flag, true by default.
    /// </summary>
    public bool IsEnabled
    {
        get
        {
            return isEnabled;
        }
        set
        {
            isEnabled = value;
        }
    }

    /// <summary>
    /// Get the object number.
    /// </summary>
    /// <returns>Value.</returns>
    public long Number()
    {
        return number;
    }

    /// <summary>
    /// Get the revision.
    /// </summary>
    /// <returns>Value.</returns>
    public int Revision()
    {
        return revision;
    }

    #endregion

    /// <summary>
    /// Get the string representation of the key.
    /// </summary>
    /// <returns>Value.</returns>
    public override string ToString()
    {
        // The format string receives Number() as its first argument and Revision() as its second;
        // ApplyTo writes this same text.
        return string.Format(StringResolver.Decode(-75581634), Number(), 
            Revision());
    }

    /// <summary>
    /// Check if an object is equal with this object.
    /// </summary>
    /// <param name="o">Object.</param>
    /// <returns>True if the parameter is equal with this object.</returns>
    public override bool Equals(object o)
    {
        // A null or non-RevisionKey argument becomes null here and compares unequal. The null test
        // uses the overloaded == operator, which handles nulls by reference.
        RevisionKey other = o as RevisionKey;
        if (other == (RevisionKey)null)
            return false;

        return other.Number() ==  Number() && other.Revision() == Revision();
    }

    /// <summary>
    /// Calculate the hash code of a RevisionKey object.
    /// </summary>
    /// <returns>The hash code.</returns>
    public override int GetHashCode()
    {
        // unchecked lets the multiplication wrap instead of throwing. The 64-bit number is folded
        // by XOR of its high and low halves, then multiplied by 397 and XORed with the revision.
        // Example: number 5 and revision 1 give 5, then 1985 ^ 1 = 1984.
        unchecked
        {
            var hash = (int)(number ^ (number >> 32));
            hash = hash * 397 ^ revision;
            return hash;
        }
    }

    /// <summary>
    /// Overloaded equal operator. 
    /// Check if the parameters are equal (same type and same values).
    /// </summary>
    /// <param name="x">A first object.</param>
    /// <param name="y">A second object.</param>
    /// <returns>True if the parameters are equal
    /// (same type and same values).</returns>
    public static bool operator ==(RevisionKey x, RevisionKey y)
    {
        // Casting to object makes the null checks compare references instead of calling this
        // operator again. Two nulls are equal, and exactly one null is unequal.
        object first = x as object;
        object second = y as object;
        if (first == null || second == null)
            return first == second;
        return x.Number() ==  y.Number() &&  
            x.Revision() == y.Revision();
    }

    /// <summary>
    /// Overloaded different operator. 
    /// Check if the parameters are different.
    /// </summary>
    /// <param name="x">A first object.</param>
    /// <param name="y">A second object.</param>
    /// <returns>True if the parameters are different.</returns>
    public static bool operator !=(RevisionKey x, RevisionKey y)
    {
        // Defined as the negation of ==, so the two operators always agree.
        return !(x == y);
    }

    /// <summary>
    /// Write this key to a writer.
    /// </summary>
    /// <param name="writer">Writer.</param>
    public void ApplyTo(CompressingWriter writer)
    {
        // The written text is exactly ToString(), so the written and printed forms match.
        writer.WriteString(this.ToString());
    }
}
