/*
 * Clone copies the object field by field, so references in the copy point to the same objects as
 * the original.
 */
using Microsoft.Extensions.Logging;

/// <summary>
/// An element that can be copied shallowly
/// </summary>
internal sealed class ShallowCloneable : ElementProxy
{
    // Methods

    internal ShallowCloneable Clone()
    {
        ShallowCloneable result = (ShallowCloneable)this.MemberwiseClone();

        return result;
    }
}
