/*
 * A PropertyBinder exposing two ObjectList2 values, each read on every access by calling GetValue
 * on its own ContextValue holder.
 */
using System.Collections.Generic;

internal sealed class DualLazyHolder : PropertyBinder
{
    private readonly ContextValue<ObjectList2> firstResource;
    private readonly ContextValue<ObjectList2> secondResource;
    private readonly Dictionary<int, byte[]> resourceData;

    public ObjectList2 GetFirstResource()
    {
        return this.firstResource.GetValue();
    }

    public ObjectList2 GetSecondResource()
    {
        return this.secondResource.GetValue();
    }
}
