/*
 * Wraps a native text style so callers can read font properties, change a few of them, and measure
 * characters and strings. It can also produce a System.Drawing font and copy the font into another
 * document. FromNative stores the native style without checks, and every member then delegates to
 * it. The measurement, conversion and copy methods turn any exception into a document exception
 * that carries the original message.
 */
namespace SelectPdf
{
    using System;
    using System.Diagnostics;
    using System.Drawing;

    public class PdfFont
    {
        /// <summary>
        /// Holds the reference passed to FromNative; wrappers built from the same native style
        /// share it.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        internal ITextStyle nativeFont;

        /// <summary>
        /// No null check is made, so a null style surfaces only when a member is first used.
        /// </summary>
        internal static PdfFont FromNative(ITextStyle b)
        {
            return new PdfFont { nativeFont = b };
        }

        public string FontFamily
        {
            get
            {
                return this.nativeFont.GetFamilyName();
            }
        }

        public float Height
        {
            get
            {
                return this.nativeFont.GetLineHeight();
            }
        }

        public float Size
        {
            get
            {
                return this.nativeFont.GetFont().Size;
            }
            set
            {
                this.nativeFont.SetFontSize(value);
            }
        }

        /// <summary>
        /// EnumMapper maps the engine's layout value to the library's standard font enum.
        /// </summary>
        public PdfStandardFont FontBaseFamily
        {
            get
            {
                return EnumMapper.ToLibraryStandardFont(this.nativeFont.GetLayout());
            }
        }

        public bool IsUnderline
        {
            get
            {
                return this.nativeFont.IsUnderline();
            }
            set
            {
                this.nativeFont.SetUnderline(value);
            }
        }

        public bool IsStrikeout
        {
            get
            {
                return this.nativeFont.IsStrikethrough();
            }
            set
            {
                this.nativeFont.SetStrikethrough(value);
            }
        }

        public float GetCharWidth(char c)
        {
            try
            {
                return this.nativeFont.MeasureChar(c);
            }
            catch (Exception exception)
            {
                // The original exception's message is passed as the format argument, so the
                // engine's reason survives while the exception type changes.
                throw new PdfDocumentException(string.Format(ResourceStrings.msu(-1997783840), exception.Message));
            }
        }

        public float GetTextWidth(string text)
        {
            try
            {
                return this.nativeFont.MeasureText(text);
            }
            catch (Exception exception)
            {
                throw new PdfDocumentException(string.Format(ResourceStrings.msu(-1997783848), exception.Message));
            }
        }

        /// <summary>
        /// Returns width and height together as a SizeF, whereas GetTextWidth returns only a width.
        /// </summary>
        public SizeF GetTextSize(string text)
        {
            try
            {
                return this.nativeFont.MeasureSize(text);
            }
            catch (Exception exception)
            {
                throw new PdfDocumentException(string.Format(ResourceStrings.msu(-1997783885), exception.Message));
            }
        }

        public Font GetSystemFont()
        {
            try
            {
                return this.nativeFont.GetFont();
            }
            catch (Exception exception)
            {
                throw new PdfDocumentException(string.Format(ResourceStrings.msu(-1997783702), exception.Message));
            }
        }

        public PdfFont Clone(PdfDocument document)
        {
            try
            {
                // The copy is built with the target document's engine and wrapped anew. A null
                // document throws inside the try and so surfaces as a document exception.
                return FromNative(this.nativeFont.WithStyle(document.Engine));
            }
            catch (Exception exception)
            {
                throw new PdfDocumentException(string.Format(ResourceStrings.msu(-1997783738), exception.Message));
            }
        }
    }
}
