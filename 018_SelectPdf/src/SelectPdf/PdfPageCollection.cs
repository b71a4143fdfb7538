/*
 * Exposes a document's pages as a collection by forwarding every member to the page list returned
 * by document.Engine.oxe(). Nothing is cached, so each call reflects the engine's current pages.
 * Native pages coming back are wrapped with PdfPage.Wrap, and PdfPage arguments are unwrapped
 * through their pageObject field. Any exception from the engine is caught and rethrown as
 * PdfDocumentException, with a message from ErrorMessages.msu and, in most members, the engine's
 * own message appended. Enumeration goes through the nested PageEnumerator, which wraps the
 * engine's enumerator and wraps each item as it is read.
 */
using System;
using System.Collections;
using System.Drawing;

namespace SelectPdf
{
    /// <summary>
    /// Represents the collection of PDF pages that belongs to a PDF document.
    /// </summary>
    public class PdfPageCollection : IEnumerable
    {
        /// <summary>
        /// The owning document, set once by the internal constructor. All engine access goes
        /// through its Engine, and new PdfPage wrappers are bound to it.
        /// </summary>
        private PdfDocument document;

        #region internal

        /// <summary>
        /// Only library code can create a collection, which ties each instance to the document
        /// passed here. A null doc is stored as given, and members then fail when they reach
        /// document.Engine.
        /// </summary>
        internal PdfPageCollection(PdfDocument doc)
        {
            document = doc;
        }

        #endregion

        #region public

        /// <summary>
        /// Returns an enumerator that iterates through all the document pages.
        /// </summary>
        /// <returns>An IEnumerator object that iterates through all the document pages.</returns>
        public IEnumerator GetEnumerator()
        {
            // A fresh enumerator is built on each call, and it asks the engine for its enumerator
            // right away, so an engine failure shows up here rather than on the first MoveNext.
            return new PageEnumerator(this);
        }

        /// <summary>
        /// Gets the PDF document that owns the pages.
        /// </summary>
        public PdfDocument Document => document;

        /// <summary>
        /// Gets or sets a PDF page.
        /// </summary>
        public PdfPage this[int index]
        {
            get
            {
                NativePage nativePage;
                try
                {
                    // The index goes to the engine unchecked; range errors come from the engine
                    // and are wrapped below.
                    nativePage = document.Engine.oxe()[index];
                }
                catch (Exception ex)
                {
                    // The engine's message is kept only as the format argument, so the original
                    // exception object is not attached as InnerException.
                    throw new PdfDocumentException(string.Format(ErrorMessages.msu(-1997785422), ex.Message));
                }
                // A null native page yields null, not a wrapper with no native page behind it.
                if (nativePage == null) return null;
                return PdfPage.Wrap(document, nativePage);
            }
            set
            {
                try
                {
                    // value is dereferenced inside the try, so a null value is reported as a
                    // PdfDocumentException rather than escaping as a NullReferenceException.
                    document.Engine.oxe()[index] = value.pageObject;
                }
                catch (Exception ex)
                {
                    throw new PdfDocumentException(string.Format(ErrorMessages.msu(-1997785244), ex.Message));
                }
            }
        }

        /// <summary>
        /// Creates a new PDF page and adds it to the end of the document.
        /// </summary>
        /// <returns>The added page.</returns>
        public PdfPage Add()
        {
            NativePage nativePage;
            try
            {
                // The margins come from document.Margins; this overload passes no size or
                // orientation.
                nativePage = document.Engine.oxe().__ncd62843b52f5ba8ad0256ead(document.Margins.values);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(ErrorMessages.msu(-1997785260), ex.Message));
            }
            return PdfPage.Wrap(document, nativePage);
        }

