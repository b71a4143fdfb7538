/*
 * Presents a native bookmark element as a PDF bookmark. Its text, colour, style and destination
 * are read and written straight through to the native object, while Parent and ChildNodes build
 * wrappers for related native nodes on demand. Each access creates fresh wrapper objects rather
 * than caching them. Every native failure becomes a PdfDocumentException that appends the original
 * message. FromNativeBookmark builds instances by pairing the native element with its owning
 * document, so destinations can be resolved against that document.
 */
using System.Runtime.CompilerServices;
using System.Data.OleDb;
using System.Data.Odbc;
using System.Data.Sql;
using Microsoft.Win32.SafeHandles;
using Newtonsoft.Json;
using System.Data.Common;
using System;
using System.Drawing;
using System.Security.Cryptography;


namespace SelectPdf
{
	/// <summary>
	/// A PDF bookmark.
	/// </summary>
	public partial class PdfBookmark
	{
		internal IElementDescriptor nativeBookmark;

		/// <summary>
		/// Passed to PdfDestination.FromNative and PdfBookmarksCollection.FromNative, so the
		/// wrappers built from this bookmark are tied to the same document.
		/// </summary>
		private PdfDocument document;

		public string Text
		{
			get
			{
				string text = null;
				try
				{
					text = nativeBookmark.Value();
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(string.Format("Internal error. Can not get text from PDF bookmark. {0}", ex.Message));
				}
				return text;
			}
			set
			{
				try
				{
					nativeBookmark.Value(value);
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(string.Format("Internal error. Can not set text to PDF bookmark. {0}", ex.Message));
				}
			}
		}

		public PdfColor Color
		{
			get
			{
				try
				{
					// Color() is called three times, once per component, and the three values are
					// passed in that order to the PdfColor constructor.
					return new PdfColor(nativeBookmark.Color().gqn(), nativeBookmark.Color().gqj(), nativeBookmark.Color().gqh());
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(string.Format("Internal error. Can not get color from PDF bookmark. {0}", ex.Message));
				}
			}
			set
			{
				try
				{
					// The setter dereferences value, so a null colour raises an exception inside
					// the try and comes out as a PdfDocumentException.
					nativeBookmark.Value(value.nativeColor);
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(string.Format("Internal error. Can not set color to PDF bookmark. {0}", ex.Message));
				}
			}
		}

		public PdfBookmarkStyle Style
		{
			get
			{
				PdfBookmarkStyle result = PdfBookmarkStyle.Normal;
				try
				{
					// The native style is cast to PdfBookmarkStyle, and the setter casts back to
					// BookmarkFontStyle, so the mapping relies on both enums sharing numeric
					// values.
					result = (PdfBookmarkStyle)nativeBookmark.Style();
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(string.Format("Internal error. Can not get style from PDF bookmark. {0}", ex.Message));
				}
				return result;
			}
			set
			{
				try
				{
					nativeBookmark.Value((BookmarkFontStyle)value);
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(string.Format("Internal error. Can not set style to PDF bookmark. {0}", ex.Message));
				}
			}
		}

		public PdfDestination Destination
		{
			get
			{
				PdfDestination result = null;
				try
				{
					result = PdfDestination.FromNative(document, nativeBookmark.Destination());
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(string.Format("Internal error. Can not get destination from PDF bookmark. {0}", ex.Message));
				}
				return result;
			}
			set
			{
				try
				{
					// A null destination fails the same way as a null colour: the dereference is
					// caught and rethrown as a PdfDocumentException.
					nativeBookmark.Value(value.nativeDestination);
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(string.Format("Internal error. Can not set destination to PDF bookmark. {0}", ex.Message));
				}
			}
		}

		public PdfBookmark Parent
		{
			get
			{
				PdfBookmark result = null;
				try
				{
					// Returns null when the native element reports no parent.
					result = ((nativeBookmark.Parent() != null) ? FromNativeBookmark(document, nativeBookmark.Parent()) : null);
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(string.Format("Internal error. Can not get parent from PDF bookmark. {0}", ex.Message));
				}
				return result;
			}
		}

		public PdfBookmarksCollection ChildNodes
		{
			get
			{
				PdfBookmarksCollection result = null;
				try
				{
					// Children() is called twice, once for the null check and once for the wrap; a
					// null native list makes ChildNodes return null rather than an empty
					// collection.
					result = ((nativeBookmark.Children() != null) ? PdfBookmarksCollection.FromNative(document, nativeBookmark.Children()) : null);
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(string.Format("Internal error. Can not get child nodes from PDF bookmark. {0}", ex.Message));
				}
				return result;
			}
		}

		/// <summary>
		/// A null element is refused up front, so every bookmark built here has a native element;
		/// pdfDocument itself is not checked.
		/// </summary>
		internal static PdfBookmark FromNativeBookmark(PdfDocument pdfDocument, IElementDescriptor bookmark)
		{
			if (bookmark == null)
			{
				throw new PdfDocumentException(string.Format("Internal error. Can not create PDF bookmark.", new object[0]));
			}
			return new PdfBookmark
			{
				nativeBookmark = bookmark,
				document = pdfDocument
			};
		}
	}
}
