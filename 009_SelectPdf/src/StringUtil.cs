/*
 * Two helpers that turn empty strings into null: one maps a nonempty value through
 * NameEscaper.ToQualifiedName, and the other prefers a nonempty value.
 */
using System;

/// <summary>
///string helpers
/// </summary>
internal static class StringUtil
{
    #region consts
    #endregion

    #region members
    #endregion

    #region events
    #endregion

    #region constructors
    #endregion

    #region properties
    #endregion

    #region methods
    /// <summary>
    ///get qualified name, or null for an empty value
    /// </summary>
    public static string ToQualifiedNameOrNull(string value)
    {
        if (!string.IsNullOrEmpty(value))
            return NameEscaper.ToQualifiedName(value);
        return null;
    }
    /// <summary>
    ///get value, or null when both are empty
    /// </summary>
    public static string ChooseValue(string value, string fallback)
    {
        if (!string.IsNullOrEmpty(value))
            return value;
        // Null and empty both count as empty, so when value and fallback are both empty the result
        // is null.
        if (string.IsNullOrEmpty(fallback))
            return null;
        // When value is empty and fallback is not, fallback is returned.
        return fallback;
    }
    #endregion
}
