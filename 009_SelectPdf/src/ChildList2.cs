/*
 * Wraps a list of NamedValue children that can be added to and enumerated in insertion order.
 */
using System.Collections;
using System.Collections.Generic;


internal sealed class ChildList2
    : IEnumerable
{
    #region fields

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private List<NamedValue> children;

    #endregion //fields

    #region Constructors

    internal ChildList2()
    {
        children = new List<NamedValue>();
    }
    #endregion Constructors

    #region methods

    internal List<NamedValue> GetChildren()
    {
        // Returns the live list, so a caller's changes show up here.
        return children;
    }

    internal void SetChildren(List<NamedValue> a)
    {
        // Replaces the list by reference, so later AddChild calls add to the caller's list.
        children = a;
    }

    public void AddChild(NamedValue a)
    {
        children.Add(a);
    }
    #endregion methods

    #region IEnumerable

    public IEnumerator GetEnumerator()
    {
        IEnumerator b = (IEnumerator)children.GetEnumerator();
        return b;
    }
    #endregion IEnumerable
}
