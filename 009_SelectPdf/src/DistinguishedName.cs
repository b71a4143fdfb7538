/*
 * Models a distinguished name as three lists kept by index: attribute type identifiers, their text
 * values, and flags saying whether an attribute joins the set before it. The constructor fills
 * these lists by walking a parsed sequence of attribute sets. Static tables map identifiers to
 * keywords (a full table and two smaller subsets) and keywords back to identifiers. FormatString
 * renders "keyword=value" pairs with special characters escaped, joining members of one set with
 * '+' and sets with ','. IsEquivalentTo compares two names in either direction, and a process-wide
 * flag decides whether ToString reverses the set order.
 */
using System;
using System.Text;
using System.Collections;
using SelectPdf;

/**
 * <pre>
 * RDNSequence ::= SEQUENCE OF RelativeDistinguishedName
 * </pre>
 */
internal  sealed class DistinguishedName
    : DerEncodableBase
{
    /// <summary>
    /// Attribute type identifiers used as keys in the keyword tables below; each is built once when
    /// the type is first used, from resolver text that is not read here.
    /// </summary>
    internal static readonly ObjectIdentifier StandardAttributeType01 = new ObjectIdentifier(StringResolver.Decode(-75928718));
    internal static readonly ObjectIdentifier StandardAttributeType02 = new ObjectIdentifier(StringResolver.Decode(-75928820));
    internal static readonly ObjectIdentifier StandardAttributeType03 = new ObjectIdentifier(StringResolver.Decode(-75928801));
    internal static readonly ObjectIdentifier StandardAttributeType04 = new ObjectIdentifier(StringResolver.Decode(-75928786));
    internal static readonly ObjectIdentifier StandardAttributeType05 = new ObjectIdentifier(StringResolver.Decode(-75938040));
    internal static readonly ObjectIdentifier StandardAttributeType06 = new ObjectIdentifier(StringResolver.Decode(-75928775));
    internal static readonly ObjectIdentifier StandardAttributeType07 = new ObjectIdentifier(StringResolver.Decode(-75929397));
    internal static readonly ObjectIdentifier StandardAttributeType08 = new ObjectIdentifier(StringResolver.Decode(-75929403));
    internal static readonly ObjectIdentifier StandardAttributeType09 = new ObjectIdentifier(StringResolver.Decode(-75929385));
    internal static readonly ObjectIdentifier StandardAttributeType10 = new ObjectIdentifier(StringResolver.Decode(-75929375));
    internal static readonly ObjectIdentifier StandardAttributeType11 = new ObjectIdentifier(StringResolver.Decode(-75929357));
    internal static readonly ObjectIdentifier StandardAttributeType12 = new ObjectIdentifier(StringResolver.Decode(-75929470));
    internal static readonly ObjectIdentifier StandardAttributeType13 = new ObjectIdentifier(StringResolver.Decode(-75929443));
    internal static readonly ObjectIdentifier StandardAttributeType14 = new ObjectIdentifier(StringResolver.Decode(-75929428));
    internal static readonly ObjectIdentifier StandardAttributeType15 = new ObjectIdentifier(StringResolver.Decode(-75929409));
    internal static readonly ObjectIdentifier StandardAttributeType16 = new ObjectIdentifier(StringResolver.Decode(-75929522));
    internal static readonly ObjectIdentifier StandardAttributeType17 = new ObjectIdentifier(StringResolver.Decode(-75929511));
    internal static readonly ObjectIdentifier StandardAttributeType18 = new ObjectIdentifier(StringResolver.Decode(-75929496));
    internal static readonly ObjectIdentifier StandardAttributeType19 = new ObjectIdentifier(StringResolver.Decode(-75929477));
    internal static readonly ObjectIdentifier StandardAttributeType20 = new ObjectIdentifier(StringResolver.Decode(-75929597));
    internal static readonly ObjectIdentifier StandardAttributeType21 = new ObjectIdentifier(StringResolver.Decode(-75929557));
    internal static readonly ObjectIdentifier StandardAttributeType22 = new ObjectIdentifier(StringResolver.Decode(-75929549));
    internal static readonly ObjectIdentifier StandardAttributeType23 = new ObjectIdentifier(StringResolver.Decode(-75929125));
    internal static readonly ObjectIdentifier StandardAttributeType24 = new ObjectIdentifier(StringResolver.Decode(-75929117));
    internal static readonly ObjectIdentifier StandardAttributeType25 = new ObjectIdentifier(StringResolver.Decode(-75929097));
    internal static readonly ObjectIdentifier StandardAttributeType26 = new ObjectIdentifier(StringResolver.Decode(-75929210));
    /// <summary>
    /// These four reuse instances held by other registries rather than building new identifiers.
    /// </summary>
    internal static readonly ObjectIdentifier StandardAttributeType27 = ResourceKeys2.SeptenaryKey;
    internal static readonly ObjectIdentifier StandardAttributeType28 = ResourceKeys2.OctonaryKey;
    internal static readonly ObjectIdentifier StandardAttributeType29 = KeyRegistry.Key16;
    internal static readonly ObjectIdentifier StandardAttributeType30 = KeyRegistry.Key17;
    internal static readonly ObjectIdentifier StandardAttributeType31 = KeyRegistry.Key19;
    /// <summary>
    /// An alias of type 29, so the two keywords added for it at the end of the static constructor
    /// resolve to the same identifier.
    /// </summary>
    internal static readonly ObjectIdentifier StandardAttributeType32 = StandardAttributeType29;
    internal static readonly ObjectIdentifier StandardAttributeType33 = new ObjectIdentifier(StringResolver.Decode(-75929199));
    internal static readonly ObjectIdentifier StandardAttributeType34 = new ObjectIdentifier(StringResolver.Decode(-75929162));
    /// <summary>
    /// A one-element array used as a mutable static flag; it is shared by every instance and read
    /// by ToString to choose whether sets are reversed.
    /// </summary>
    private static readonly bool[] sharedFlag = new bool[1];
    /// <summary>
    /// Identifier-to-keyword table used by ToString; identifiers missing from a table are written
    /// in their dotted text form instead.
    /// </summary>
    internal static readonly Hashtable oidKeywordMap = new Hashtable();
    /// <summary>
    /// A smaller subset of the full table.
    /// </summary>
    internal static readonly Hashtable oidKeywordsTrimmed = new Hashtable();
    /// <summary>
    /// The same entries as the trimmed table minus types 33 and 34.
    /// </summary>
    internal static readonly Hashtable oidKeywordsMinimal = new Hashtable();
    /// <summary>
    /// Keyword-to-identifier lookup; several keywords may point to one identifier.
    /// </summary>
    internal static readonly Hashtable keywordOidMap = new Hashtable();
    /// <summary>
    /// Fills the tables once before any static member is used; Hashtable.Add throws on a key that
    /// is already present, which would make the type initializer fail.
    /// </summary>
    static DistinguishedName()
    {
        oidKeywordMap.Add(StandardAttributeType01, StringResolver.Decode(-75684922));
        oidKeywordMap.Add(StandardAttributeType02, StringResolver.Decode(-75685646));
        oidKeywordMap.Add(StandardAttributeType04, StringResolver.Decode(-75685771));
        oidKeywordMap.Add(StandardAttributeType03, StringResolver.Decode(-75929258));
        oidKeywordMap.Add(StandardAttributeType05, StringResolver.Decode(-75938298));
        oidKeywordMap.Add(StandardAttributeType08, StringResolver.Decode(-75685083));
        oidKeywordMap.Add(StandardAttributeType09, StringResolver.Decode(-75929233));
        oidKeywordMap.Add(StandardAttributeType07, StringResolver.Decode(-75929244));
        oidKeywordMap.Add(StandardAttributeType29, StringResolver.Decode(-75684984));
        oidKeywordMap.Add(StandardAttributeType33, StringResolver.Decode(-75519719));
        oidKeywordMap.Add(StandardAttributeType34, StringResolver.Decode(-75929333));
        oidKeywordMap.Add(StandardAttributeType06, StringResolver.Decode(-75929343));
        oidKeywordMap.Add(StandardAttributeType10, StringResolver.Decode(-75929326));
        oidKeywordMap.Add(StandardAttributeType11, StringResolver.Decode(-75929300));
        oidKeywordMap.Add(StandardAttributeType12, StringResolver.Decode(-75929284));
        oidKeywordMap.Add(StandardAttributeType13, StringResolver.Decode(-75929905));
        oidKeywordMap.Add(StandardAttributeType31, StringResolver.Decode(-75929892));
        oidKeywordMap.Add(StandardAttributeType30, StringResolver.Decode(-75929862));
        oidKeywordMap.Add(StandardAttributeType14, StringResolver.Decode(-75929971));
        oidKeywordMap.Add(StandardAttributeType17, StringResolver.Decode(-75929964));
        oidKeywordMap.Add(StandardAttributeType18, StringResolver.Decode(-75929939));
        oidKeywordMap.Add(StandardAttributeType25, StringResolver.Decode(-75929923));
        oidKeywordMap.Add(StandardAttributeType24, StringResolver.Decode(-75930047));
        oidKeywordMap.Add(StandardAttributeType22, StringResolver.Decode(-75930025));
        oidKeywordMap.Add(StandardAttributeType23, StringResolver.Decode(-75929998));
        oidKeywordMap.Add(StandardAttributeType21, StringResolver.Decode(-75930085));
        oidKeywordMap.Add(StandardAttributeType20, StringResolver.Decode(-75930092));
        oidKeywordMap.Add(StandardAttributeType19, StringResolver.Decode(-75930053));
        oidKeywordMap.Add(StandardAttributeType16, StringResolver.Decode(-75929655));
        oidKeywordMap.Add(StandardAttributeType15, StringResolver.Decode(-75929634));
        oidKeywordMap.Add(StandardAttributeType27, StringResolver.Decode(-75929631));
        oidKeywordsTrimmed.Add(StandardAttributeType01, StringResolver.Decode(-75684922));
        oidKeywordsTrimmed.Add(StandardAttributeType02, StringResolver.Decode(-75685646));
        oidKeywordsTrimmed.Add(StandardAttributeType03, StringResolver.Decode(-75929258));
        oidKeywordsTrimmed.Add(StandardAttributeType05, StringResolver.Decode(-75938298));
        oidKeywordsTrimmed.Add(StandardAttributeType08, StringResolver.Decode(-75685083));
        oidKeywordsTrimmed.Add(StandardAttributeType09, StringResolver.Decode(-75929233));
        oidKeywordsTrimmed.Add(StandardAttributeType06, StringResolver.Decode(-75929343));
        oidKeywordsTrimmed.Add(StandardAttributeType33, StringResolver.Decode(-75519719));
        oidKeywordsTrimmed.Add(StandardAttributeType34, StringResolver.Decode(-75929333));
        oidKeywordsMinimal.Add(StandardAttributeType01, StringResolver.Decode(-75684922));
        oidKeywordsMinimal.Add(StandardAttributeType02, StringResolver.Decode(-75685646));
        oidKeywordsMinimal.Add(StandardAttributeType03, StringResolver.Decode(-75929258));
        oidKeywordsMinimal.Add(StandardAttributeType05, StringResolver.Decode(-75938298));
        oidKeywordsMinimal.Add(StandardAttributeType08, StringResolver.Decode(-75685083));
        oidKeywordsMinimal.Add(StandardAttributeType09, StringResolver.Decode(-75929233));
        oidKeywordsMinimal.Add(StandardAttributeType06, StringResolver.Decode(-75929343));
        keywordOidMap.Add(StringResolver.Decode(-75684914), StandardAttributeType01);
        keywordOidMap.Add(StringResolver.Decode(-75685638), StandardAttributeType02);
        keywordOidMap.Add(StringResolver.Decode(-75685763), StandardAttributeType04);
        keywordOidMap.Add(StringResolver.Decode(-75929717), StandardAttributeType03);
        keywordOidMap.Add(StringResolver.Decode(-75929728), StandardAttributeType05);
        keywordOidMap.Add(StringResolver.Decode(-75685075), StandardAttributeType08);
        keywordOidMap.Add(StringResolver.Decode(-75626500), StandardAttributeType09);
        keywordOidMap.Add(StringResolver.Decode(-75929703), StandardAttributeType07);
        keywordOidMap.Add(StringResolver.Decode(-75929684), StandardAttributeType06);
        keywordOidMap.Add(StringResolver.Decode(-75929671), StandardAttributeType32);
        keywordOidMap.Add(StringResolver.Decode(-75929780), StandardAttributeType33);
        keywordOidMap.Add(StringResolver.Decode(-75684880), StandardAttributeType32);
        keywordOidMap.Add(StringResolver.Decode(-75929787), StandardAttributeType34);
        keywordOidMap.Add(StringResolver.Decode(-75929773), StandardAttributeType10);
        keywordOidMap.Add(StringResolver.Decode(-75929747), StandardAttributeType11);
        keywordOidMap.Add(StringResolver.Decode(-75929731), StandardAttributeType12);
        keywordOidMap.Add(StringResolver.Decode(-75929844), StandardAttributeType13);
        keywordOidMap.Add(StringResolver.Decode(-75929827), StandardAttributeType31);
        keywordOidMap.Add(StringResolver.Decode(-75929797), StandardAttributeType30);
        keywordOidMap.Add(StringResolver.Decode(-75930430), StandardAttributeType14);
        keywordOidMap.Add(StringResolver.Decode(-75930411), StandardAttributeType17);
        keywordOidMap.Add(StringResolver.Decode(-75930398), StandardAttributeType18);
        keywordOidMap.Add(StringResolver.Decode(-75930382), StandardAttributeType25);
        keywordOidMap.Add(StringResolver.Decode(-75930490), StandardAttributeType24);
        keywordOidMap.Add(StringResolver.Decode(-75930476), StandardAttributeType22);
        keywordOidMap.Add(StringResolver.Decode(-75930445), StandardAttributeType23);
        keywordOidMap.Add(StringResolver.Decode(-75930536), StandardAttributeType21);
        keywordOidMap.Add(StringResolver.Decode(-75930539), StandardAttributeType20);
        keywordOidMap.Add(StringResolver.Decode(-75930504), StandardAttributeType19);
        keywordOidMap.Add(StringResolver.Decode(-75930610), StandardAttributeType16);
        keywordOidMap.Add(StringResolver.Decode(-75930593), StandardAttributeType15);
        keywordOidMap.Add(StringResolver.Decode(-75930586), StandardAttributeType27);
    }

    /// <summary>
    /// One entry per attribute in encounter order; FormatString, GetMetadata and IsEquivalentTo
    /// read values and added at the same index as ordering.
    /// </summary>
    private readonly System.Collections.IList	ordering = new ArrayList();
    private System.Collections.IList				values = new ArrayList();
    /// <summary>
    /// added[i] is true when attribute i belongs to the same set as attribute i-1, so a false entry
    /// starts a new set.
    /// </summary>
    private System.Collections.IList				added = new ArrayList();
    /// <summary>
    /// Cached encoding, set by the constructor or built lazily by GetMetadata.
    /// </summary>
    private EncodableSequence encoded;

    /// <summary>
    /// Flattens the sequence: each element is a set, and each set member must be a two-element
    /// type/value sequence. For example, sets {A} and {B, C} give ordering [A, B, C] and added
    /// [false, false, true].
    /// </summary>
    protected DistinguishedName(

    EncodableSequence  seq)
    {
        encoded = seq;
        for (IEnumerator e = seq.GetEnumerator(); e.MoveNext(); )
        {
            DerEncodableBase	rdnEncodable = (DerEncodableBase)e.Current;
            ElementSet				rdn = ElementSet.GetInstance(rdnEncodable.GetMetadata());

            for (int i = 0; i < rdn.Count(); ++i)
            {
                EncodableSequence               attrTV = EncodableSequence.ParseObject(rdn[i].GetMetadata());

                // Any member that is not exactly two elements long throws ArgumentException, and
                // the partly filled instance is discarded.
                if (attrTV.GetCount() != 2)
                {
                    throw new ArgumentException(StringResolver.Decode(-75586472));
                }

                ordering.Add(ObjectIdentifier.FromObject(attrTV[0].GetMetadata()));

                EncodedValue			pValue = attrTV[1].GetMetadata();
                // Only values that can describe themselves as text are stored.
                if (pValue is IDescribable)
                {
                    String value = ((IDescribable)pValue).GetDescription();
                    // Such a value gets the same text put in front that AppendValue inserts before
                    // special characters.
                    if (value.StartsWith(StringResolver.Decode(-75684154)))
                    {
                        value = StringResolver.Decode(-75673235) + value;
                    }
                    values.Add(value);
                }
                else
                {
                    values.Add(pValue.ToString());
                }

                // The first member of each set gets false and later members get true. This is why
                // FormatString can count on a builder already existing whenever it meets a true
                // flag.
                added.Add(i != 0);
            }
        }
    }

    internal static bool GetSharedFlag()
    {
        return sharedFlag[0];
    }

    internal static void SetSharedFlag(bool a)
    {
        sharedFlag[0] = a;
    }

    /// <summary>
    /// Parses the key into a sequence, passing inOrder through, and then wraps the result the same
    /// way FromObject does.
    /// </summary>
    internal static DistinguishedName FromTypedName(ResourceKey  seq, bool inOrder)
    {
        return FromObject(EncodableSequence.ParseEncodable(seq, inOrder));
    }

    /// <summary>
    /// Null and existing instances are returned unchanged. Anything else is parsed as a sequence
    /// and wrapped in a new instance, and any exception from parsing or from the constructor
    /// reaches the caller.
    /// </summary>
    internal static DistinguishedName FromObject(

    Object  obj)
    {
        if (obj == null || obj is DistinguishedName)
        {
            return (DistinguishedName) obj;
        }

        return new DistinguishedName(EncodableSequence.ParseObject(obj));
    }
    /// <summary>
    /// Returns the cached encoding when present. Otherwise it walks the flags, closing the current
    /// set into seq at every attribute that starts a new set and once more after the loop. With
    /// added [false, false, true] two sets are produced, and an empty name still yields one empty
    /// set.
    /// </summary>
    public override EncodedValue GetMetadata()
    {
        if (encoded == null)
        {
            ElementList4 seq = new ElementList4(Array.Empty<DerEncodableBase>());
            ElementList4 set = new ElementList4(Array.Empty<DerEncodableBase>());
            ObjectIdentifier lastOID = null;
            for (int i = 0; i != ordering.Count; i++)
            {
                ObjectIdentifier oid = (ObjectIdentifier)ordering[i];
                string sValue = (String)values[i];

                // lastOID is null only on the first pass, so the first attribute never closes a
                // set.
                if (lastOID != null
                    && !((Boolean)added[i]))
                {
                    seq.AddRange(new DerEncodableBase[] { new ItemCollection2(set) });
                    set = new ElementList4(Array.Empty<DerEncodableBase>());
                }

                lastOID = oid;
            }

            seq.AddRange(new DerEncodableBase[] { new ItemCollection2(set) });

            encoded = new ElementCollection2(seq);
        }
        return encoded;
    }

    /// <summary>
    /// Writes the keyword from oidSymbols, or the identifier's text when the table has none, then
    /// '=' and the value. Special characters in the value get escape text inserted before them.
    /// </summary>
    private void AppendValue(

            StringBuilder  buf,

            IDictionary    oidSymbols,

            ObjectIdentifier    oid,

            string           str)
    {
        string sym = (string) oidSymbols[oid];

        if (sym != null)
        {
            buf.Append(sym);
        }
        else
        {
            buf.Append(oid.GetText());
        }

        buf.Append('=');

        // Remembers where the value starts so that only the value is scanned, never the keyword or
        // '='.
        int index = buf.Length;

        buf.Append(str);

        int end = buf.Length;

        // A value that starts with this resolved prefix keeps its first two characters unescaped.
        if (str.StartsWith(StringResolver.Decode(-75930168)))
        {
            index += 2;
        }

        // escape ',', '"', '\', '+', '=', '<', '>' and ';'
        while (index != end)
        {
            if ((buf[index] == ',')
            || (buf[index] == '"')
            || (buf[index] == '\\')
            || (buf[index] == '+')
            || (buf[index] == '=')
            || (buf[index] == '<')
            || (buf[index] == '>')
            || (buf[index] == ';'))
            {
                // Both index and end move by one, matching one inserted character, so the scan
                // resumes after the special character. For example, in "K=a+b" the value starts at
                // 2; the escape goes in at 3, '+' moves to 4, index becomes 5 ('b'), and end grows
                // from 5 to 6.
                buf.Insert(index, StringResolver.Decode(-75673235));
                index++;
                end++;
            }

            index++;
        }
    }

    /// <summary>
    /// Builds one builder per set, adding joined members with '+', then joins the sets with ','.
    /// reverse flips only the order of the sets, not of the members within a set. For ordering [A,
    /// B, C] with added [false, false, true], the result is "A=x,B=y+C=z", or "B=y+C=z,A=x" when
    /// reversed; an empty name gives an empty string.
    /// </summary>
    internal String FormatString(

            bool        reverse,

            IDictionary		oidSymbols)
    {
        ArrayList vals = new ArrayList();
        StringBuilder sb = null;
        for (int i = 0; i < ordering.Count; i++)
        {
            // sb is non-null here because the constructor always marks the first attribute as
            // starting a set.
            if ((Boolean)added[i])
            {
                sb.Append('+');
                AppendValue(sb, oidSymbols, (ObjectIdentifier)ordering[i], (string)values[i]);
            }
            else
            {
                sb = new StringBuilder();
                AppendValue(sb, oidSymbols, (ObjectIdentifier)ordering[i], (string)values[i]);
                vals.Add(sb);
            }
        }

        if (reverse)
        {
            vals.Reverse();
        }

        StringBuilder buf = new StringBuilder();
        if (vals.Count > 0)
        {
            buf.Append(vals[0].ToString());

            for (int i = 1; i < vals.Count; ++i)
            {
                buf.Append(',');
                buf.Append(vals[i].ToString());
            }
        }

        return buf.ToString();
    }

    /// <summary>
    /// Uses the full keyword table and the process-wide reversal flag, so changing the flag changes
    /// the output of every instance.
    /// </summary>
    public override string ToString()
    {
        return FormatString(GetSharedFlag(), oidKeywordMap);
    }

    /// <summary>
    /// Two names are equivalent when they have the same number of attributes and each attribute of
    /// this name matches a distinct, unused attribute of the other with an equal identifier and an
    /// equal value (by ValuesEqual). Set grouping is not compared. For example, [A=x, B=y] against
    /// [B=y, A=x] walks backward: B=y matches j=0, then A=x matches j=1, so the result is true.
    /// </summary>
    internal bool IsEquivalentTo(DistinguishedName  other)
    {
        if (other == null)
        {
            return false;
        }

        if (other == this)
        {
            return true;
        }

        int orderingSize = ordering.Count;

        if (orderingSize != other.ordering.Count)
        {
            return false;
        }

        // Two empty names are equal.
        if (orderingSize == 0)
        {
            return true;
        }

        // Marks entries of the other name already used, so repeated attributes need repeated
        // counterparts: [A=x, A=x] against [A=x, A=y] fails on the second A=x.
        bool[] indexOrdering = new bool[orderingSize];
        int start, end, delta;

        // The walk direction changes only which attribute is matched first. The matching itself is
        // greedy, taking the first unused candidate that fits.
        if (ordering[0].Equals(other.ordering[0])) // guess forward
        {
            start = 0;
            end = orderingSize;
            delta = 1;
        }
        else // guess reversed - most common problem
        {
            start = orderingSize - 1;
            end = -1;
            delta = -1;
        }

        for (int i = start; i != end; i += delta)
        {
            bool found = false;
            ObjectIdentifier  oid = (ObjectIdentifier)ordering[i];
            string val = (string)values[i];

            for (int j = 0; j < orderingSize; j++)
            {
                if (indexOrdering[j])
                {
                    continue;
                }

                ObjectIdentifier  oOID = (ObjectIdentifier)other.ordering[j];

                if (oid.Equals(oOID))
                {
                    string oVal = (string)other.values[j];

                    if (ValuesEqual(val, oVal))
                    {
                        indexOrdering[j] = true;
                        found = true;
                        break;
                    }
                }
            }

            if (!found)
            {
                return false;
            }
        }

        return true;
    }

    /// <summary>
    /// Compares the canonical forms, and if they differ, tries again after collapsing runs of
    /// spaces. "a  b" and "A b" are equal on the second try.
    /// </summary>
    private bool ValuesEqual(String  s1, String  s2)
    {
        String v1 = Canonicalize(s1);
        String v2 = Canonicalize(s2);

        if (!v1.Equals(v2))
        {
            v1 = StripInternalSpaces(v1);
            v2 = StripInternalSpaces(v2);
            if (!v1.Equals(v2))
            {
                return false;
            }
        }

        return true;
    }

    /// <summary>
    /// Lower-cases with the invariant culture and trims. A value starting with the marker the
    /// constructor checks for is decoded from its second character on and parsed, and its text
    /// form, lower-cased and trimmed, replaces the value when it has one. Exceptions from decoding
    /// or parsing reach the caller.
    /// </summary>
    private String Canonicalize(String str)
    {
        // convert to lower case
        String value = str.ToLower(System.Globalization.CultureInfo.InvariantCulture).Trim();

        if (value.StartsWith(StringResolver.Decode(-75684154)))
        {
                TextValue		stringIn       = new TextValue();
                EncodedValue asn1Obj = EncodedValue.FromBytes(stringIn.Decode(value.Substring(1)));
                if (asn1Obj is IDescribable)
                {
                    IDescribable dS = (IDescribable)asn1Obj;

                    value = dS.GetDescription().ToLower(System.Globalization.CultureInfo.InvariantCulture).Trim();
                }
        }
        return value;
    }

    /// <summary>
    /// Collapses each run of ' ' characters into one and leaves other whitespace alone; "a   b"
    /// becomes "a b". lastChar starts at 0, so the first character is always kept.
    /// </summary>
    private String StripInternalSpaces(string str)
    {
        StringBuilder buf = new StringBuilder();
        char lastChar = (char)0;

        for (int i = 0; i < str.Length; i++)
        {
            char ch = str[i];
            if (lastChar == ' ' && ch == ' ')
            {
                continue;
            }
            buf.Append(ch);
            lastChar = ch;
        }

        return buf.ToString();
    }
}
