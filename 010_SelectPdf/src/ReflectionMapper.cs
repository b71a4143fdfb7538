/*
 * Keeps static lookup tables, filled once by the static constructor, that map identifier strings
 * to canonical names, display names and alias lists. It also holds a set of identifiers whose
 * handles carry no parameters, and a map from type strings to identifiers. The name lookups return
 * their input when nothing is registered, and LoadWithFallback retries a failed load under each
 * alias. The Create methods turn the items of an attribute value into a list and pass a prefixed
 * name with that list to RouteResolver.ResolveRoute, turning ArgumentException into
 * CertificateException. ResolveClassName picks an identifier string from the runtime type of a
 * key.
 */
using System;
using System.Collections.Generic;
using System.Collections;

internal sealed class ReflectionMapper
{
	/// <summary>
	/// One shared instance; every table is static, so any instance would see the same data.
	/// </summary>
	internal static readonly ReflectionMapper Instance = new ReflectionMapper();

	/// <summary>
	/// C# runs static field initializers in textual order before the static constructor body, so
	/// these five strings are already set when the constructor adds them to bareIdentifiers and
	/// typeNames.
	/// </summary>
	private static readonly string mediaKey1 = MediaTypeKeys.snf.GetIdentifier();

	private static readonly string mediaKey2 = MediaTypeKeys.snj.GetIdentifier();

	private static readonly string mediaKey3 = MediaTypeKeys.snk.GetIdentifier();

	private static readonly string mediaKey4 = MediaTypeKeys.snl.GetIdentifier();

	private static readonly string mediaKey5 = MediaTypeKeys.snm.GetIdentifier();

	/// <summary>
	/// Keyed by identifier string and read by GetDisplayName.
	/// </summary>
	private static readonly IDictionary displayNames = ListFactory.gjs();

	/// <summary>
	/// Keyed by identifier string and read by GetCanonicalName; several identifiers map to the same
	/// canonical string.
	/// </summary>
	private static readonly IDictionary canonicalNames = ListFactory.gjs();

	/// <summary>
	/// Keyed by canonical name, each value a string array; GetAliases hands out copies rather than
	/// the stored arrays.
	/// </summary>
	private static readonly IDictionary aliases = ListFactory.gjs();

	/// <summary>
	/// Identifiers whose handles CreateHandle builds without parameters.
	/// </summary>
	private static readonly ICollectionEx bareIdentifiers = new OidList();

	/// <summary>
	/// Maps the type strings bkl.rgl to bkl.rgp onto mediaKey1 to mediaKey5; ResolveClassName uses
	/// it for KeyBlob keys.
	/// </summary>
	private static readonly IDictionary typeNames = ListFactory.gjs();

