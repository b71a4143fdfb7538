/*
 * Exposes one font of a PDF document: its family, size, height and style flags, plus text
 * measurement, conversion to a System.Drawing.Font and copying into another document. Every member
 * reads or writes through the single fontHandle, so a PdfFont holds no font data of its own.
 * Setting Size, IsUnderline or IsStrikeout acts on the handle it wraps.
 */
using System;
using System.Diagnostics;
using System.Drawing;

namespace SelectPdf;

public class PdfFont
{
    /// <summary>
    /// Set by Wrap, which is how the font collection and Clone produce instances.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal FontHandle fontHandle;

    public string FontFamily
    {
        get
        {
            return fontHandle.__nc3efb11bf045fd2c79792bf3();
        }
    }

    public float Height
    {
        get
        {
            return fontHandle.__nee4557e532b7ff68462d7921();
        }
    }

    public float Size
    {
        get
        {
            return fontHandle.__nc66bbf7dcb8ded3cb5462d62();
        }
        set
        {
            fontHandle.__nc3efb11bf045fd2c79792bf3(value);
        }
    }

    public PdfStandardFont FontBaseFamily
    {
        get
        {
            // The handle's base font is mapped to the public PdfStandardFont enum through
            // PdfAlignmentConverter.
            return PdfAlignmentConverter.ToPdfStandardFont(fontHandle.__n0df90364ef271f847274f236());
        }
    }

    public bool IsUnderline
    {
        get
        {
            return fontHandle.__n67718a5b663096e1a600f346();
        }
        set
        {
            fontHandle.__nc66bbf7dcb8ded3cb5462d62(value);
        }
    }

    public bool IsStrikeout
    {
        get
        {
            return fontHandle.__n7a408c327cbe35138120e5b3();
        }
        set
        {
            fontHandle.__n658f65257d7a9457860b5975(value);
        }
    }

    internal static PdfFont Wrap(FontHandle fontHandle)
    {
        return new PdfFont
        {
            fontHandle = fontHandle
        };
    }

    public float GetCharWidth(char c)
    {
        // Like the other measuring methods, any failure is rethrown as PdfDocumentException with a
        // catalog message that embeds the original message. The original exception object itself
        // is not passed on.
        try
        {
            return fontHandle.__nc3efb11bf045fd2c79792bf3(c);
        }
        catch (Exception ex)
        {
            throw new PdfDocumentException(string.Format(MessageCatalog.Decode(-75907218), ex.Message));
        }
    }

    public float GetTextWidth(string text)
    {
        try
        {
            return fontHandle.__nc3efb11bf045fd2c79792bf3(text);
        }
        catch (Exception ex)
        {
            throw new PdfDocumentException(string.Format(MessageCatalog.Decode(-75907322), ex.Message));
        }
    }

    public SizeF GetTextSize(string text)
    {
        try
        {
            return fontHandle.__nee4557e532b7ff68462d7921(text);
        }
        catch (Exception ex)
        {
            throw new PdfDocumentException(string.Format(MessageCatalog.Decode(-75907267), ex.Message));
        }
    }

    public Font GetSystemFont()
    {
        try
        {
            return fontHandle.__n25aaf22575e1fedbb82e114f();
        }
        catch (Exception ex)
        {
            throw new PdfDocumentException(string.Format(MessageCatalog.Decode(-75907884), ex.Message));
        }
    }

    /// <summary>
    /// Hands the target document's aubs object to the handle and wraps the result in a new PdfFont.
    /// A null document fails inside the try and is rewrapped like any other error.
    /// </summary>
    public PdfFont Clone(PdfDocument document)
    {
        try
        {
            return Wrap(fontHandle.__nc3efb11bf045fd2c79792bf3(document.aubs));
        }
        catch (Exception ex)
        {
            throw new PdfDocumentException(string.Format(MessageCatalog.Decode(-75907968), ex.Message));
        }
    }
}
