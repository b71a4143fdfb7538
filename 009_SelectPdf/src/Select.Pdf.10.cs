/// <summary>
/// Holds small internal helpers: a fixed lower and upper integer pair tied to a group, a converter
/// that builds a component from a dynamic value set, a holder that creates a blank canvas of a
/// given size, and an ordered list of layout nodes searched by depth and position. The types share
/// no state. Only ShapeHolder needs a call order: SetShape must run before ValidateShape.
/// </summary>
internal sealed class ValueRange : ConnectionContext {

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private int lower;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private int upper;

    internal ValueRange(ItemGroup2 group, int lowerValue, int upperValue) : base(group) {
        this.lower = lowerValue;
        this.upper = upperValue;
    }

    public int GetLower() {
        return this.lower;
    }

    public int GetUpper() {
        return this.upper;
    }
}
internal sealed class InstanceCreator : ConverterBase {

    /// <summary>
    /// Returns null instead of throwing when the source is not a DynamicDictionary or the created
    /// instance is not a Component; otherwise the values are applied to the new instance before it
    /// is returned.
    /// </summary>
    public object CreateFrom(System.Type type, object source) {
        DynamicDictionary values;
        Component component;
        values = source as DynamicDictionary;
        if (values == null) {
            return null;
        }
        component = System.Activator.CreateInstance(type) as Component;
        if (component == null) {
            return null;
        }
        component.ApplyValues(values);
        return component;
    }
}
internal sealed class ShapeHolder {
    private RenderTarget shape;
    /// <summary>
    /// Only SetShape sets this, so it stays false until then and ValidateShape throws.
    /// </summary>
    private bool hasShape;
    private System.Collections.Generic.Stack<ValueHolder5> valueStack;

    public ShapeHolder() {
        this.valueStack = new System.Collections.Generic.Stack<ValueHolder5>();
    }

    public RenderTarget GetShape() {
        return this.shape;
    }

    public void SetShape(float width, float height) {
        this.shape = new WhiteCanvas();
        this.shape.SetSize(width, height);
        this.hasShape = true;
    }

    /// <summary>
    /// Only checks that SetShape has run; rows and properties are not read.
    /// </summary>
    public void ValidateShape(System.Collections.Generic.List<string[]> rows, PropertyBag properties) {
        if (!this.hasShape) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75943336));
        }
    }
}
internal sealed class ItemCollection4 {
    private System.Collections.ArrayList items = new System.Collections.ArrayList();

    public ItemCollection4() {
    }

    public void AddItem(LayoutNode node) {
        this.items.Add(node);
    }

    /// <summary>
    /// Copies the nodes in insertion order into a new array, so changes to the array leave the list
    /// unchanged.
    /// </summary>
    public LayoutNode[] ToArray() {
        LayoutNode[] result = new LayoutNode[this.items.Count];
        this.items.CopyTo(result);
        return result;
    }

    public int GetCount() {
        return this.items.Count;
    }

    /// <summary>
    /// Returns only the first contiguous run of matches, because the scan stops at the first miss
    /// after a hit. For example, with depths [1,2,2,1,2] and every node hit, depth 2 yields the
    /// second and third nodes but not the fifth. Returns an empty array when nothing matches.
    /// </summary>
    public LayoutNode[] FindMatching(double x, int depth, double y) {
        System.Collections.ArrayList matches = new System.Collections.ArrayList();
        bool found = false;
        foreach (LayoutNode node in this.items) {
            if (depth == node.GetDepth() && node.HitTest(x, y)) {
                matches.Add(node);
                found = true;
            } else if (found) {
                break;
            }
        }
        {
            LayoutNode[] result = new LayoutNode[matches.Count];
            matches.CopyTo(result);
            return result;
        }
    }
}
