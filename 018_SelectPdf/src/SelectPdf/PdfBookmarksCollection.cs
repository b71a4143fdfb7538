/*
 * Exposes the engine's bookmark list as an enumerable collection of PdfBookmark objects tied to
 * one PdfDocument. Every member forwards to the native list held in nativeBookmarks. Each native
 * element that comes back is wrapped with PdfBookmark.FromNativeBookmark, and engine exceptions
 * are rethrown as PdfDocumentException. The list comes either from the document's engine in the
 * constructor or from a caller through FromNative. The document reference is kept so that every
 * wrapped bookmark belongs to that same document, and enumeration runs through a private
 * enumerator that walks the engine's own provider.
 */
using System;
using System.Collections;
using System.Diagnostics;

namespace SelectPdf
{
	/// <summary>
	/// The SelectPdf.PdfBookmarksCollection class is a collection of bookmark objects.
	/// </summary>
	public partial class PdfBookmarksCollection : IEnumerable
	{
		#region Private fields

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private PdfDocument m_document;

		/// <summary>
		/// The engine-side list that every member reads and changes; this wrapper keeps no copy, so
		/// counts and items always reflect the engine's current state.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal IElementList nativeBookmarks;

		#endregion

		#region Constructor

		internal PdfBookmarksCollection(PdfDocument document)
		{
			m_document = document;
			// Fetched once here; the collection works against this same native list for its whole
			// lifetime.
			nativeBookmarks = document.Engine.GetBookmarks();
		}

		/// <summary>
		/// Wraps an existing native list without asking the engine for a new one, and keeps the
		/// given document so converted bookmarks belong to it; a null list is rejected at once
		/// instead of failing on first use.
		/// </summary>
		internal static PdfBookmarksCollection FromNative(PdfDocument document, IElementList internalBookmarks)
		{
			if (internalBookmarks == null)
				throw new PdfDocumentException(PdfDocumentException.InternalErrorMessage);

			PdfBookmarksCollection bookmarks = new PdfBookmarksCollection();
			bookmarks.nativeBookmarks = internalBookmarks;
			bookmarks.m_document = document;
			return bookmarks;
		}

		#endregion

		#region Public methods and properties

		/// <summary>
		/// Gets an enumerator that iterates through the collection.
		/// </summary>
		/// <returns>An enumerator object.</returns>
		public IEnumerator GetEnumerator()
		{
			return new BookmarkEnumerator(this);
		}

		/// <summary>
		/// Gets the SelectPdf.PdfDocument object active in this collection.
		/// </summary>
		public PdfDocument Document
		{
			get { return m_document; }
		}

		/// <summary>
		/// Gets the SelectPdf.PdfBookmark object at the specified index from the collection.
		/// </summary>
		/// <param name="index">The zero-based index of the object to get.</param>
		/// <returns>The SelectPdf.PdfBookmark object instance at index.</returns>
		public PdfBookmark this[int index]
		{
			get 
			{
				IElementDescriptor internalBookmark = null; 
				try
				{
					// Any engine failure here, such as an out-of-range index, is rethrown as
					// PdfDocumentException carrying the engine's message.
					internalBookmark = nativeBookmarks[index];
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(string.Format(PdfDocumentException.PdfDocumentExceptionMessage, ex.Message));                    
				}
				// A null element from the engine yields null rather than a bookmark wrapper around
				// nothing.
				if (internalBookmark == null)
					return null;
				return PdfBookmark.FromNativeBookmark(m_document, internalBookmark);
			}
		}

		/// <summary>
		/// Appends a bookmark item to the end of this collection.
		/// </summary>
		/// <param name="text">The bookmark text.</param>
		/// <param name="destination">The destination page of the new bookmark.</param>
		/// <returns>The SelectPdf.PdfBookmark being added.</returns>
		public PdfBookmark Add(string text, PdfDestination destination)
		{
			IElementDescriptor internalBookmark = null;
			try
			{
				// The native destination is read inside the try, so a null destination also ends
				// up as PdfDocumentException instead of escaping as a NullReferenceException.
				internalBookmark = nativeBookmarks.InsertNamedElement(nativeBookmarks.Count, text, destination.nativeDestination);
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format(PdfDocumentException.PdfDocumentExceptionMessage, ex.Message));
			}
			return PdfBookmark.FromNativeBookmark(m_document, internalBookmark);
		}

