/// <summary>A context node whose ordinal is taken from its numeric value.</summary>
internal sealed class ProxyNode : ContextNode {
    /// <summary>
    /// Casts lqq() to NumberValue, so a non-numeric value throws; idc() supplies the ordinal.
    /// </summary>
    public override int Ordinal() {
        return ((NumberValue)lqq()).idc();
    }

    public override AttributeSet GetDocument() {
        return base.GetDocument();
    }
}