        /// <summary>
        /// Creates a new PDF page with the given PdfMargins and adds it to the end of the document.
        /// </summary>
        /// <param name="pageMargins">The page margins.</param>
        /// <returns>The added page.</returns>
        public PdfPage Add(PdfMargins pageMargins)
        {
            NativePage nativePage;
            try
            {
                // Same path as Add(), but with the caller's margins. A null pageMargins throws
                // inside the try and is reported with the same add-page message.
                nativePage = document.Engine.oxe().__ncd62843b52f5ba8ad0256ead(pageMargins.values);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(ErrorMessages.msu(-1997785260), ex.Message));
            }
            return PdfPage.Wrap(document, nativePage);
        }

        /// <summary>
        /// Creates a new PDF page with the given custom PdfCustomPageSize and PdfMargins and adds it to the end of the document.
        /// </summary>
        /// <param name="pageSize">The page size.</param>
        /// <param name="pageMargins">The page margins.</param>
        /// <returns>The added page.</returns>
        public PdfPage Add(PdfCustomPageSize pageSize, PdfMargins pageMargins)
        {
            NativePage nativePage;
            try
            {
                // PdfCustomPageSize is turned into a SizeF from its Width and Height; this
                // overload passes no orientation.
                nativePage = document.Engine.oxe().__ncd62843b52f5ba8ad0256ead(new SizeF(pageSize.Width, pageSize.Height), pageMargins.values);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(ErrorMessages.msu(-1997785260), ex.Message));
            }
            return PdfPage.Wrap(document, nativePage);
        }

        /// <summary>
        /// Creates a new PDF page with the given custom PdfCustomPageSize, PdfMargins, and PdfPageOrientation and adds it to the end of the document.
        /// </summary>
        /// <param name="pageSize">The page size.</param>
        /// <param name="pageMargins">The page margins.</param>
        /// <param name="pageOrientation">The page orientation.</param>
        /// <returns>The added page.</returns>
        public PdfPage Add(PdfCustomPageSize pageSize, PdfMargins pageMargins, PdfPageOrientation pageOrientation)
        {
            NativePage nativePage;
            try
            {
                // NativeEnumConverter maps the library orientation to the engine's enum before the
                // call.
                nativePage = document.Engine.oxe().__ncd62843b52f5ba8ad0256ead(new SizeF(pageSize.Width, pageSize.Height), NativeEnumConverter.FromLibraryPageOrientation(pageOrientation), pageMargins.values);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(ErrorMessages.msu(-1997785260), ex.Message));
            }
            return PdfPage.Wrap(document, nativePage);
        }

        /// <summary>
        /// Inserts a page with the given custom PdfCustomPageSize, PdfMargins, and PdfPageOrientation to the specified index in the document.
        /// </summary>
        /// <param name="index">The index of the page.</param>
        /// <param name="pageSize">The page size.</param>
        /// <param name="pageMargins">The page margins.</param>
        /// <param name="pageOrientation">The page orientation.</param>
        /// <returns>The added page.</returns>
        public PdfPage Insert(int index, PdfCustomPageSize pageSize, PdfMargins pageMargins, PdfPageOrientation pageOrientation)
        {
            NativePage nativePage;
            try
            {
                // This method does no range check of its own on index, and any failure is reported
                // with the same message as the Add overloads.
                nativePage = document.Engine.oxe().__ncd62843b52f5ba8ad0256ead(index, new SizeF(pageSize.Width, pageSize.Height), NativeEnumConverter.FromLibraryPageOrientation(pageOrientation), pageMargins.values);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(ErrorMessages.msu(-1997785260), ex.Message));
            }
            return PdfPage.Wrap(document, nativePage);
        }

        /// <summary>
        /// Copies a PDF page to the end of the document.
        /// </summary>
        /// <param name="pdfPage">The page that should be added.</param>
        /// <returns>The index of the added PDF page</returns>
        public int Add(PdfPage pdfPage)
        {
            try
            {
                // No wrapper is made here; the caller gets the engine's int result back directly.
                return document.Engine.oxe().__nc4f4b81e297790377620770d(pdfPage.pageObject);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(ErrorMessages.msu(-1997785336), ex.Message));
            }
        }

        /// <summary>
        /// Copies an array of PDF pages to the end of the document.
        /// </summary>
        /// <param name="pages">The pages that should be added.</param>
        public void Add(PdfPage[] pages)
        {
            // The native handles are gathered before the try. A null array or a null entry
            // therefore throws an unwrapped NullReferenceException, and in that case nothing
            // reaches the engine.
            NativePage[] nativePages = new NativePage[pages.Length];
            for (int index = 0; index < pages.Length; index++) nativePages[index] = pages[index].pageObject;
            try
            {
                // All handles go to the engine in one call.
                document.Engine.oxe().__ncd62843b52f5ba8ad0256ead(nativePages);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(ErrorMessages.msu(-1997785090), ex.Message));
            }
        }

        /// <summary>
        /// Copies a PDF page in the document at a given index.
        /// </summary>
        /// <param name="pageIndex">The index where the PDF page should be added.</param>
        /// <param name="pdfPage">The page that should be added.</param>
        public void Insert(int pageIndex, PdfPage pdfPage)
        {
            try
            {
                // The position and the native handle are passed in that order.
                document.Engine.oxe().__n42a8ac075777c07411d6d1d3(pageIndex, pdfPage.pageObject);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(ErrorMessages.msu(-1997785169), ex.Message));
            }
        }

        /// <summary>
        /// Determines whether a PDF page is in the document.
        /// </summary>
        /// <param name="pdfPage">The PDF page.</param>
        /// <returns>true if pdfPage is found in the documen</returns>
        public bool Contains(PdfPage pdfPage)
        {
            try
            {
                // The page is looked up by its native handle, and a null pdfPage fails inside the
                // try with the contains message.
                return document.Engine.oxe().__n1d44f365724613834bb462a3(pdfPage.pageObject);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(ErrorMessages.msu(-1997785198), ex.Message));
            }
        }

        /// <summary>
        /// Determines the index of a specific PDF page.
        /// </summary>
        /// <param name="pdfPage">The PDF page.</param>
        /// <returns>The index of pdfPage if found in the document; otherwise, -1.</returns>
        public int IndexOf(PdfPage pdfPage)
        {
            try
            {
                // The engine's result is returned as is.
                return document.Engine.oxe().__n67ed6fa8b1d797407b47d040(pdfPage.pageObject);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(ErrorMessages.msu(-1997797258), ex.Message));
            }
        }

        /// <summary>
        /// Removes the first occurrence of a specific PDF page from the document.
        /// </summary>
        /// <param name="pdfPage">The PDF page.</param>
        public void Remove(PdfPage pdfPage)
        {
            try
            {
                // The page is identified only by its native handle, pdfPage.pageObject.
                document.Engine.oxe().__ncd62843b52f5ba8ad0256ead(pdfPage.pageObject);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(ErrorMessages.msu(-1997797340), ex.Message));
            }
        }

        /// <summary>
        /// Removes the page at a given index.
        /// </summary>
        /// <param name="index">The index of the PDF page that should be removed.</param>
        public void RemoveAt(int index)
        {
            try
            {
                // The index is resolved through the indexer and the page is then removed by
                // handle. A failure in the indexer getter is caught again here and wrapped with
                // the remove message, so the final text nests the getter's message. If the indexer
                // returns null, Remove throws on pdfPage.pageObject, and that is wrapped the same
                // way.
                Remove(this[index]);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(ErrorMessages.msu(-1997797340), ex.Message));
            }
        }

        /// <summary>
        /// Gets the number of pages that belong to the document.
        /// </summary>
        public int Count
        {
            get
            {
                try
                {
                    // Count is read from the engine on every access, so a loop bounded by Count
                    // sees pages that are added or removed during the loop.
                    return document.Engine.oxe().Count;
                }
                catch (Exception ex)
                {
                    throw new PdfDocumentException(string.Format(ErrorMessages.msu(-1997797355), ex.Message));
                }
            }
        }

        /// <summary>
        /// Adapts the engine's enumerator: MoveNext and Reset pass straight through, and Current
        /// wraps the engine item through PdfPage.Wrap on every read.
        /// </summary>
        private sealed class PageEnumerator : IEnumerator
        {
            /// <summary>
            /// Kept only so Current can reach Document when wrapping.
            /// </summary>
            private PdfPageCollection owner;
            private IEnumerator pageEnumerator;

            public PageEnumerator(PdfPageCollection pages)
            {
                owner = pages;
                try
                {
                    // The engine's enumerator is captured once, at construction.
                    pageEnumerator = pages.Document.Engine.oxe().__ncd62843b52f5ba8ad0256ead();
                }
                catch
                {
                    // These bare catches drop the engine's exception, so unlike the collection's
                    // members these messages carry no engine detail.
                    throw new PdfDocumentException(ErrorMessages.msu(-1997785711));
                }
            }

            public bool MoveNext()
            {
                try
                {
                    return pageEnumerator.MoveNext();
                }
                catch
                {
                    throw new PdfDocumentException(ErrorMessages.msu(-1997785534));
                }
            }

            public void Reset()
            {
                try
                {
                    pageEnumerator.Reset();
                }
                catch
                {
                    throw new PdfDocumentException(ErrorMessages.msu(-1997785588));
                }
            }

            public object Current
            {
                get
                {
                    try
                    {
                        // The engine item is cast to NativePage, and a failed cast or a failed
                        // wrap is reported with this fixed message.
                        return PdfPage.Wrap(owner.Document, (NativePage)pageEnumerator.Current);
                    }
                    catch
                    {
                        throw new PdfDocumentException(ErrorMessages.msu(-1997785345));
                    }
                }
            }
        }
        #endregion
    }
}
