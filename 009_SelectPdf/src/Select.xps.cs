/*
 * Turns a string into a key list through KeyNameTable, passes an existing ObjectList2 through
 * unchanged, and returns null otherwise.
 */
using System;

internal sealed class DestinationValueConverter : IValueConverter
{
    public object ConvertValue(Type type, object value)
    {
        if (value is ObjectList2)
            return value;
        if (value is string)
            return KeyNameTable.CreateKeyList((string)value);
        return null;
    }
}