	/// <summary>
	/// Runs once before first use. Each Register call fills both name tables for one identifier,
	/// and the later blocks add entries to only one table, some keyed by raw strings instead of
	/// identifier objects. IDictionary.Add rejects a key already present, so a repeated key here
	/// would throw from the type initializer and leave the class unusable.
	/// </summary>
	static ReflectionMapper()
	{
		Register(NistAlgorithms.qre,
			StringTable.qdu(-1703194533),
			StringTable.qdu(-1703194608));

		Register(NistAlgorithms.qrf,
			StringTable.qdu(-1703239480),
			StringTable.qdu(-1703194608));

		Register(NistAlgorithms.qrg,
			StringTable.qdu(-1703239461),
			StringTable.qdu(-1703194608));

		Register(NistAlgorithms.qrh,
			StringTable.qdu(-1703239466),
			StringTable.qdu(-1703194608));

		Register(bga.qio,
			StringTable.qdu(-1703239373),
			StringTable.qdu(-1703194608));

		Register(bga.qif,
			StringTable.qdu(-1703197772),
			StringTable.qdu(-1703194598));

		Register(bga.qih,
			StringTable.qdu(-1703197772),
			StringTable.qdu(-1703194598));

		Register(bga.qig,
			StringTable.qdu(-1703239425),
			StringTable.qdu(-1703194598));

		Register(bga.qip,
			StringTable.qdu(-1703239373),
			StringTable.qdu(-1703194598));

		Register(AlgorithmIds.eqn,
			StringTable.qdu(-1703239455),
			StringTable.qdu(-1703194598));

		Register(AlgorithmIds.eqo,
			StringTable.qdu(-1703197772),
			StringTable.qdu(-1703194598));

		Register(AlgorithmIds.eqp,
			StringTable.qdu(-1703239425),
			StringTable.qdu(-1703194598));

		Register(AlgorithmIds.eqq,
			StringTable.qdu(-1703239373),
			StringTable.qdu(-1703194598));

		Register(AlgorithmIds.eqz,
			StringTable.qdu(-1703194533),
			StringTable.qdu(-1703194598));

		Register(AlgorithmIds.eqw,
			StringTable.qdu(-1703239480),
			StringTable.qdu(-1703194598));

		Register(AlgorithmIds.eqx,
			StringTable.qdu(-1703239461),
			StringTable.qdu(-1703194598));

		Register(AlgorithmIds.eqy,
			StringTable.qdu(-1703239466),
			StringTable.qdu(-1703194598));

		Register(MediaTypeKeys.snf,
			StringTable.qdu(-1703239373),
			StringTable.qdu(-1703237541));

		Register(MediaTypeKeys.snj,
			StringTable.qdu(-1703194533),
			StringTable.qdu(-1703237541));

		Register(MediaTypeKeys.snk,
			StringTable.qdu(-1703239480),
			StringTable.qdu(-1703237541));

		Register(MediaTypeKeys.snl,
			StringTable.qdu(-1703239461),
			StringTable.qdu(-1703237541));

		Register(MediaTypeKeys.snm,
			StringTable.qdu(-1703239466),
			StringTable.qdu(-1703237541));

		Register(MediaTypeKeys.sos,
			StringTable.qdu(-1703239373),
			StringTable.qdu(-1703194608));

		Register(db.fea,
			StringTable.qdu(-1703239373),
			StringTable.qdu(-1703237541));

		Register(db.feb,
			StringTable.qdu(-1703194533),
			StringTable.qdu(-1703237541));

		Register(db.fec,
			StringTable.qdu(-1703239480),
			StringTable.qdu(-1703237541));

		Register(db.fed,
			StringTable.qdu(-1703239461),
			StringTable.qdu(-1703237541));

		Register(db.fee,
			StringTable.qdu(-1703239466),
			StringTable.qdu(-1703237541));

		Register(db.fdv,
			StringTable.qdu(-1703239373),
			StringTable.qdu(-1703194598));

		Register(db.fdw,
			StringTable.qdu(-1703239480),
			StringTable.qdu(-1703194598));

		Register(db.fdx,
			StringTable.qdu(-1703239373),
			StringTable.qdu(-1703197886));

		Register(db.fdy,
			StringTable.qdu(-1703239480),
			StringTable.qdu(-1703197886));

		// These keys get a display name but no canonical name, so GetCanonicalName returns them
		// unchanged.
		displayNames.Add(MediaTypeKeys.sor.GetIdentifier(),
			StringTable.qdu(-1703194608));
		displayNames.Add(AlgorithmIds.eqm.GetIdentifier(),
			StringTable.qdu(-1703194598));
		displayNames.Add(bu.eok.GetIdentifier(),
			StringTable.qdu(-1703194598));
		displayNames.Add(lz.hbf.GetIdentifier(),
			StringTable.qdu(-1703194598));
		displayNames.Add(bkl.rgy,
			StringTable.qdu(-1703197886));
		displayNames.Add(drz.acyo.GetIdentifier(),
			StringTable.qdu(-1703197871));
		displayNames.Add(drz.acyp.GetIdentifier(),
			StringTable.qdu(-1703197854));
		displayNames.Add(StringTable.qdu(-1703197839),
			StringTable.qdu(-1703197854));
		displayNames.Add(StringTable.qdu(-1703197924),
			StringTable.qdu(-1703197871));

		// Canonical names without display names; GetDisplayName returns these keys unchanged.
		canonicalNames.Add(AlgorithmIds.ero.GetIdentifier(),
			StringTable.qdu(-1703239455));
		canonicalNames.Add(AlgorithmIds.erp.GetIdentifier(),
			StringTable.qdu(-1703197772));
		canonicalNames.Add(AlgorithmIds.erq.GetIdentifier(),
			StringTable.qdu(-1703239425));
		canonicalNames.Add(bga.qin.GetIdentifier(),
			StringTable.qdu(-1703239373));
		canonicalNames.Add(NistAlgorithms.qpq.GetIdentifier(),
			StringTable.qdu(-1703194533));
		canonicalNames.Add(NistAlgorithms.qpn.GetIdentifier(),
			StringTable.qdu(-1703239480));
		canonicalNames.Add(NistAlgorithms.qpo.GetIdentifier(),
			StringTable.qdu(-1703239461));
		canonicalNames.Add(NistAlgorithms.qpp.GetIdentifier(),
			StringTable.qdu(-1703239466));
		canonicalNames.Add(bu.eoi.GetIdentifier(),
			StringTable.qdu(-1703197889));
		canonicalNames.Add(bu.eoh.GetIdentifier(),
			StringTable.qdu(-1703239435));
		canonicalNames.Add(bu.eoj.GetIdentifier(),
			StringTable.qdu(-1703198001));
		canonicalNames.Add(drz.acyk.GetIdentifier(),
			StringTable.qdu(-1703197985));
		canonicalNames.Add(StringTable.qdu(-1703197976),
			StringTable.qdu(-1703197985));

		// Each canonical name gets one alternative name, which LoadWithFallback tries after the
		// name itself fails to load.
		aliases.Add(StringTable.qdu(-1703239373),
			new string[] { StringTable.qdu(-1703198069) });
		aliases.Add(StringTable.qdu(-1703194533),
			new string[] { StringTable.qdu(-1703198073) });
		aliases.Add(StringTable.qdu(-1703239480),
			new string[] { StringTable.qdu(-1703198063) });
		aliases.Add(StringTable.qdu(-1703239461),
			new string[] { StringTable.qdu(-1703198045) });
		aliases.Add(StringTable.qdu(-1703239466),
			new string[] { StringTable.qdu(-1703198019) });

		// The five media identifier strings and bkl.rgw are the only entries.
		bareIdentifiers.Add(bkl.rgw);
		bareIdentifiers.Add(mediaKey1);
		bareIdentifiers.Add(mediaKey2);
		bareIdentifiers.Add(mediaKey3);
		bareIdentifiers.Add(mediaKey4);
		bareIdentifiers.Add(mediaKey5);

		// Parallels the DSA branch of ResolveClassName for the same five type strings, but maps to
		// the media identifier strings instead.
		typeNames.Add(bkl.rgl, mediaKey1);
		typeNames.Add(bkl.rgm, mediaKey2);
		typeNames.Add(bkl.rgn, mediaKey3);
		typeNames.Add(bkl.rgo, mediaKey4);
		typeNames.Add(bkl.rgp, mediaKey5);
	}

