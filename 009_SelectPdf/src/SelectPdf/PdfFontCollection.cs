/*
 * Presents the fonts of a PDF document as an indexable, enumerable collection that can add, find,
 * insert and remove fonts. It keeps no list of its own: every member asks document.aubs.uta()
 * afresh and passes or receives FontHandle objects. Each returned handle is wrapped in a new
 * PdfFont. Contains, IndexOf, Remove and Insert pass the font's wrapped handle, not the PdfFont
 * object itself.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Drawing;

namespace SelectPdf;

public class PdfFontCollection : IEnumerable
{
    /// <summary>
    /// Takes its underlying enumerator once, at construction, so each GetEnumerator call starts a
    /// fresh pass.
    /// </summary>
    private sealed class FontEnumerator : IEnumerator
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PdfFontCollection collection;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private IEnumerator enumerator;

        public object Current
        {
            get
            {
                try
                {
                    // Each read of Current makes a new PdfFont, so repeated reads return distinct
                    // wrappers over the same handle. An element that is not a FontHandle fails the
                    // cast and is reported as PdfDocumentException.
                    return PdfFont.Wrap((FontHandle)enumerator.Current);
                }
                catch
                {
                    // Like the other catches in this enumerator, this discards the original
                    // exception, so only the catalog message reaches the caller.
                    throw new PdfDocumentException(MessageCatalog.Decode(-75908043));
                }
            }
        }

        public FontEnumerator(PdfFontCollection collection)
        {
            this.collection = collection;
            try
            {
                enumerator = collection.document.aubs.uta().__nac976b4fa995667ffbbbc069();
            }
            catch
            {
                throw new PdfDocumentException(MessageCatalog.Decode(-75907925));
            }
        }

        public bool MoveNext()
        {
            try
            {
                return enumerator.MoveNext();
            }
            catch
            {
                throw new PdfDocumentException(MessageCatalog.Decode(-75908008));
            }
        }

        public void Reset()
        {
            try
            {
                enumerator.Reset();
            }
            catch
            {
                throw new PdfDocumentException(MessageCatalog.Decode(-75908090));
            }
        }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfDocument document;

    public PdfFont this[int index]
    {
        get
        {
            FontHandle fontHandle = null;
            try
            {
                fontHandle = document.aubs.uta().__nac976b4fa995667ffbbbc069(index);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(MessageCatalog.Decode(-75907704), ex.Message));
            }
            // A missing font yields null here. The Add methods differ: they wrap whatever handle
            // they get back.
            if (fontHandle == null)
            {
                return null;
            }
            return PdfFont.Wrap(fontHandle);
        }
    }

    public PdfFontCollection(PdfDocument document)
    {
        this.document = document;
    }

    public IEnumerator GetEnumerator()
    {
        return new FontEnumerator(this);
    }

    /// <summary>
    /// Embeds the font by default.
    /// </summary>
    public PdfFont Add(Font font)
    {
        return Add(font, embedFont: true);
    }

    public PdfFont Add(Font font, bool embedFont)
    {
        FontHandle font2 = null;
        try
        {
            font2 = document.aubs.uta().__nac976b4fa995667ffbbbc069(font, embedFont);
        }
        catch (Exception ex)
        {
            throw new PdfDocumentException(string.Format(MessageCatalog.Decode(-75907650), ex.Message));
        }
        return PdfFont.Wrap(font2);
    }

    public PdfFont Add(string fontFilename)
    {
        FontHandle font = null;
        try
        {
            font = document.aubs.uta().__nac976b4fa995667ffbbbc069(fontFilename);
        }
        catch (Exception ex)
        {
            throw new PdfDocumentException(string.Format(MessageCatalog.Decode(-75907650), ex.Message));
        }
        return PdfFont.Wrap(font);
    }

    public PdfFont Add(PdfStandardFont stdFont)
    {
        FontHandle font = null;
        try
        {
            font = document.aubs.uta().__nc101fb6cf4231352fd50761b(PdfAlignmentConverter.ToLocalStandardFont(stdFont));
        }
        catch (Exception ex)
        {
            throw new PdfDocumentException(string.Format(MessageCatalog.Decode(-75907650), ex.Message));
        }
        return PdfFont.Wrap(font);
    }

    public PdfFont Add(PdfStandardCJKFont stdCJKFont)
    {
        FontHandle font = null;
        try
        {
            font = document.aubs.uta().__nac976b4fa995667ffbbbc069(PdfAlignmentConverter.ToLocalStandardCjkFont(stdCJKFont));
        }
        catch (Exception ex)
        {
            throw new PdfDocumentException(string.Format(MessageCatalog.Decode(-75907650), ex.Message));
        }
        return PdfFont.Wrap(font);
    }

    /// <summary>
    /// The result wraps the handle returned by the call. It is always a new PdfFont object, never
    /// the argument.
    /// </summary>
    public PdfFont Add(PdfFont font)
    {
        FontHandle font2 = null;
        try
        {
            font2 = document.aubs.uta().__nac976b4fa995667ffbbbc069(font.fontHandle);
        }
        catch (Exception ex)
        {
            throw new PdfDocumentException(string.Format(MessageCatalog.Decode(-75907650), ex.Message));
        }
        return PdfFont.Wrap(font2);
    }

    /// <summary>
    /// Adds fonts in array order and discards the returned wrappers. A failure stops the loop with
    /// the earlier fonts already added. A null array throws outside any try, so it is not
    /// rewrapped.
    /// </summary>
    public void Add(PdfFont[] fonts)
    {
        for (int i = 0; i < fonts.Length; i++)
        {
            Add(fonts[i]);
        }
    }

    /// <summary>
    /// A null font fails reading fontHandle inside the try and is rewrapped as
    /// PdfDocumentException, as in IndexOf, Remove and Insert.
    /// </summary>
    public bool Contains(PdfFont font)
    {
        try
        {
            return document.aubs.uta().__nc101fb6cf4231352fd50761b(font.fontHandle);
        }
        catch (Exception ex)
        {
            throw new PdfDocumentException(string.Format(MessageCatalog.Decode(-75907748), ex.Message));
        }
    }

    public int IndexOf(PdfFont font)
    {
        try
        {
            return document.aubs.uta().__nfd136d82ff3d8934056d2da6(font.fontHandle);
        }
        catch (Exception ex)
        {
            throw new PdfDocumentException(string.Format(MessageCatalog.Decode(-75907826), ex.Message));
        }
    }

    public void Remove(PdfFont font)
    {
        try
        {
            document.aubs.uta().__n9c7807ddd806d36c6c019be5(font.fontHandle);
        }
        catch (Exception ex)
        {
            throw new PdfDocumentException(string.Format(MessageCatalog.Decode(-75907785), ex.Message));
        }
    }

    /// <summary>
    /// The index goes straight to the collection call with no check here; any error that call
    /// raises comes back rewrapped.
    /// </summary>
    public void Insert(int index, PdfFont font)
    {
        try
        {
            document.aubs.uta().__nac976b4fa995667ffbbbc069(index, font.fontHandle);
        }
        catch (Exception ex)
        {
            throw new PdfDocumentException(string.Format(MessageCatalog.Decode(-75908380), ex.Message));
        }
    }
}
