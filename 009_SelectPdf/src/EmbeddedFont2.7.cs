/*
 * Reads facts from a PDF font dictionary and turns a character into a glyph outline.
 * HasStandardEncoding and FindFontDescriptor walk the dictionary's entries, follow ValueReference
 * indirections and take the first element of an array entry, then return a flag or a NumericValue.
 * GetGlyphPath tries the glyph encoding's character-map subtables in a fixed order and stores the
 * path it returns in ariy. BuildCharNameTable, InitCharNames and CreateEncodingNames fill the
 * shared fields arix, arie and arid. IsBitSet tests one bit of the value that GetFontInfo returns.
 */
using System.Collections.Generic;
using System.Text;

internal sealed partial class EmbeddedFont2
{
    /// <summary>
    /// Holds 129 encoded keys, each passed to StringResolver.Decode. InitCharNames assigns them, in
    /// order, to character codes 127 through 255.
    /// </summary>
    private static readonly int[] CharNameKeys =
    {
        -75665965, -75529587, -75605623, -75605631, -75605607, -75605615, -75605591, -75529595,
        -75518471, -75518545, -75518529, -75529483, -75528415, -75528407, -75529020, -75529039,
        -75529151, -75518553, -75529143, -75528756, -75528748, -75528764, -75528740, -75499306,
        -75528813, -75499269, -75528789, -75528797, -75528860, -75518585, -75605599, -75605575,
        -75529475, -75528971, -75529061, -75529004, -75518569, -75529499, -75528394, -75528836,
        -75529191, -75529505, -75528987, -75605583, -75605682, -75529069, -75605690, -75605665,
        -75605673, -75605649, -75528955, -75605660, -75605635, -75605750, -75605758, -75605734,
        -75605741, -75605720, -75605727, -75605698, -75528868, -75528876, -75605705, -75606324,
        -75528852, -75528931, -75529101, -75528724, -75606332, -75529205, -75606307, -75606294,
        -75529199, -75529175, -75606301, -75665965, -75606280, -75606288, -75606392, -75606400,
        -75606375, -75529118, -75518479, -75528926, -75528901, -75528912, -75529527, -75529045,
        -75606378, -75606353, -75606361, -75529216, -75606340, -75529183, -75529154, -75606347,
        -75606462, -75529086, -75528844, -75670775, -75528939, -75528948, -75606437, -75518561,
        -75606445, -75606421, -75606429, -75606405, -75606413, -75606517, -75606525, -75518537,
        -75606501, -75606509, -75606488, -75606496, -75606472, -75606480, -75529032, -75528980,
        -75606072, -75528707, -75528391, -75529053, -75529513, -75528996, -75529161, -75528773,
        -75529009
    };

    /// <summary>
    /// Replaces arid with a new empty dictionary and returns that same instance, so anything a
    /// caller adds to the result also shows up in arid.
    /// </summary>
    internal Dictionary<int, string> CreateEncodingNames()
    {
        arid = new Dictionary<int, string>();
        return arid;
    }
  
