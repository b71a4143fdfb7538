/*
 * Provides static checks of names against string-table constants. One check matches a holder's
 * name, one decides whether a property name is allowed for one of two owners, and one accepts a
 * prefix followed by a positive integer. GetNullText returns the same owner constant that selects
 * primaryNames in IsAllowed.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Runtime.CompilerServices;
using System.Globalization;
using System.Security.Permissions;
using System.Security;
using System.Linq;
using System.Xml.Linq;

/// <summary>
/// Defines checks of names against well-known sets.
/// </summary>
internal sealed class StringChecks
{
    /// <summary>
    /// Names allowed for the first owner.
    /// </summary>
    private static readonly ICollection<string> primaryNames;
    /// <summary>
    /// Names allowed for the second owner.
    /// </summary>
    private static readonly ICollection<string> secondaryNames;
    /// <summary>
    /// Returns the first owner name.
    /// </summary>
    public static string GetNullText()
    {
        return StringTable.qdu(-1702940007);
    }
    #region Methods

    /// <summary>
    /// Checks whether the name of the given holder matches
    /// a well-known kind.
    /// </summary>
    public static bool MatchesKind(PropertyHolder da)
    {
        // The comparison is string.Equals, so it is ordinal and case-sensitive, and a null name
        // gives false.
        return StringTable.qdu(-1702939996).Equals(da.GetName());
    }
    /// <summary>
    /// Checks whether given property name belongs to
    /// the set of its owner.
    /// </summary>
    public static bool IsAllowed(string name, string owner)
    {
        // Any owner other than the two constants, including null, gives false.
        if (StringTable.qdu(-1702940007).Equals(owner))
            return StringChecks.primaryNames.Contains(name);
        if (StringTable.qdu(-1702940077).Equals(owner))
            return StringChecks.secondaryNames.Contains(name) ||
                ParseBoolFlag(name);
        return false;
    }
    /// <summary>
    /// Tests whether the sname is a prefixed positive number
    /// without leading zero.
    /// </summary>
    public static bool ParseBoolFlag(string sname)
    {
        // Checking index 1 and slicing from 1 treat the prefix as one character. Example: the
        // prefix followed by 12 gives true. The prefix followed by 012 is stopped by the
        // leading-zero test. The prefix followed by -3 parses to -3 and fails the > 0 test. Digits
        // beyond the Int32 range throw OverflowException, which is caught below and gives false.
        if (sname.StartsWith(StringTable.qdu(-1703360939)) &&
            sname.Length > 1 &&
            sname[1] != '0') // no leading zero
        {
            try
            {
                return Convert.ToInt32(Extensions.Slice(sname, 1, sname.Length),
                    CultureInfo.InvariantCulture) > 0;
            }
            catch (Exception)
            {
                // Not a number or too big for Int32
            }
        }
        return false;
    }
    #endregion
}
