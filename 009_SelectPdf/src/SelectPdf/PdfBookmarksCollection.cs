/*
 * Presents a list of bookmarks over a native source that holds the real nodes: either the
 * document's top-level outline or one bookmark's children. Reads, adds, inserts and removals go
 * straight to that source. Every native node handed out is wrapped in a new PdfBookmark bound to
 * the same document. Enumeration runs through a private enumerator that forwards to the native one
 * and wraps each item as it is read, and native failures are rethrown as PdfDocumentException.
 */
using System;
using System.Collections;
namespace SelectPdf
{
	public partial class PdfBookmarksCollection : IEnumerable
	{
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PdfDocument document;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		internal IDataSource2 nativeCollection;

		/// <summary>
		/// Current wraps the native item again on every read, so two reads of the same position
		/// give different PdfBookmark objects over one node.
		/// </summary>
		private sealed class Enumerator2 : IEnumerator
		{
			[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
			private PdfBookmarksCollection collection;

			[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
			private IEnumerator enumerator;

			public object Current
			{
				get
				{
					object result;
					try
					{
						result = PdfBookmark.Wrap(collection.Document, (NativeBookmark)enumerator.Current);
					}
					catch
					{
						throw new PdfDocumentException(StringResolver.Decode(-75919805));
					}
					return result;
				}
			}

			public Enumerator2(PdfBookmarksCollection collection)
			{
				this.collection = collection;
				try
				{
					enumerator = collection.nativeCollection.GetItemEnumerator();
				}
				catch
				{
					throw new PdfDocumentException(StringResolver.Decode(-75919083));
				}
			}

			public bool MoveNext()
			{
				bool result;
				try
				{
					result = enumerator.MoveNext();
				}
				catch
				{
					throw new PdfDocumentException(StringResolver.Decode(-75919650));
				}
				return result;
			}

			public void Reset()
			{
				try
				{
					enumerator.Reset();
				}
				catch
				{
					throw new PdfDocumentException(StringResolver.Decode(-75919720));
				}
			}
		}

		internal PdfBookmarksCollection(PdfDocument document)
		{
			this.document = document;
			// The top-level outline comes from the native document; child lists come through Wrap
			// instead.
			nativeCollection = document.NativeDocument.GetOutlines();
		}

		internal static PdfBookmarksCollection Wrap(PdfDocument document, IDataSource2 source)
		{
			if (source == null)
			{
				throw new PdfDocumentException(string.Format(StringResolver.Decode(-75919846)));
			}
			return new PdfBookmarksCollection
			{
				nativeCollection = source,
				document = document
			};
		}

		public IEnumerator GetEnumerator()
		{
			return new PdfBookmarksCollection.Enumerator2(this);
		}

		public PdfDocument Document
		{
			get
			{
				return document;
			}
		}

		public PdfBookmark this[int index]
		{
			get
			{
				NativeBookmark bookmark;
				try
				{
					bookmark = nativeCollection[index];
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(string.Format(StringResolver.Decode(-75919393), ex.Message));
				}
				// A null slot yields null here rather than letting Wrap throw.
				if (bookmark == null)
				{
					return null;
				}
				return PdfBookmark.Wrap(document, bookmark);
			}
		}

		public PdfBookmark Add(string text, PdfDestination destination)
		{
			NativeBookmark bookmark;
			try
			{
				// A null destination fails on NativeDestination and is reported as a
				// PdfDocumentException.
				bookmark = nativeCollection.AddBookmark(text, destination.NativeDestination);
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format(StringResolver.Decode(-75919487), ex.Message));
			}
			return PdfBookmark.Wrap(document, bookmark);
		}

		public PdfBookmark Insert(int index, string text, PdfDestination destination)
		{
			NativeBookmark bookmark;
			try
			{
				bookmark = nativeCollection.InsertBookmark(index, text, destination.NativeDestination);
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format(StringResolver.Decode(-75919431), ex.Message));
			}
			return PdfBookmark.Wrap(document, bookmark);
		}

		public void Remove(PdfBookmark bookmark)
		{
			try
			{
				nativeCollection.RemoveBookmark(bookmark.nativeBookmark);
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format(StringResolver.Decode(-75919532), ex.Message));
			}
		}

		public void RemoveAt(int index)
		{
			try
			{
				// The bookmark is looked up by index first; an out-of-range index and a null slot
				// both end in this catch and share the Remove message.
				nativeCollection.RemoveBookmark(this[index].nativeBookmark);
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format(StringResolver.Decode(-75919532), ex.Message));
			}
		}

		public int Count
		{
			get
			{
				int count;
				try
				{
					count = nativeCollection.Count;
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(string.Format(StringResolver.Decode(-75919591), ex.Message));
				}
				return count;
			}
		}
	}
}