	/// <summary>
	/// Stores the identifier's string form in both tables, so lookups take that string, not the
	/// identifier object.
	/// </summary>
	private static void Register(ObjectIdentifier2 id, string canonicalName, string displayName)
	{
		string htmlElement = id.GetIdentifier();

		canonicalNames.Add(htmlElement, canonicalName);

		displayNames.Add(htmlElement, displayName);
	}
	
	#region Methods

	/// <summary>
	/// An identifier added through Register yields its canonical name; any string without an entry
	/// is returned as given.
	/// </summary>
	internal string GetCanonicalName(string @when)
	{
		string converted = (string)canonicalNames[@when];
		return converted == null ? @when : converted;	
	}

	/// <summary>
	/// For identifiers in bareIdentifiers the what argument is dropped and the handle has no
	/// parameters; all others keep what as given, even when it is null.
	/// </summary>
	internal AlgorithmIdentifier2 CreateHandle(ObjectIdentifier2 when, Asn1Object what)
	{
		if (bareIdentifiers.Contains(when.GetIdentifier()))
		{
			return new AlgorithmIdentifier2(when);
		}
        else
        {
            return new AlgorithmIdentifier2(when, what);
        }
	}

	/// <summary>
	/// Returns a copy of the stored array so callers cannot change the shared table; an unknown
	/// name yields a new empty array, never null.
	/// </summary>
	internal string[] GetAliases(string of)
	{
		string[] converted = (string[])aliases[of];
		return converted == null ? new string[0] : (string[])converted.Clone(); 
	}

	/// <summary>
	/// Like GetCanonicalName, falls back to the input string when no display name is registered.
	/// </summary>
	internal string GetDisplayName(string when)
	{
		string converted = (string)displayNames[when];
		return converted == null ? when : converted;
	}

