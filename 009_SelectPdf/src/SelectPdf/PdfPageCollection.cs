/*
 * Presents a document's native page list as a collection of PdfPage wrappers. Every member fetches
 * the list through document.aubs.usz() when it is called, so no pages are cached here. Reads wrap
 * each native page in a new PdfPage, and writes, searches and removals unwrap to NativePage, so
 * identity is the native page, not the wrapper. Native failures are re-thrown as
 * PdfDocumentException, and most of these carry the inner message. The nested enumerator wraps the
 * native enumerator the same way.
 */
using System;
using System.Collections;
using System.Diagnostics;
namespace SelectPdf
{
    public class PdfPageCollection : IEnumerable
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PdfDocument document;
        internal PdfPageCollection(PdfDocument ownerDoc)
        {
            this.document = ownerDoc;
        }
        public IEnumerator GetEnumerator()
        {
            return new PageEnumerator(this);
        }
        public PdfDocument Document
        {
            get
            {
                return document;
            }
        }
        /// <summary>
        /// Each get returns a new wrapper, so two reads of the same index give different PdfPage
        /// objects over one native page.
        /// </summary>
        public PdfPage this[int index]
        {
            get
            {
                PdfPage2 pageInternal;
                try
                {
                    // An index outside the list fails here and is re-thrown as
                    // PdfDocumentException.
                    pageInternal = document.aubs.usz()[index];
                }
                catch (Exception ex)
                {
                    throw new PdfDocumentException(string.Format(StringResolver.Decode(-75912059), ex.Message));
                }
                // A null native entry gives back null rather than a wrapper.
                if (pageInternal == null)
                    return null;
                return PdfPage.Wrap(document, pageInternal);
            }
            set
            {
                try
                {
                    // A null value fails on value.NativePage, and that error is wrapped like any
                    // other failure.
                    document.aubs.usz()[index] = value.NativePage;
                }
                catch (Exception ex)
                {
                    throw new PdfDocumentException(string.Format(StringResolver.Decode(-75912117), ex.Message));
                }
            }
        }
        /// <summary>
        /// Creates a page with the document's default margins; the overloads below add explicit
        /// margins, size and orientation.
        /// </summary>
        public PdfPage Add()
        {
            PdfPage2 pageInternal;
            try
            {
                pageInternal = document.aubs.usz().__n993e678a1296c1ac44be7411(document.Margins.nativeMargins);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(StringResolver.Decode(-75912069), ex.Message));
            }
            return PdfPage.Wrap(document, pageInternal);
        }
        public PdfPage Add(PdfMargins pageMargins)
        {
            PdfPage2 pageInternal;
            try
            {
                pageInternal = document.aubs.usz().__n993e678a1296c1ac44be7411(pageMargins.nativeMargins);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(StringResolver.Decode(-75912069), ex.Message));
            }
            return PdfPage.Wrap(document, pageInternal);
        }
        public PdfPage Add(PdfCustomPageSize pageSize, PdfMargins pageMargins)
        {
            PdfPage2 pageInternal;
            try
            {
                // Only Width and Height are copied out of the custom size into a SizeF for the
                // native call.
                pageInternal = document.aubs.usz().__n993e678a1296c1ac44be7411(new System.Drawing.SizeF(pageSize.Width, pageSize.Height), pageMargins.nativeMargins);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(StringResolver.Decode(-75912069), ex.Message));
            }
            return PdfPage.Wrap(document, pageInternal);
        }
        public PdfPage Add(PdfCustomPageSize pageSize, PdfMargins pageMargins, PdfPageOrientation pageOrientation)
        {
            PdfPage2 pageInternal;
            try
            {
                pageInternal = document.aubs.usz().__n993e678a1296c1ac44be7411(new System.Drawing.SizeF(pageSize.Width, pageSize.Height), PdfEnumConverter.ToLocalPageOrientation(pageOrientation), pageMargins.nativeMargins);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(StringResolver.Decode(-75912069), ex.Message));
            }
            return PdfPage.Wrap(document, pageInternal);
        }
        /// <summary>
        /// Creates the new page at index through the index-first native overload; failures share
        /// the message used by the Add overloads.
        /// </summary>
        public PdfPage Insert(int index, PdfCustomPageSize pageSize, PdfMargins pageMargins, PdfPageOrientation pageOrientation)
        {
            PdfPage2 pageInternal;
            try
            {
                pageInternal = document.aubs.usz().__n993e678a1296c1ac44be7411(index, new System.Drawing.SizeF(pageSize.Width, pageSize.Height), PdfEnumConverter.ToLocalPageOrientation(pageOrientation), pageMargins.nativeMargins);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(StringResolver.Decode(-75912069), ex.Message));
            }
            return PdfPage.Wrap(document, pageInternal);
        }
        /// <summary>
        /// Returns the native call's int result for an existing page's native object.
        /// </summary>
        public int Add(PdfPage pdfPage)
        {
            int num;
            try
            {
                num = document.aubs.usz().__nc310c38619145a54e1236af1(pdfPage.NativePage);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(StringResolver.Decode(-75912161), ex.Message));
            }
            return num;
        }
        public void Add(PdfPage[] pages)
        {
            // The native array is built outside the try, so a null array or a null element
            // surfaces as a NullReferenceException, not PdfDocumentException.
            PdfPage2[] pageInternals = new PdfPage2[pages.Length];
            for (int index = 0; index < pages.Length; ++index)
                pageInternals[index] = pages[index].NativePage;
            try
            {
                document.aubs.usz().__n993e678a1296c1ac44be7411(pageInternals);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(StringResolver.Decode(-75911743), ex.Message));
            }
        }
        public void Insert(int pageIndex, PdfPage pdfPage)
        {
            try
            {
                document.aubs.usz().__n19c1b2b0f6c25d5256d24a4e(pageIndex, pdfPage.NativePage);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(StringResolver.Decode(-75911690), ex.Message));
            }
        }
        /// <summary>
        /// The search matches by native page, so any wrapper of a page in this document counts.
        /// </summary>
        public bool Contains(PdfPage pdfPage)
        {
            bool flag;
            try
            {
                flag = document.aubs.usz().__ndb7885bb1ce730a3efd99952(pdfPage.NativePage);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(StringResolver.Decode(-75911771), ex.Message));
            }
            return flag;
        }
        public int IndexOf(PdfPage pdfPage)
        {
            int num;
            try
            {
                num = document.aubs.usz().__nc12d598cbf82fa0769adc1ca(pdfPage.NativePage);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(StringResolver.Decode(-75911847), ex.Message));
            }
            return num;
        }
        /// <summary>
        /// Passes the page's native object to the native list, so any wrapper of that native page
        /// works as the argument.
        /// </summary>
        public void Remove(PdfPage pdfPage)
        {
            try
            {
                document.aubs.usz().__n993e678a1296c1ac44be7411(pdfPage.NativePage);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(StringResolver.Decode(-75911925), ex.Message));
            }
        }
        /// <summary>
        /// Goes through the indexer and Remove. An invalid index gives a PdfDocumentException from
        /// the indexer, which is wrapped again here, so its message ends up inside the removal
        /// message.
        /// </summary>
        public void RemoveAt(int index)
        {
            try
            {
                Remove(this[index]);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(StringResolver.Decode(-75911925), ex.Message));
            }
        }
        /// <summary>
        /// Reads the native list's Count on each call.
        /// </summary>
        public int Count
        {
            get
            {
                int count;
                try
                {
                    count = document.aubs.usz().Count;
                }
                catch (Exception ex)
                {
                    throw new PdfDocumentException(string.Format(StringResolver.Decode(-75911880), ex.Message));
                }
                return count;
            }
        }
        /// <summary>
        /// Adapts the native enumerator into wrapped pages. Its catch blocks drop the inner
        /// exception, so these messages give no detail from it.
        /// </summary>
        private sealed class PageEnumerator : IEnumerator
        {
            [DebuggerBrowsable(DebuggerBrowsableState.Never)]
            private PdfPageCollection collection;
            [DebuggerBrowsable(DebuggerBrowsableState.Never)]
            private IEnumerator enumerator;
            public PageEnumerator(PdfPageCollection father)
            {
                this.collection = father;
                try
                {
                    // The native enumerator is obtained once, when the enumerator is built, and
                    // later MoveNext and Reset calls act on it.
                    this.enumerator = father.Document.aubs.usz().__n993e678a1296c1ac44be7411();
                }
                catch
                {
                    throw new PdfDocumentException(StringResolver.Decode(-75911260));
                }
            }
            public bool MoveNext()
            {
                bool flag;
                try
                {
                    flag = this.enumerator.MoveNext();
                }
                catch
                {
                    throw new PdfDocumentException(StringResolver.Decode(-75911339));
                }
                return flag;
            }
            public void Reset()
            {
                try
                {
                    this.enumerator.Reset();
                }
                catch
                {
                    throw new PdfDocumentException(StringResolver.Decode(-75911405));
                }
            }
            public object Current
            {
                get
                {
                    object obj;
                    try
                    {
                        // Each read of Current creates a new wrapper. An item that is not a
                        // PdfPage2 fails the cast and is re-thrown as PdfDocumentException.
                        obj = PdfPage.Wrap(this.collection.Document, (PdfPage2)this.enumerator.Current);
                    }
                    catch
                    {
                        throw new PdfDocumentException(StringResolver.Decode(-75911994));
                    }
                    return obj;
                }
            }
        }
    }
}
