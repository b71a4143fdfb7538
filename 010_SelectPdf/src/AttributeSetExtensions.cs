/// <summary>
/// Applies a context to an attribute set and casts the result back to AttributeSet.
/// </summary>
internal static class AttributeSetExtensions
{
    public static AttributeSet ApplyContext(this AttributeSet set,Context context) {
        return (AttributeSet) set.Apply(context);
    }
}
