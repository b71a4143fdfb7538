/*
 * Picks a fill kind from the dictionary referenced at position 1 of an array and creates the
 * matching ColorParser the first time one is asked for, caching it afterwards.
 */
using System;

internal sealed class ValueSlot
{
    int kind;
    ColorParser parser;
    ObjectArray2 array;
    PropertyBag3 dictionary;

    /// <summary>
    /// The array must have an element at index 1; if that element is not a reference to a
    /// dictionary, the kind stays 0.
    /// </summary>
    public ValueSlot(ObjectArray2 array)
    {
        this.array = array;
        this.ReadKind(array[1] as ValueReference);
    }

    /// <summary>
    /// Created on the first call and cached, so a later SetKind does not change a parser that
    /// already exists.
    /// </summary>
    internal ColorParser GetValue()
    {
        if (parser == null)
            parser = this.CreateValue();

        return parser;
    }
    internal int GetKind() { return kind; }
    internal void SetKind(int value) { kind = value; }

    /// <summary>
    /// Kind 1 yields PenBrushFactory, kind 3 ColorBrushProvider and kind 4 GradientFill. Kind 2,
    /// the default 0 and any other value throw NotSupportedException.
    /// </summary>
    ColorParser CreateValue()
    {
        switch (this.GetKind())
        {
            case 1: return new PenBrushFactory();
            case 3: return new ColorBrushProvider();
            case 4: return new GradientFill();
            case 2: throw new System.NotSupportedException();
            default: throw new System.NotSupportedException();
        }
    }

    /// <summary>
    /// The dictionary is kept whenever the reference resolves to one, but the kind is read only
    /// when the dictionary contains the kind key.
    /// </summary>
    void ReadKind(ValueReference reference)
    {
        if (reference != (ValueReference)null && reference.GetValue() is PropertyBag3)
        {
            PropertyBag3 values = reference.GetValue() as PropertyBag3;
            dictionary = values;
            if (values.ContainsKey2(StringResolver.Decode(-75685673)))
            {
                kind = (dictionary.GetValue(StringResolver.Decode(-75685673)) as NumericValue).IntValue();
            }
        }
    }
}
