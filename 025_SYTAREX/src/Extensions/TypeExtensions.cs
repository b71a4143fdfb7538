using System;

namespace SYTAREX.Extensions
{
    /// <summary>
    /// Each test matches exactly one type, so a property can be given the value type it holds.
    /// </summary>
    public static class TypeExtensions
    {
        public static bool IsInt(this Type type) => type == typeof(int);
        public static bool IsShort(this Type type) => type == typeof(short);
        public static bool IsLong(this Type type) => type == typeof(long);
        public static bool IsFloat(this Type type) => type == typeof(float);
        public static bool IsSingle(this Type type) => type == typeof(float);
        public static bool IsDouble(this Type type) => type == typeof(double);
        public static bool IsDecimal(this Type type) => type == typeof(decimal);
        public static bool IsBool(this Type type) => type == typeof(bool);
        public static bool IsString(this Type type) => type == typeof(string);
    }
}