	/// <summary>
	/// Tries url first, and only an EncodingException starts the fallback; any other exception
	/// escapes at once. Aliases are tried in stored order and the first that loads wins. When every
	/// alias fails, or url has none (GetAliases gives an empty array, so the loop is skipped), the
	/// exception from the first attempt is thrown rather than one from an alias.
	/// </summary>
	internal IByteBuffer LoadWithFallback(string url)
	{
		IByteBuffer sup = null;

		try
		{
			sup = HashUtilities.qdk(url);
		}
		catch (EncodingException exc)
		{
			String[] urlVariants = GetAliases(url);

			for (int i = 0; i < urlVariants.Length; i++)
			{
				try
				{
					return HashUtilities.qdk(urlVariants[i]);
				}
				catch (EncodingException)
				{
				}
			}

			throw exc;
		}

		return sup;
	}

	/// <summary>
	/// Passes the string to HashFactory.yvl unchanged.
	/// </summary>
	internal IStringStream ParseDescriptor(string where)
	{
        string uri;

        uri = where;

        return HashFactory.yvl(uri);
	}

	/// <summary>
	/// A null what gives an empty list. Each object is converted with ekp(); only Asn1Helper nodes
	/// whose emq() is 2 are kept, wrapped in gd, and all others are skipped without error. Any
	/// exception while handling an item becomes a CertificateException and stops the loop.
	/// </summary>
	internal IContainerSource CreateFromArgs(string when, IAttributeValue what)
	{
		IList nodes = ListFactory.gjr();

        Asn1Object2 node;
        Asn1Helper attrNode;
        if (what != null)
        {
            foreach (Asn1Object obj in what)
            {
                try
                {
                    node = obj.ekp();
                    if (node is Asn1Helper)
                    {
                        attrNode = (Asn1Helper)(object)node;
                        if (attrNode.emq() == 2)
                        {
                            nodes.Add(new gd(ItemCollection.kum(attrNode, false).ouh()));
                        }
                    }
                }
                catch (Exception exc)
                {
                    throw new CertificateException(
                        StringTable.qdu(-1703198129), exc);
                }
            }
        }

        try
        {
            // ResolveRoute splits the combined string on '/' and checks its first two parts, so
            // the prefix and when together must match that shape; an InvalidCastException from its
            // element check is not caught here.
            return RouteResolver.ResolveRoute(StringTable.qdu(-1703198086) + when, new cxa(nodes));
        }
        catch (ArgumentException exc)
        {
            throw new CertificateException(
                StringTable.qdu(-1703198202), exc);
        }
	}

	/// <summary>
	/// Same flow as CreateFromArgs, except that items are gathered by CollectItems and the route
	/// prefix differs.
	/// </summary>
	internal IContainerSource CreateFromList(string when, IAttributeValue what)
	{
        // Stays null until ResolveRoute returns; the only other exit is the thrown
        // CertificateException.
        IContainerSource container = default(IContainerSource);
        IList nodes = ListFactory.gjr();

        if (what != null)
        {
            CollectItems(nodes, what);
        }

        try
        {
            IContainerSource ret = RouteResolver.ResolveRoute(StringTable.qdu(-1703198170) + when, new cxa(nodes));
            container = ret;
        }
        catch (ArgumentException exc)
        {
            throw new CertificateException(
                StringTable.qdu(-1703198202), exc);
        }

        return container;
	}

	/// <summary>
	/// Same flow again, with items from CollectElements and a third route prefix.
	/// </summary>
	internal IContainerSource CreateFromEntries(string when, IAttributeValue what)
	{
        IContainerSource container = default(IContainerSource);
        IList nodes = ListFactory.gjr();

        if (what != null)
        {
            CollectElements(nodes, what);
        }

        try
        {
            IContainerSource ret = RouteResolver.ResolveRoute(StringTable.qdu(-1703198261) + when, new cxa(nodes));
            container = ret;
        }
        catch (ArgumentException exc)
        {
            throw new CertificateException(
                StringTable.qdu(-1703198202), exc);
        }

        return container;
	}

	/// <summary>
	/// One Codec is reused for every item. Only nodes that are ItemCollection are decoded and
	/// added, and the rest are skipped. The first failure throws a CertificateException; items
	/// already added stay in the caller's list, which is then discarded because the exception
	/// escapes.
	/// </summary>
	private void CollectItems(IList nodes, IAttributeValue what)
	{
        Asn1Object2 node;
        Codec codec = new Codec();

        foreach (Asn1Object obj in what)
        {
            try
            {
                node = obj.ekp();
                if (node is ItemCollection)
                {
                    nodes.Add(codec.nmw(node.ouh()));
                }
            }
            catch (Exception exc)
            {
                throw new CertificateException(
                    StringTable.qdu(-1703198272), exc);
            }
        }
	}

