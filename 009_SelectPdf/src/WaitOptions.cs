/// <summary>
/// Holds wait settings with value equality over the type contract, time limit, conditions and
/// cancellation token, and gives them a readable text form. Clone and ToPlainOptions copy the three
/// settings as they are, so the WaitUntil array is shared rather than duplicated.
/// </summary>
internal sealed class WaitOptions : System.IEquatable<WaitOptions>
{
    /// <summary>
    /// Shallow copy used by Clone: both instances share the conditions array, so changing its
    /// elements shows in both.
    /// </summary>
    protected WaitOptions(WaitOptions original)
    {
        Timeout = original.Timeout;
        WaitUntil = original.WaitUntil;
        CancellationToken = original.CancellationToken;
    }
    
    protected System.Type EqualityContract => typeof(WaitOptions);
    
    public int? Timeout { get; set; }
    public WaitCondition[] WaitUntil { get; set; }
    public System.Threading.CancellationToken? CancellationToken { get; set; }
    
    internal NavigationOptions ToPlainOptions()
    {
        NavigationOptions gen = new NavigationOptions();
        gen.Timeout = Timeout;
        gen.WaitUntil = WaitUntil;
        gen.CancellationToken = CancellationToken;
        return gen;
    }
    
    public override string ToString()
    {
        System.Text.StringBuilder stringBuilder = new System.Text.StringBuilder("SelectOptionOptions");
        stringBuilder.Append(" { ");
        if (AppendMembers(stringBuilder)) {
    stringBuilder.Append(' ');
}
stringBuilder.Append('}');
return stringBuilder.ToString();
    }
    
    protected bool AppendMembers(System.Text.StringBuilder stringBuilder)
    {
        // Throws InsufficientExecutionStackException when the stack is near its limit, instead of
        // overflowing while the text is built.
        System.Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack();
        stringBuilder.Append("Timeout = ");
        stringBuilder.Append(Timeout.ToString());
        stringBuilder.Append(", WaitUntil = ");
        // The array is appended as an object, so the text shows its type name rather than its
        // elements, and a null array appends nothing.
        stringBuilder.Append((object)WaitUntil);
        stringBuilder.Append(", CancellationToken = ");
        stringBuilder.Append(CancellationToken.ToString());
        return true;
    }
    
    public static bool operator !=(WaitOptions c0, WaitOptions c1) => !(c0 == c1);
    public static bool operator ==(WaitOptions c0, WaitOptions c1)
    {
        // This check returns true when both sides are null or are the same instance. A null left
        // side with a non-null right side is unequal, and otherwise Equals decides.
        if ((object)c0 == (object)c1) {
    return true;
}
if ((object)c0 == null) {
    return false;
}
return c0.Equals(c1);
    }
    
    public override int GetHashCode()
    {
        // Combines the four parts in the same order that Equals compares them, so equal instances
        // get the same hash, and the sums wrap around on overflow in the default unchecked
        // context.
        return ((((System.Collections.Generic.EqualityComparer<System.Type>.Default.GetHashCode(EqualityContract) * -1521134295) + System.Collections.Generic.EqualityComparer<int?>.Default.GetHashCode(Timeout)) * -1521134295) + System.Collections.Generic.EqualityComparer<WaitCondition[]>.Default.GetHashCode(WaitUntil)) * -1521134295 + System.Collections.Generic.EqualityComparer<System.Threading.CancellationToken?>.Default.GetHashCode(CancellationToken);
    }
    
    public override bool Equals(object obj) => Equals(obj as WaitOptions);
    
    public bool Equals(WaitOptions other)
    {
        if ((object)this == (object)other) {
    return true;
}
if ((object)other == null) {
    return false;
}
// The default comparer compares arrays by reference, so two instances with separate but identical
// condition arrays are unequal.
return EqualityContract == other.EqualityContract && System.Collections.Generic.EqualityComparer<int?>.Default.Equals(Timeout, other.Timeout) && System.Collections.Generic.EqualityComparer<WaitCondition[]>.Default.Equals(WaitUntil, other.WaitUntil) && System.Collections.Generic.EqualityComparer<System.Threading.CancellationToken?>.Default.Equals(CancellationToken, other.CancellationToken);
    }
    
    public WaitOptions Clone() => new WaitOptions(this);
}
