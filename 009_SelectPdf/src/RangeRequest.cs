/*
 * Holds a request made of a URL, an array of TextRange values and a text string, with value
 * equality, a copy constructor and a readable ToString. Equality and hashing combine the runtime
 * type contract with all three fields, so two instances match only when they are of the same exact
 * type and their fields match.
 */
using System.Text;

internal class RangeRequest : global::System.IEquatable<RangeRequest>
{
    private string url;
    private TextRange[] ranges;
    private string text;

    /// <summary>
    /// Copies field references, so the clone shares the same Ranges array as the original; changing
    /// an element through one is seen by the other.
    /// </summary>
    protected RangeRequest(RangeRequest original)
    {
        this.url = original.url;
        this.ranges = original.ranges;
        this.text = original.text;
    }

    /// <summary>
    /// The returned type is compared in Equals and mixed into GetHashCode, so a derived class that
    /// overrides it never equals a plain RangeRequest with the same fields.
    /// </summary>
    protected virtual global::System.Type EqualityContract
    {
        get
        {
            return typeof(RangeRequest);
        }
    }

    public string Url
    {
        get { return this.url; }
        set { this.url = value; }
    }

    public TextRange[] Ranges
    {
        get { return this.ranges; }
        set { this.ranges = value; }
    }

    public string Text
    {
        get { return this.text; }
        set { this.text = value; }
    }

    public override string ToString()
    {
        var stringBuilder = new StringBuilder("RangeRequest");
        stringBuilder.Append(" { ");
        if (this.PrintMembers(stringBuilder))
        {
            stringBuilder.Append(' ');
        }
        stringBuilder.Append('}');
        return stringBuilder.ToString();
    }

    protected virtual bool PrintMembers(StringBuilder builder)
    {
        global::System.Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append("Url = ");
        builder.Append((object)this.Url);
        builder.Append(", Ranges = ");
        // The array is appended as an object, so its type name is printed rather than its
        // elements.
        builder.Append((object)this.Ranges);
        builder.Append(", Text = ");
        builder.Append((object)this.Text);
        return true;
    }

    public static bool operator !=(RangeRequest left, RangeRequest right) => !(left == right);

    public static bool operator ==(RangeRequest left, RangeRequest right)
    {
        if ((object)left == (object)right)
            return true;
        if ((object)left != null)
            return left.Equals(right);
        return false;
    }

    public override int GetHashCode() => ((global::System.Collections.Generic.EqualityComparer<global::System.Type>.Default.GetHashCode(this.EqualityContract) * -1521134295 + global::System.Collections.Generic.EqualityComparer<string>.Default.GetHashCode(this.url)) * -1521134295 + global::System.Collections.Generic.EqualityComparer<TextRange[]>.Default.GetHashCode(this.ranges)) * -1521134295 + global::System.Collections.Generic.EqualityComparer<string>.Default.GetHashCode(this.text);

    public override bool Equals(object obj) => this.Equals(obj as RangeRequest);

    public virtual bool Equals(RangeRequest other)
    {
        if ((object)this == (object)other)
            return true;
        // Ranges are compared by the default array comparer, which is reference equality: two
        // requests with equal but separate arrays are not equal.
        if ((object)other != null && this.EqualityContract == other.EqualityContract && global::System.Collections.Generic.EqualityComparer<string>.Default.Equals(this.url, other.url) && global::System.Collections.Generic.EqualityComparer<TextRange[]>.Default.Equals(this.ranges, other.ranges))
            return global::System.Collections.Generic.EqualityComparer<string>.Default.Equals(this.text, other.text);
        return false;
    }

    public virtual RangeRequest Clone() => new RangeRequest(this);
}