    /// <summary>
    /// Unlike CollectItems, nothing is filtered: every object's ouh() output goes through the same
    /// dot instance, and the first failure aborts with a CertificateException.
    /// </summary>
    private void CollectElements(IList nodes, IAttributeValue what)
    {
        dot elNode = new dot();

        foreach (Asn1Object obj in what)
        {
            try
            {
                nodes.Add(elNode.acfx(obj.ouh()));
            }
            catch (Exception exc)
            {
                throw new CertificateException(
                    StringTable.qdu(-1703198235), exc);
            }
        }
    }

	/// <summary>
	/// When xki() is null, builds a new identifier from xkg() with DefaultCipher.tvw as parameters.
	/// Otherwise it returns the same instance, not a copy.
	/// </summary>
	internal AlgorithmIdentifier2 WrapOrClone(AlgorithmIdentifier2 identifier)
	{
        if (identifier.xki() == null)
        {
            return new AlgorithmIdentifier2(identifier.xkg(), DefaultCipher.tvw);
        }
        else
        {
            return identifier;
        }
	}

	/// <summary>
	/// Checks the key's runtime type in a fixed order (RsaKey, DsaKey, KeyBlob, cof), so the first
	/// matching branch wins. The type argument is ignored for RSA and cof keys. Every unmatched
	/// case throws ArgumentException instead of returning null.
	/// </summary>
	internal string ResolveClassName(AlgorithmCore uri, string type)
	{
		string fileName = null;

		if (uri is RsaKey)
		{
			RsaKey atomUri = (RsaKey)uri;
			// An RSA key is accepted only when adbd() is true.
			if (atomUri.adbd())
			{
				fileName = bkl.rgv;
			}
            else
            {
                throw new ArgumentException(
                    StringTable.qdu(-1703198334));
            }
		}
		else if (uri is DsaKey)
		{
			// Compares type with the five bkl type strings, and a null type throws
			// NullReferenceException from Equals. Example: bkl.rgm yields the identifier string of
			// NistAlgorithms.qre.
			if (type.Equals(bkl.rgl))
			{
				fileName = bkl.rgw;
			}
			else if (type.Equals(bkl.rgm))
			{
				fileName = NistAlgorithms.qre.GetIdentifier();
			}
			else if (type.Equals(bkl.rgn))
			{
				fileName = NistAlgorithms.qrf.GetIdentifier();
			}
			else if (type.Equals(bkl.rgo))
			{
				fileName = NistAlgorithms.qrg.GetIdentifier();
			}                    
			else if (type.Equals(bkl.rgp))
			{
				fileName = NistAlgorithms.qrh.GetIdentifier();
			}
			else
            {
                throw new ArgumentException(
                    StringTable.qdu(-1703198301));
            }
		}
		else if (uri is KeyBlob)
		{
            // When hjo() equals that table string, the fixed bkl.rha is used; otherwise typeNames
            // must hold an entry for type.
            if (((KeyBlob)uri).hjo() == StringTable.qdu(-1703197854))
            {
                fileName = bkl.rha;
            }
			else
            {
                fileName = (string)typeNames[type];
                if (fileName == null)
                {
                    throw new ArgumentException(
                        StringTable.qdu(-1703198381));
                }
            }
		}
		else if (uri is cof)
		{
			fileName = bkl.rgz;
		}
        else
        {
            throw new ArgumentException(
                StringTable.qdu(-1703198440));
        }

		return fileName;
	}

    /// <summary>
    /// Converts every object with ayk.ozk, without type checks or exception wrapping, and wraps the
    /// list directly in cde, bypassing RouteResolver. Null values give an empty result.
    /// </summary>
    public IContainerSource CreateFromArray(IAttributeValue values)
    {
        ArrayList mediaAttrs = new ArrayList();

        if (values != null)
        {
            foreach(Asn1Object obj in values)
            {
                mediaAttrs.Add(ayk.ozk(obj));
            }
        }

        return new cde(mediaAttrs);
    }
	#endregion
}
