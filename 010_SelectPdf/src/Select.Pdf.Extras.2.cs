/*
 * Keeps a registry of document resources and a second, static helper for XML text.
 * ResourceRegistry2 wraps a PackageRegistry: every Register overload passes its node, path or
 * bytes down to that store, and the folder methods add up the counts the store reports. Bundles
 * are built from a SortedView that is looked up in a ResultCache and built only on a miss.
 * XmlNameHelper answers character-level questions with 256-entry lookup tables for Latin-1 and
 * range tests above that, and builds escaped or cleaned strings only when needed.
 */
using System;
using System.Collections.Generic;
using System.Text;

internal sealed partial class ResourceRegistry2
{
    /// <summary>
    /// Backing store for every registration and lookup; the constructor never leaves it null.
    /// </summary>
    private readonly PackageRegistry registry;
    /// <summary>
    /// Memo of SortedView results per CompositeKey, optionally split by package registry.
    /// </summary>
    private readonly ResultCache cache;
    /// <summary>
    /// Appended to every key list in BuildModule, so each view this instance builds carries it as
    /// its last key.
    /// </summary>
    protected internal readonly string tag;
    /// <summary>
    /// Per-module FontCache entries; ClearEntries empties it.
    /// </summary>
    protected internal readonly IDictionary<ModuleId, FontCache> entries;
    public ResourceRegistry2(PackageRegistry packageRegistry, string tagName)
    {
        // A null packageRegistry gets a fresh, empty store, so the methods below never need a null
        // check.
        registry = packageRegistry != null ? packageRegistry : new PackageRegistry();
        entries = new Dictionary<ModuleId, FontCache>();
#pragma warning disable
        // The cache is built over the registry, so this must run after the assignment above.
        cache = new ResultCache(registry);
#pragma warning restore
        tag = tagName;
    }
    /// <summary>
    /// All node overloads end here, passing null as the store's third argument.
    /// </summary>
    public bool Register(RenderNodeBase node, string name, LoadOptions options)
    {
        return registry.AddModuleWithOptions(node, name, null, options);
    }
    public bool Register(RenderNodeBase node, string name)
    {
        return Register(node, name, null);
    }
    public bool Register(RenderNodeBase node)
    {
        // The name comes from DescribeSource, so a FileSource gets one fixed name and any other
        // node gets another.
        return Register(node, DescribeSource(node));
    }
    public bool Register(string path, string name, LoadOptions options)
    {
        return registry.AddFromNameWithOptions(path, name, null, options);
    }
    public bool Register(string path, string name)
    {
        return Register(path, name, null);
    }
    public bool Register(string path)
    {
        return Register(path, (string)null);
    }
    public bool Register(byte[] data, string name, LoadOptions options)
    {
        return registry.AddFromBytesWithOptions(data, name, null, options);
    }
    public bool Register(byte[] data, string name)
    {
        return Register(data, name, null);
    }
    public bool Register(byte[] data)
    {
        return Register(data, (string)null);
    }
    /// <summary>
    /// Returns whatever count the store's LoadPath gives for the path.
    /// </summary>
    public int CountOccurrences(string path)
    {
        return registry.LoadPath(path);
    }
    /// <summary>
    /// Sums the counts from eight folders, starting with the user data directory.
    /// </summary>
    public int CountAll()
    {
        int count = 0;
        foreach (string folder in new string[] { FileUtil.GetUserDataDirectory(), StringTable.Get(-1703007185), StringTable.Get(-1703007180), StringTable.Get(-1702964271), StringTable.Get(-1702964240), StringTable.Get(-1702964327) })
        {
            // The first six folders are loaded with the flag set to true.
            count += registry.LoadFolder(folder, true);
        }
        foreach (string folder in new string[] { StringTable.Get(-1702964294), StringTable.Get(-1702964403) })
        {
            // The last two folders are loaded with the flag set to false.
            count += registry.LoadFolder(folder, false);
        }
        return count;
    }
    /// <summary>
    /// Registers fourteen fixed paths and ignores each result, so the returned 14 counts attempts,
    /// not successes.
    /// </summary>
    public int RegisterDefaults()
    {
        Register(StringTable.Get(-1703007456));
        Register(StringTable.Get(-1703007438));
        Register(StringTable.Get(-1703007545));
        Register(StringTable.Get(-1703007507));
        Register(StringTable.Get(-1703007497));
        Register(StringTable.Get(-1703007609));
        Register(StringTable.Get(-1703007574));
        Register(StringTable.Get(-1703007562));
        Register(StringTable.Get(-1703007650));
        Register(StringTable.Get(-1703007639));
        Register(StringTable.Get(-1703007617));
        Register(StringTable.Get(-1703007730));
        Register(StringTable.Get(-1703007721));
        Register(StringTable.Get(-1703360998));
        return 14;
    }
#pragma warning disable
    public PackageRegistry GetStore()
    {
        return registry;
    }
#pragma warning restore
#pragma warning disable
    public string GetTag()
    {
        return tag;
    }
#pragma warning restore
#pragma warning disable
    /// <summary>
    /// Picks one of two fixed names by type: FileSource nodes get the first, all other nodes the
    /// second.
    /// </summary>
    public string DescribeSource(RenderNodeBase node)
    {
        return (node is FileSource)
            ? StringTable.Get(-1703006556)
            : StringTable.Get(-1703360513);
    }
#pragma warning restore
#pragma warning disable
    public bool IsEnabled()
    {
        return true;
    }
#pragma warning restore
#pragma warning disable
    public bool IsReady()
    {
        return true;
    }
#pragma warning restore
    /// <summary>
    /// Resolves the view first (cached or built), then wraps it lazily together with this registry
    /// and the given packages.
    /// </summary>
    public ResourceBundle CreateBundle(string name, IList<string> keys, BundleContext context, PackageRegistry packages)
    {
        return new LazyBundle(name, ResolveModule(keys, context, packages), this, packages);
    }
    public ResourceBundle CreateBundle(string name, IList<string> keys, BundleContext context)
    {
        return CreateBundle(name, keys, context, null);
    }
    /// <summary>
    /// Passes null for both context and packages.
    /// </summary>
    public ResourceBundle CreateBundle(string name, IList<string> keys)
    {
        return CreateBundle(name, keys, null);
    }
    /// <summary>
    /// The cache key holds only the keys and the context; the tag is added later, inside
    /// BuildModule.
    /// </summary>
    public SortedView ResolveModule(IList<string> keys, BundleContext context)
    {
        CompositeKey key = new CompositeKey(keys, context);
        SortedView view = cache.Get(key);
        if (view == null)
        {
            // On a miss the view is built from every item in the store and cached, so the next
            // call with equal keys and context reuses it.
            view = BuildModule(registry.GetItems(), keys, context);
            cache.Put(key, view);
        }
        return view;
    }
    /// <summary>
    /// Like the overload above, but both the lookup and the store are scoped to packages, and so
    /// are the items used to build.
    /// </summary>
    public SortedView ResolveModule(IList<string> keys, BundleContext context, PackageRegistry packages)
    {
        CompositeKey key = new CompositeKey(keys, context);
        SortedView view = cache.Get(key, packages);
        if (view == null)
        {
            view = BuildModule(registry.GetItemsWith(packages), keys, context);
            cache.Put(key, view, packages);
        }
        return view;
    }
    protected internal SortedView BuildModule(ICollection<ModuleId> items, IList<string> keys, BundleContext context)
    {
        // Copies the list so the caller's keys stay unchanged; for example, keys ["a"] with tag
        // "t" give the view ["a", "t"].
        IList<string> allKeys = new List<string>(keys);
        allKeys.Add(tag);
        return new SortedView(items, allKeys, context);
    }
    /// <summary>
    /// Forwards to the overload that takes a package registry, passing null.
    /// </summary>
    public FontCache GetHandle(ModuleId id)
    {
        return GetHandle(id, (PackageRegistry)null);
    }
    public void ClearEntries()
    {
        entries.Clear();
    }
}

