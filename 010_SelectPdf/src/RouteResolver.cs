/*
 * Checks a route string of the form kind/token/..., checks the elements of a collection against
 * it, and then wraps that same collection in cde. The string is split on '/'; the second part must
 * equal one fixed token, and the first part picks the type every element must have. An unknown
 * kind or a wrong token throws gv.
 */
using System;
using System.Collections;

internal sealed class RouteResolver
{
	public static IContainerSource ResolveRoute(String url,
		aaz parseContext)
	{
		if (url == null)
        {
            throw new ArgumentNullException(
                StringTable.qdu(-1703358185));
        }
		// The string passes through ListFactory.gjs before splitting; a string without '/' yields
		// a single part and fails the length check.
		string[] cCs = ListFactory.gjs(url).Split(new char[] { '/' });

		if(cCs.Length < 2)
        {
            throw new ArgumentException(
                StringTable.qdu(-1703388745));
        }

        if (cCs[1] != StringTable.qdu(-1703358164))
        {
            throw new gv(
                StringTable.qdu(-1703358157)
                + url
                + StringTable.qdu(-1703358246));
        }
        // parseContext must be a cxa; any other type throws InvalidCastException here.
        ICollection uriList = ((cxa)parseContext).ymn();
        string kind = cCs[0];
        if (kind == StringTable.qdu(-1703358237))
        {
            EnsureElementsOfType(uriList, typeof(IResource));
        }
        else if (kind == StringTable.qdu(-1703390070))
        {
            EnsureElementsOfType(uriList, typeof(ChainElement));
        }
        else if (kind == StringTable.qdu(-1703358328))
        {
            EnsureElementsOfType(uriList, typeof(xv));
        }
        else if (kind == StringTable.qdu(-1703358318))
        {
            EnsureElementsOfType(uriList, typeof(hj));
        }
        else
        {
            throw new gv(
                StringTable.qdu(-1703358157)
                + url
                + StringTable.qdu(-1703358246));
        }

		return new cde(uriList);
	}

    /// <summary>
    /// An empty collection passes. IsInstanceOfType is false for null, so a null element also
    /// throws, and the first mismatch stops the check.
    /// </summary>
    private static void EnsureElementsOfType(ICollection uriList, Type elemType)
	{
        foreach (object elem in uriList)
        {
            if(!elemType.IsInstanceOfType(elem))
            {
                throw new InvalidCastException(
                    StringTable.qdu(-1703358296)
                    + elemType.FullName);
            }
        }
	}
}
