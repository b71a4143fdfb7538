using System;
using System.Collections.Generic;
using System.Text;
using SYTAREX.Services;

namespace SYTAREX.Extensions
{
    public static class StringExtensions
    {
        public static bool IsNullOrEmpty(this string value) => string.IsNullOrEmpty(value);

        public static bool Contains(this string source, string value, bool ignoreCase) => source.IndexOf(value, ignoreCase ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal) >= 0;

        /// <summary>
        /// Removes carriage returns and line feeds from both ends.
        /// </summary>
        public static string TrimCRLF(this string value) => value?.Trim('\r', '\n');

        public static string[] SplitLines(this string value) => value.Split(new[] { "\r\n", "\n", "\r" }, StringSplitOptions.None);

        public static byte[] ToByteArray(this string value) => Encoding.UTF8.GetBytes(value ?? string.Empty);

        /// <summary>
        /// Splits at the first Delimiter into key and value (see Utility.ParseKey); Trim trims both parts.
        /// </summary>
        public static bool ParseKey(this string source, out string key, out string value, string delimiter, bool trim = false)
        {
            bool found = Utility.ParseKey(source, delimiter, out key, out value);
            if (trim)
            {
                key = key.Trim();
                value = value.Trim();
            }
            return found;
        }

        /// <summary>
        /// Splits at the first space; an empty source leaves key and value as they were.
        /// </summary>
        public static bool ParseKey(this string source, ref string key, ref string value)
        {
            if (string.IsNullOrEmpty(source))
                return false;
            return Utility.ParseKey(source, " ", out key, out value);
        }

        /// <summary>
        /// Adds the parts of source to list.
        /// </summary>
        public static void Split(List<string> list, string source, string separator, StringSplitOptions options)
        {
            list.AddRange(source.Split(new[] { separator }, options));
        }
    }
}
