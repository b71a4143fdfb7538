/*
 * Wraps a native page object as the public page type and hands element drawing to each element's
 * own Render call. Wrap is the only place a page is built: it ties the wrapper to its owning
 * document and native page and takes the page's graphics context into auay, which Add later uses.
 * Orientation, rotation, header, footer and their visibility flags read and write the native page
 * directly, so changes take effect at once and all wrappers of one native page agree. On tagged
 * documents, Add chooses how each element is tagged before or after it is rendered.
 */
using System;
using System.Drawing;
using System.Diagnostics;
namespace SelectPdf
{
    public class PdfPage : PdfCanvas
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        internal PdfPage2 NativePage;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PdfDocument document;
        internal static PdfPage Wrap(PdfDocument ownerDocument, PdfPage2 nativePage)
        {
            PdfPage page = new PdfPage();
            page.document = ownerDocument;
            page.NativePage = nativePage;
            // auay must be set before Add is called, because tagged rendering calls Restore, Save
            // and GetStringLength on it.
            page.auay = nativePage.__n4cec917d49e61c81cde69de9();
            return page;
        }
        public PdfPageOrientation Orientation
        {
            get
            {
                return PdfEnumConverter.ToPdfPageOrientation(NativePage.__nf1761fc445b34cc5825f8436());
            }
            set
            {
                NativePage.__n38d5ac3aa0e3fd2c43df7049(PdfEnumConverter.ToLocalPageOrientation(value));
            }
        }
        public PdfPageRotation Rotation
        {
            get
            {
                return PdfEnumConverter.ToPdfPageRotation(NativePage.__nbf35948843e8e060b5389251());
            }
            set
            {
                NativePage.__n38d5ac3aa0e3fd2c43df7049(PdfEnumConverter.ToLocalPageRotation(value));
            }
        }
        public PdfTemplate CustomHeader
        {
            get
            {
                // Returns null when the native page has no header, rather than wrapping null.
                if (NativePage.__n9feaa780fe172e60b319071d() == null)
                    return null;
                return PdfTemplate.Wrap(NativePage.__n9feaa780fe172e60b319071d());
            }
            set
            {
                try
                {
                    // A null value fails on value.ausg, and that error is re-thrown as a
                    // PdfDocumentException, like any native failure.
                    NativePage.__n38d5ac3aa0e3fd2c43df7049(value.ausg);
                }
                catch (Exception ex)
                {
                    throw new PdfDocumentException(string.Format(StringResolver.Decode(-75910761), ex.Message));
                }
            }
        }
        public PdfTemplate CustomFooter
        {
            get
            {
                if (NativePage.__ne33fd56da0913ad7bd8f638e() == null)
                    return null;
                return PdfTemplate.Wrap(NativePage.__ne33fd56da0913ad7bd8f638e());
            }
            set
            {
                try
                {
                    NativePage.__n5d7037b5d69b5959d105b91d(value.ausg);
                }
                catch (Exception ex)
                {
                    throw new PdfDocumentException(string.Format(StringResolver.Decode(-75910832), ex.Message));
                }
            }
        }
        public bool DisplayHeader
        {
            get
            {
                // The native flag has the opposite meaning, so both the getter and the setter
                // negate it: setting true stores false.
                return !NativePage.__n67bdbf0b6a56b76340f6817a();
            }
            set
            {
                NativePage.__n38d5ac3aa0e3fd2c43df7049(!value);
            }
        }
        public bool DisplayFooter
        {
            get
            {
                return !NativePage.__ne20f9e97034d0d64543e6383();
            }
            set
            {
                NativePage.__n5d7037b5d69b5959d105b91d(!value);
            }
        }
        public PdfMargins Margins
        {
            get
            {
                // Each read builds a new PdfMargins over the native margins.
                return new PdfMargins(NativePage.__ncbac5d69b142d65287a30528());
            }
        }
        public PdfCustomPageSize PageSize
        {
            get
            {
                // Each read copies the native size into a new PdfCustomPageSize.
                SizeF a = NativePage.__nd39bd7683cd565e477c20a93();
                return new PdfCustomPageSize(a.Width, a.Height);
            }
        }
        public override PdfRenderingResult Add(PdfPageElement element)
        {
            // HTML elements take the document's log file name before rendering, and only when the
            // page belongs to a document.
            if (element is PdfHtmlElement && document != null)
                (element as PdfHtmlElement).LogFileName = document.LFN;
            if (document != null && document.Tagged)
            {
                // The order of checks sets precedence: artifact, then flattened, then an explicit
                // tag type, then the required-tag check.
                if (element.Artifact)
                {
                    // Artifacts are rendered between auay.Restore and the following auay call, and
                    // they are never registered with the document.
                    auay.Restore();
                    PdfRenderingResult result1 = element.Render(this);
                    auay.__nebf2cbec4dafd4cb0e7cbc04();
                    return result1;
                }
                if (element.IsFlattened())
                    return element.Render(this);
                if (element.TagType.HasValue)
                {
                    string str = PdfEnumConverter.ToTagName(element.TagType.Value);
                    // The id is taken before rendering; after rendering, auay.Save runs and the
                    // tag is registered with that id, tag name, alternate text and actual text.
                    int mcid = auay.GetStringLength(str);
                    PdfRenderingResult result2 = element.Render(this);
                    auay.Save();
                    document.aubs.ush(NativePage, mcid, str, element.AlternateText, element.ActualText);
                    return result2;
                }
                // On a tagged document, an element with no tag type that still needs a tag is
                // rejected, and the message names its type.
                if (element.IsTagRequired())
                    throw new PdfDocumentException(StringResolver.Decode(-75910883) + element.GetType().Name + StringResolver.Decode(-75910879));
            }
            return element.Render(this);
        }
        public PdfDocument Document
        {
            get
            {
                return document;
            }
        }
        public int PageIndex
        {
            get
            {
                // The lookup is by native page, so a fresh wrapper still finds its index.
                return Document.Pages.IndexOf(this);
            }
        }
    }
}