/// <summary>
/// Static XML helpers; none of the methods touch instance state.
/// </summary>
internal sealed class XmlNameHelper : TextFormatterBase
{
    /// <summary>
    /// Indexed by char code 0–255; true where that char may start an XML name.
    /// </summary>
    private static readonly bool[] nameStartChars;
    private static readonly bool[] nameChars;
    static XmlNameHelper()
    {
        // Both tables cover only codes up to 0xFF; IsNameStartChar and IsNameChar test wider
        // ranges directly.
        nameChars = new bool[0x100];
        nameStartChars = new bool[0x100];
        for (int i = 0; i < nameChars.Length; ++i)
        {
            char c = (char)i;
            // Colon, ASCII letters, underscore and the Latin-1 letter ranges; 0xD7 and 0xF7 fall
            // in the gaps and are excluded.
            nameStartChars[c] = c == ':' || 'A' <= c && c <= 'Z' || c == '_' || 'a' <= c && c <= 'z' || 0xc0 <= c && c <= 0xd6 || 0xd8 <= c && c <= 0xf6 || 0xf8 <= c && c <= 0xff;
            // Derived from nameStartChars, so that entry must be set first; this adds hyphen,
            // period, digits and 0xB7.
            nameChars[c] = nameStartChars[c] || c == '-' || c == '.' || '0' <= c && c <= '9' || c == 0xb7;
        }
    }
    /// <summary>
    /// One fixed input is returned as is; for any other, spaces are dropped and each '-' or '_'
    /// becomes '-'.
    /// </summary>
    public static string ToKebabCase(string text)
    {
        if (StringTable.Get(-1702938196).Equals(text)) return text;
        int dashCount = 1;
        StringBuilder builder = new StringBuilder();
        char current;
        for (int i = 0; i < text.Length; i++)
        {
            current = text[i];
            if (current == ' ') continue;
            if (current == '-' || current == '_')
            {
                builder.Append('-'); dashCount++;
                continue;
            }
            // dashCount starts at 1, so letters before any separator are lowercased, letters after
            // exactly one separator are uppercased, and letters after more are lowercased again:
            // "ab_cd" gives "ab-CD".
            builder.Append(dashCount == 2 ? char.ToUpper(text[i]) : char.ToLower(text[i]));
        }
        return builder.ToString();
    }
    /// <summary>
    /// Splits a key=value text into a two-element array of key and value.
    /// </summary>
    internal static string[] SplitKeyValue(string text)
    {
        int equalsIndex = text.IndexOf('=');
        StringBuilder builder;
        string key;
        char quote;
        int end;
        int pos = 1;
        // Reading starts at index 1, or at 2 when index 1 holds '?', and the key ends at the '='.
        if (text[pos] == '?') pos++;
        key = Extensions.Slice(text, pos, equalsIndex);
        pos = equalsIndex + 1;
        // The char right after '=' is taken as the quote char, and the value starts after it.
        quote = text[pos];
        pos++;
        // Copying stops two chars before the end of the text.
        end = text.Length - 2;
        builder = new StringBuilder(end - equalsIndex);
        while (pos < end)
        {
            builder.Append(text[pos]);
            pos++;
            // After each copied char, a following quote char is skipped, so a doubled quote inside
            // the value yields one.
            if (text[pos] == quote) pos++;
        }
        return new string[] { key, builder.ToString() };
    }
    /// <summary>
    /// Returns false for any element not in the list. Some elements list the attributes that count,
    /// some accept all but a few, and some accept every attribute.
    /// </summary>
    internal static bool IsBooleanAttribute(string element, string attribute)
    {
        bool result = false;
        if (StringTable.Get(-1702935917).Equals(element))
        {
            if (StringTable.Get(-1702896297).Equals(attribute) || StringTable.Get(-1702896281).Equals(attribute)) result = true;
        }
        else if (StringTable.Get(-1702938255).Equals(element))
        {
            if (StringTable.Get(-1702896267).Equals(attribute) || StringTable.Get(-1702896357).Equals(attribute) || StringTable.Get(-1702896339).Equals(attribute) || StringTable.Get(-1702896324).Equals(attribute) || StringTable.Get(-1702896445).Equals(attribute) || StringTable.Get(-1702896428).Equals(attribute)) result = true;
        }
        else if (StringTable.Get(-1702938290).Equals(element))
        {
            if (StringTable.Get(-1702896385).Equals(attribute) || StringTable.Get(-1702896499).Equals(attribute) || StringTable.Get(-1702896493).Equals(attribute) || StringTable.Get(-1702896479).Equals(attribute) || StringTable.Get(-1702896460).Equals(attribute)) result = true;
        }
        else if (StringTable.Get(-1702896551).Equals(element))
        {
            result = true;
            if (StringTable.Get(-1702896515).Equals(attribute) || (StringTable.Get(-1702896615).Equals(attribute) || StringTable.Get(-1702896593).Equals(attribute))) result = false;
        }
        else if (StringTable.Get(-1702896590).Equals(element))
        {
            result = true;
            if (StringTable.Get(-1702902826).Equals(attribute)) result = false;
        }
        else if (StringTable.Get(-1702902785).Equals(element))
        {
            result = true;
        }
        else if (StringTable.Get(-1702902889).Equals(element))
        {
            if (StringTable.Get(-1702902962).Equals(attribute)) result = true;
        }
        else if (StringTable.Get(-1702902933).Equals(element))
        {
            if (StringTable.Get(-1702903016).Equals(attribute) || StringTable.Get(-1702902994).Equals(attribute) || StringTable.Get(-1702902992).Equals(attribute)) result = true;
        }
        else if (StringTable.Get(-1702903080).Equals(element))
        {
            result = true;
        }
        else if (StringTable.Get(-1702903050).Equals(element))
        {
            result = true;
        }
        else if (StringTable.Get(-1702903128).Equals(element))
        {
            result = true;
        }
        else if (StringTable.Get(-1702903229).Equals(element))
        {
            result = true;
        }
        else if (StringTable.Get(-1702903173).Equals(element))
        {
            result = true;
        }
        else if (StringTable.Get(-1702903266).Equals(element))
        {
            result = true;
        }
        else if (StringTable.Get(-1702903243).Equals(element))
        {
            result = true;
        }
        return result;
    }
    /// <summary>
    /// Null gives false. Checks only the positions of the dashes (8, 13, 18, 23), that there are
    /// exactly four, and that the length is 36.
    /// </summary>
    internal static bool IsGuid(string text)
    {
        bool valid = true;
        int dashes = 0;
        int index = 0;
        if (text == null) return false;
        for (index = 0; index < text.Length; index++)
        {
            if (text[index] == '-')
            {
                dashes++;
                valid = valid && (8 == index || 13 == index || 18 == index || 23 == index);
            }
        }
        // index equals text.Length when the loop ends, so 36 == index is the length check.
        return valid && 4 == dashes && 36 == index;
    }
    /// <summary>
    /// An empty name passes, because the first-char check needs Length &gt; 0 and the loop then
    /// does nothing.
    /// </summary>
    public static bool IsXmlName(string name)
    {
        if (name.Length > 0 && !IsNameStartChar(name[0])) return false;
        for (int i = 1; i < name.Length; ++i)
        {
            if (!IsNameChar(name[i])) return false;
        }
        return true;
    }
    /// <summary>
    /// Same rules as IsXmlName, but a colon is rejected anywhere, and an empty name again passes.
    /// </summary>
    public static bool IsNcName(string name)
    {
        if (name.Length > 0)
        {
            if (!IsNameStartChar(name[0]) || name[0] == ':') return false;
        }
        for (int i = 1; i < name.Length; ++i)
        {
            if (!IsNameChar(name[i]) || name[i] == ':') return false;
        }
        return true;
    }
    /// <summary>
    /// True for C0 control chars and 0x7F, except tab, line feed and carriage return.
    /// </summary>
    internal static bool IsIllegalXmlChar(char c)
    {
        return (c <= 0x1F || c == 0x7F)
      && c != '\t'
      && c != '\n'
      && c != '\r';
    }
    /// <summary>
    /// The first pass only looks for a char that needs escaping; if none is found, the same string
    /// is returned without allocating.
    /// </summary>
    public static string EscapeXml(string text, bool escapeQuotes, bool escapeWhitespace)
    {
        bool needsEscape = false;
        char current;
        int index;
        for (index = 0; index < text.Length; index++)
        {
            current = text[index];
            if (current == '<' || current == '>' || current == '&' || (escapeWhitespace && (current == '\t' || current == '\n' || current == '\r')) || (escapeQuotes && current == '"'))
            {
                needsEscape = true;
                break;
            }
        }
        if (!needsEscape) return text;
        // Capacity is one third over the input length, on the guess that only a few chars grow.
        StringBuilder builder = new StringBuilder((text.Length * 4) / 3);
        for (int i = 0; i < text.Length; i++)
        {
            char ch = text[i];
            switch (ch)
            {
                case '<':
                    builder.Append(StringTable.Get(-1702941474));
                    break;
                case '>':
                    builder.Append(StringTable.Get(-1702941461));
                    break;
                case '&':
                    builder.Append(StringTable.Get(-1702941472));
                    break;
                case '"':
                    // The double quote is replaced in both modes, with a different fixed string
                    // depending on escapeQuotes.
                    builder.Append(escapeQuotes ? StringTable.Get(-1702941444) : StringTable.Get(-1703392167));
                    break;
                default:
                    if (escapeWhitespace && (ch == '\t' || ch == '\n' || ch == '\r'))
                    {
                        // Tab, LF and CR become a fixed prefix, the char's code in hex with
                        // uppercased digits, and ';'.
                        builder.Append(StringTable.Get(-1702903321)).Append(DataHelper.Int32ToHexString((int)ch).ToUpperInvariant()).Append(';');
                    }
                    else builder.Append(ch);
                    break;
            }
        }
        return builder.ToString();
    }
    /// <summary>
    /// Replaces each char IsIllegalXmlChar flags with a space, so the length and the positions of
    /// the other chars stay the same.
    /// </summary>
    internal static string StripInvalidChars(string text)
    {
        StringBuilder builder = new StringBuilder(text);
        for (int i = 0; i < builder.Length; i++)
        {
            if (IsIllegalXmlChar(builder[i])) builder[i] = ' ';
        }
        return builder.ToString();
    }
    private static bool IsNameStartChar(char c)
    {
        // Up to 0xFF the table answers; above that, XML name-start ranges are tested directly.
        // Surrogate code units (0xD800–0xDFFF) fall in no range and return false.
        return c <= 0xff && nameStartChars[c] || 0xff < c && c <= 0x2ff || 0x370 <= c && c <= 0x37d || 0x37f <= c && c <= 0x1fff || 0x200c <= c && c <= 0x200d || 0x2070 <= c && c <= 0x218f || 0x2c00 <= c && c <= 0x2fef || 0x3001 <= c && c <= 0xd7ff || 0xf900 <= c && c <= 0xfdcf || 0xfdf0 <= c && c <= 0xfffd;
    }
    private static bool IsNameChar(char c)
    {
        // Adds the combining marks 0x300–0x36F and 0x203F–0x2040 to every start char.
        return c <= 0xff && nameChars[c] || IsNameStartChar(c) || 0x300 <= c && c <= 0x36f || 0x203f <= c && c <= 0x2040;
    }
}
