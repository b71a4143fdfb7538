/*
 * Holds a list of expression nodes, two flags and a point, with a deep Clone and an ApplyTo that
 * moves the point and hands the same transform to every node. The item list is exposed by
 * reference, so changes made through GetItems or SetItems alter this state directly.
 */
using System.Collections.Generic;

internal sealed class RenderState {
    private List<ExpressionNode> items;

    private bool isEnabled;

    private bool isLocked;

    private PointD style;
    
    /// <summary>
    /// Creates a new instance of the RenderState class.
    /// </summary>
    public RenderState() {
        SetItems(new List<ExpressionNode>());
    }

    /// <summary>
    /// Gets the inner item list.
    /// </summary>
    public List<ExpressionNode> GetItems() {
        return items;
    }
    
    /// <summary>
    /// Sets the inner list of items.
    /// </summary>
    /// <param name="elements">The items to set.</param>
    public void SetItems(List<ExpressionNode> elements) {
        items = elements;
    }

    public bool GetIsEnabled() {
        return isEnabled;
    }

    public void SetIsEnabled(bool value) {
        isEnabled = value;
    }

    public bool GetIsLocked() {
        return isLocked;
    }

    public void SetIsLocked(bool value) {
        isLocked = value;
    }

    public PointD GetStyle() {
        return style;
    }

    public void SetStyle(PointD value) {
        style = value;
    }

    /// <summary>
    /// Makes a clone of this object.
    /// </summary>
    /// <returns>A new RenderState instance.</returns>
    public RenderState Clone() {
        // Clone starts from the constructor's empty list and adds each node's own Clone rather
        // than the original node; a null list or a null node throws during the loop.
        RenderState clone = new RenderState();

        clone.SetIsEnabled(GetIsEnabled());
        clone.SetIsLocked(GetIsLocked());
        clone.SetStyle(GetStyle());

        foreach (ExpressionNode o in GetItems()) {
            clone.GetItems().Add(o.Clone());
        }
        
        return clone;
    }

    /// <summary>
    /// Applies a transform to the point and to every item.
    /// </summary>
    /// <param name="o">The transform.</param>
    internal void ApplyTo(AffineTransform o) {
        // The point is replaced by its transformed value before each node receives the transform
        // through Accept.
        SetStyle(o.TransformPoint(GetStyle()));

        foreach (ExpressionNode item in GetItems()) {
            item.Accept(o);
        }
    }
}