    /// <summary>
    /// Checks the first element of one array entry in the font dictionary. That element must be a
    /// dictionary, given either directly or through a reference. The method returns true when that
    /// dictionary's name entry equals either of two decoded names. It returns false when the key is
    /// missing or no branch matches.
    /// </summary>
    internal bool HasStandardEncoding()
    {
        ObjectArray2 pdfValue = null;
        ValueReference pdfReference = null;

        bool pResult = false;

        if (dictionary.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75518283))))
        {
            // The "as" cast gives null when the entry is not a reference. In that case the check
            // further down handles an array stored directly in the dictionary.
            pdfReference = dictionary.GetEntries()[new PdfName(StringResolver.Decode(-75518283))] as ValueReference;
            if (pdfReference != null)
            {
                pdfValue = pdfReference.GetValue() as ObjectArray2;

                if (pdfValue[0] as ValueReference != null)
                {
                    PdfName pdfName = ((pdfValue[0] as ValueReference).GetValue() as PropertyBag3).GetValue(StringResolver.Decode(-75527467)) as PdfName;

                    if (pdfName.GetName() == StringResolver.Decode(-75518352) || pdfName.GetName() == StringResolver.Decode(-75605522))
                    {
                        pResult = true;
                    }
                }
            }

            // This runs only when the entry is not a ValueReference. Its two inner branches accept
            // the first element either as a reference or as an inline PropertyBag3.
            if (pdfReference == null && dictionary.GetEntries()[new PdfName(StringResolver.Decode(-75518283))] is ObjectArray2)
            {
                ObjectArray2 pdfArray = dictionary.GetEntries()[new PdfName(StringResolver.Decode(-75518283))] as ObjectArray2;

                if (pdfArray[0] as ValueReference != null)
                {
                    PdfName pdfsign = ((pdfArray[0] as ValueReference).GetValue() as PropertyBag3).GetValue(StringResolver.Decode(-75527467)) as PdfName;

                    if (pdfsign.GetName() == StringResolver.Decode(-75518352) || pdfsign.GetName() == StringResolver.Decode(-75605522))
                    {
                        pResult = true;
                    }
                }
                else if (pdfArray[0] is PropertyBag3)
                {
                    PdfName pdfsign = (pdfArray[0] as PropertyBag3).GetValue(StringResolver.Decode(-75527467)) as PdfName;

                    if (pdfsign.GetName() == StringResolver.Decode(-75518352) || pdfsign.GetName() == StringResolver.Decode(-75605522))
                    {
                        pResult = true;
                    }
                }
            }
        }

        return pResult;
    }

    /// <summary>
    /// Scans every character of the original array, even after inputString has been reassigned. The
    /// last match decides the result. For example, a 160 followed later by a 61558 returns
    /// string.Empty. If neither code appears, the input is returned unchanged.
    /// </summary>
    private string CleanCharacters(string inputString)
    {
        foreach (int variableCharValue in inputString.ToCharArray())
        {
            if (variableCharValue == 160)
            {
                inputString = StringResolver.Decode(-75665965);
            }
            else if (variableCharValue == 61558)
            {
                inputString = string.Empty;
            }
        }

        return inputString;
    }
    
    /// <summary>
    /// The first branch is taken when the encoding exists and either HasFlagSix is true or the base
    /// font name equals either of two decoded names. Both branches need the encoding to exist.
    /// </summary>
    public System.Drawing.Drawing2D.GraphicsPath GetGlyphPath(char charVar)
    {
        Segment2 pOttf = null;
        Segment2 pTempEncoding = null;

        if (this.GetGlyphEncoding() != null && (HasFlagSix() || GetBaseFontName() != null && (GetBaseFontName() == StringResolver.Decode(-75517411) || GetBaseFontName() == StringResolver.Decode(-75517404))))
        {
            #region "Encoding table 3,1"
            // Character-map subtables are tried in the order (3,1), (1,0), (0,1), (0,3). The first
            // one FindTable returns produces the path, and that path is also cached in ariy.
            pTempEncoding = this.GetGlyphEncoding().GetCmap().FindTable(3, 1);
            if (pTempEncoding != null)
            {
                ariy = this.GetGlyphEncoding().GetPath(pTempEncoding, charVar, GetGlyphNames());
                return ariy;
            }
            #endregion

            #region "Encoding table 1,0"
            pTempEncoding = this.GetGlyphEncoding().GetCmap().FindTable(1, 0);
            if (pTempEncoding != null)
            {
                // For this pair and for (0,3), the third argument is a bool saying whether the
                // base font name equals one decoded name, rather than the glyph-name table.
                var pPath = this.GetGlyphEncoding().GetPath(pTempEncoding, charVar, 
                    GetBaseFontName() == StringResolver.Decode(-75517404));
                ariy = pPath;
                return pPath;
            }
            #endregion

            #region "Encoding table 0,1"
            pTempEncoding = this.GetGlyphEncoding().GetCmap().FindTable(0, 1);
            if (pTempEncoding != null)
            {
                ariy = this.GetGlyphEncoding().GetPath(pTempEncoding, charVar, GetGlyphNames());
                return ariy;
            }
            #endregion

            #region "Encoding table 0,3"
            pTempEncoding = this.GetGlyphEncoding().GetCmap().FindTable(0, 3);
            if (pTempEncoding != null)
            {
                ariy = this.GetGlyphEncoding().GetPath(pTempEncoding, charVar, 
                    GetBaseFontName() == StringResolver.Decode(-75517404));
                return ariy;
            }
            #endregion
        }
        else if (this.GetGlyphEncoding() != null && (HasFlagThree() || GetBaseFontName() == null))
        {
            pOttf = this.GetGlyphEncoding().GetCmap().FindTable(3, 0);
            if (pOttf != null)
            {
                ariy = this.GetGlyphEncoding().GetPath(pOttf, charVar);
                return ariy;
            }

            pOttf = this.GetGlyphEncoding().GetCmap().FindTable(1, 0);

            if (pOttf != null)
            {
                ariy = this.GetGlyphEncoding().GetMacPath(pOttf, charVar);
                return ariy;
            }
        }
        return null;
    }

    /// <summary>
    /// Tests one zero-based bit. For example, number 36 (binary 100100) with toCheck 2 builds
    /// bitmask 4, and 36 &amp; 4 = 4, so the result is true.
    /// </summary>
    public static bool IsBitSet(int number, byte toCheck)
    {
        int flags = number;
        int bitmask = 1 << toCheck;
        bool result = ((flags & bitmask) != 0);
        return result;
    }
    
    private bool IsBitSet(byte bitvalue)
    {
        // Converts a one-based bit position to a zero-based one, so 1 tests the lowest bit. A
        // value of 0 wraps to 255, and because int shifts use only the low five bits of the count,
        // that tests bit 31.
        bitvalue--;
        return IsBitSet(GetFontInfo().IntValue(), bitvalue);
    }
    
    /// <summary>
    /// Builds a 256-slot table indexed by the numeric string keys of GetStringMap. For example, key
    /// "65" with value "x" sets arix[65] to "x". Keys that parse to 256 or more are skipped. When
    /// the map is null or empty, arix is returned unchanged.
    /// </summary>
    private string[] BuildCharNameTable()
    {
        if (GetStringMap() != null && GetStringMap().Count > 0)
        {
            arix = new string[256];

            int num = 0;
            // Keys and Values of the same unchanged dictionary enumerate in matching order, so
            // index i pairs each key with its own value.
            List<string> pListOfContained = new List<string>(GetStringMap().Keys);
            List<string> pListOfValues = new List<string>(GetStringMap().Values);

            for (int i = 0; i < pListOfContained.Count; i++)
            {
                // TryParse sets num to 0 when parsing fails, so the slot written then depends on
                // that result.
                int.TryParse(pListOfContained[i], out num);
                if (num < 256)
                    arix[num] = pListOfValues[i];
            }
        }
        return arix;
    }

    /// <summary>
    /// Returns the same NumericValue entry of the font descriptor along one of two paths. If the
    /// base font name differs from a decoded name, the descriptor must be a reference held directly
    /// in this dictionary. Otherwise it is read from the dictionary that is the first element of an
    /// array entry. Null is returned whenever a step is missing or has an unexpected type.
    /// </summary>
    private NumericValue FindFontDescriptor()
    {
        if (GetBaseFontName() != StringResolver.Decode(-75528296))
        {
            if (dictionary.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75518369))))
            {
                ValueReference pFontDescriptorRefer = dictionary.GetEntries()[new PdfName(StringResolver.Decode(-75518369))] as ValueReference;

                if (pFontDescriptorRefer != null && pFontDescriptorRefer.GetValue() is PropertyBag3)
                {
                    PropertyBag3 pFontDescriptor = pFontDescriptorRefer.GetValue() as PropertyBag3;
                    if (pFontDescriptor != null && pFontDescriptor.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75605507))))
                    {
                        return pFontDescriptor.GetEntries()[new PdfName(StringResolver.Decode(-75605507))] as NumericValue;
                    }
                }
            }

            return null;
        }

        if (dictionary.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75518283))))
        {
            ObjectArray2 pArray = dictionary.GetEntries()[new PdfName(StringResolver.Decode(-75518283))] as ObjectArray2;
            if (pArray != null && pArray[0] is ValueReference)
            {
                ValueReference pFontDescriptorDescendentFonts = pArray[0] as ValueReference;
                if (pFontDescriptorDescendentFonts != null && pFontDescriptorDescendentFonts.GetValue() is PropertyBag3)
                {
                    PropertyBag3 pdfDictionary = pFontDescriptorDescendentFonts.GetValue() as PropertyBag3;

                    if (pdfDictionary != null && pdfDictionary.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75518369))))
                    {
                        PropertyBag3 pFontDescriptor = null;
                        // In this path the descriptor may be stored inline or through a reference,
                        // so both forms are accepted before the entry is read.
                        if (pdfDictionary.GetEntries()[new PdfName(StringResolver.Decode(-75518369))] is PropertyBag3)
                        {
                            pFontDescriptor = pdfDictionary.GetEntries()[new PdfName(StringResolver.Decode(-75518369))] as PropertyBag3;
                        }
                        else if (pdfDictionary.GetEntries()[new PdfName(StringResolver.Decode(-75518369))] is ValueReference)
                        {
                            pFontDescriptor = (pdfDictionary.GetEntries()[new PdfName(StringResolver.Decode(-75518369))] as ValueReference).GetValue() as PropertyBag3;
                        }

                        if (pFontDescriptor != null && pFontDescriptor.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75605507))))
                        {
                            return pFontDescriptor.GetEntries()[new PdfName(StringResolver.Decode(-75605507))] as NumericValue;
                        }
                    }
                }
            }
        }

        return null;
    }

    private void InitCharNames()
    {
        // Creates a new arie on every call, so calling this more than once never adds duplicate
        // keys. Codes run from 127 (i = 0) to 255 (i = 128).
        arie = new Dictionary<int, string>();

        for (int i = 0; i < CharNameKeys.Length; i++)
        {
            arie.Add(127 + i, StringResolver.Decode(CharNameKeys[i]));
        }
    }
}
