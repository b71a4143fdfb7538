/*
 * Static helpers that parse enum names, list enum values and pick a value from the current time,
 * each rejecting a non-enum type with ArgumentException.
 */
using System;

internal sealed class EnumHelper
{
    internal static Enum ParseEnum(Type enumType, string str)
    {
        if (!enumType.IsEnum)
        {
            throw new ArgumentException(StringResolver.Decode(-75933453));
        }
        // Only a non-empty string that starts with a letter and has no comma is parsed. Hyphens
        // and slashes become underscores, and matching is case-sensitive.
        if (str.Length > 0 && char.IsLetter(str[0]) && str.IndexOf(',') < 0)
        {
            str = str.Replace('-', '_');
            str = str.Replace('/', '_');
            return (Enum)Enum.Parse(enumType, str, false);
        }
        throw new ArgumentException();
    }
    internal static Array GetEnumValues(Type enumType)
    {
        if (!enumType.IsEnum)
        {
            throw new ArgumentException(StringResolver.Decode(-75933544), StringResolver.Decode(-75933510));
        }
        return Enum.GetValues(enumType);
    }
    internal static Enum PickRandomValue(Type enumType)
    {
        Array enumArray = GetEnumValues(enumType);
        long ticks = DateTime.UtcNow.Ticks;
        DateTime epoch = new DateTime(1970, 1, 1);
        // Milliseconds since 1970, masked to a non-negative int and taken modulo the value count,
        // pick the index. An enum with no values throws DivideByZeroException.
        int num = (int)((ticks - epoch.Ticks) / 10000L & 2147483647L) % enumArray.Length;
        return (Enum)enumArray.GetValue(num);
    }
}
