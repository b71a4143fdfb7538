/*
 * DisplaySettings value of kind 3 backed by the public Values field, which Value, Items, SetItems
 * and the object-taking Kind all share. That Kind throws InvalidCastException for a non-null
 * argument that is not int[].
 */
using System.Runtime.CompilerServices;

internal sealed class IntArrayValue : DisplaySettings
{
    public int[] Values;

    [SpecialName]
    public override int Kind()
    {
        return 3;
    }

    [SpecialName]
    public override object Value()
    {
        return Values;
    }

    [SpecialName]
    public override void Kind(object value)
    {
        Values = (int[])value;
    }

    public int[] Items()
    {
        return Values;
    }

    public void SetItems(int[] value)
    {
        Values = value;
    }
}