		/// <summary>
		/// Inserts a bookmark item into this collection at the specified index.
		/// </summary>
		/// <param name="index">The zero-based index where item should be inserted.</param>
		/// <param name="text">The bookmark text.</param>
		/// <param name="destination">The destination page of the new bookmark.</param>
		/// <returns>The SelectPdf.PdfBookmark being added.</returns>
		public PdfBookmark Insert(int index, string text, PdfDestination destination)
		{
			IElementDescriptor internalBookmark = null;
			try
			{
				// The index is passed to the engine unchecked; an invalid position is reported by
				// the engine and rethrown with its message.
				internalBookmark = nativeBookmarks.InsertNamedElement(index, text, destination.nativeDestination);
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format(PdfDocumentException.PdfDocumentExceptionMessage, ex.Message));
			}
			return PdfBookmark.FromNativeBookmark(m_document, internalBookmark);
		}

		/// <summary>
		/// Removes a bookmark together with all his children objects.
		/// </summary>
		/// <param name="bookmark">The bookmark that should be removed.</param>
		public void Remove(PdfBookmark bookmark)
		{
			try
			{
				// A null bookmark fails on .nativeBookmark inside the try and is reported as
				// PdfDocumentException.
				nativeBookmarks.RemoveElement(bookmark.nativeBookmark);
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format(PdfDocumentException.PdfDocumentExceptionMessage, ex.Message));
			}
		}

		/// <summary>
		/// Removes a bookmark especified at index together with this children objects.
		/// </summary>
		/// <param name="index">The index of the bookmark that should be removed.</param>
		public void RemoveAt(int index)
		{
			try
			{
				// Goes through the indexer, so an index failure is already a PdfDocumentException
				// when caught here, and a null entry fails on .nativeBookmark; both leave this
				// method as PdfDocumentException.
				nativeBookmarks.RemoveElement(this[index].nativeBookmark);
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format(PdfDocumentException.PdfDocumentExceptionMessage, ex.Message));
			}
		}

		/// <summary>
		/// Gets the number of bookmarks in the collection.
		/// </summary>
		public int Count
		{
			get 
			{
				int count = 0;
				try
				{
					// Read from the engine on every call and never cached, so the value changes
					// right after Add, Insert or Remove.
					count = nativeBookmarks.Count;
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(string.Format(PdfDocumentException.PdfDocumentExceptionMessage, ex.Message));
				}
				return count;
			}
		}
		#endregion

		#region Class BookmarkEnumerator

		/// <summary>
		/// Adapts the engine's enumerator to the public collection and converts each raw element on
		/// demand; unlike the collection's members, it drops the engine's message and reports only
		/// InternalErrorMessage.
		/// </summary>
		private sealed class BookmarkEnumerator : IEnumerator
		{
			#region Private fields

			[DebuggerBrowsable(DebuggerBrowsableState.Never)]
			private PdfBookmarksCollection m_collection;

			[DebuggerBrowsable(DebuggerBrowsableState.Never)]
			private IEnumerator m_enumerator;
			#endregion

			#region Constructor

			public BookmarkEnumerator(PdfBookmarksCollection collection)
			{
				m_collection = collection;
				try
				{
					// Obtained once per enumerator, so Reset rewinds this same provider rather
					// than asking the list for a new one.
					m_enumerator = collection.nativeBookmarks.GetProvider();
				}
				catch
				{
					throw new PdfDocumentException(PdfDocumentException.InternalErrorMessage);
				}
			}

			#endregion

			#region IEnumerator Members

			public bool MoveNext()
			{
				bool isValid = false;
				try
				{
					isValid = m_enumerator.MoveNext();
				}
				catch
				{
					throw new PdfDocumentException(PdfDocumentException.InternalErrorMessage);
				}
				return isValid;
			}

			public void Reset()
			{
				try
				{
					m_enumerator.Reset();
				}
				catch
				{
					throw new PdfDocumentException(PdfDocumentException.InternalErrorMessage);
				}
			}

			public Object Current
			{
				get
				{
					object bookmark = null;
					try
					{
						// Each read converts the current native element again, using the owning
						// collection's document; an element that is not an IElementDescriptor
						// fails the cast and is reported as an internal error.
						bookmark = PdfBookmark.FromNativeBookmark(m_collection.Document, (IElementDescriptor)m_enumerator.Current);
					}
					catch
					{
						throw new PdfDocumentException(PdfDocumentException.InternalErrorMessage);
					}
					return bookmark;
				}
			}

			#endregion
		}

		#endregion
	}
}
