/*
 * Wraps one native bookmark node and exposes its text, color, style, target, parent and children
 * as properties. Each property reads from or writes to the native node on every access, so the
 * wrapper caches nothing. Each accessor catches any failure from the native layer and rethrows it
 * as a PdfDocumentException that carries only the original message. Parent and ChildNodes return
 * fresh wrappers built with the same document, so a whole walk of the tree stays tied to one
 * PdfDocument.
 */
using System;
using System.Drawing;
using SelectPdf;
namespace SelectPdf
{
	public class PdfBookmark
	{
		/// <summary>
		/// Internal so the bookmark collection can pass the node to the native remove call.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		internal NativeBookmark nativeBookmark;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private PdfDocument document;

		/// <summary>
		/// Throws on a null node, so callers that may get null, such as Parent, test for it before
		/// calling.
		/// </summary>
		internal static PdfBookmark Wrap(PdfDocument document, NativeBookmark bookmark)
		{
			if (bookmark == null)
			{
				throw new PdfDocumentException(string.Format(StringResolver.Decode(-75918569)));
			}
			return new PdfBookmark
			{
				nativeBookmark = bookmark,
				document = document
			};
		}

		public string Text
		{
			get
			{
				string result;
				try
				{
					result = nativeBookmark.GetText();
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(string.Format(StringResolver.Decode(-75919140), ex.Message));
				}
				return result;
			}
			set
			{
				try
				{
					nativeBookmark.SetText(value);
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(string.Format(StringResolver.Decode(-75919221), ex.Message));
				}
			}
		}

		public PdfColor Color
		{
			get
			{
				// Reads the native color three times, one channel per read, and builds a new RGB
				// PdfColor from the bytes; editing the returned object does not change the
				// bookmark until it is assigned back.
				try
				{
					ColorValue colorValue = nativeBookmark.GetColor();
					byte red = colorValue.GetRedByte();
					colorValue = nativeBookmark.GetColor();
					byte green = colorValue.GetGreenByte();
					colorValue = nativeBookmark.GetColor();
					return new PdfColor(red, green, colorValue.GetBlueByte());
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(string.Format(StringResolver.Decode(-75919194), ex.Message));
				}
			}
			set
			{
				try
				{
					// A null value fails on the NativeColor access and is rethrown as a
					// PdfDocumentException, like any native error.
					nativeBookmark.SetColor(value.NativeColor);
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(string.Format(StringResolver.Decode(-75919278), ex.Message));
				}
			}
		}

		public PdfBookmarkStyle Style
		{
			get
			{
				PdfBookmarkStyle result;
				try
				{
					// The style is converted by plain cast in both directions, so PdfBookmarkStyle
					// and LocalBookmarkStyle must stay in step.
					result = (PdfBookmarkStyle)nativeBookmark.GetStyle();
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(string.Format(StringResolver.Decode(-75919346), ex.Message));
				}
				return result;
			}
			set
			{
				try
				{
					nativeBookmark.SetStyle((LocalBookmarkStyle)value);
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(string.Format(StringResolver.Decode(-75919302), ex.Message));
				}
			}
		}

		public PdfDestination Destination
		{
			get
			{
				PdfDestination result;
				try
				{
					result = PdfDestination.CreateFromNative(document, nativeBookmark.GetDestination());
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(string.Format(StringResolver.Decode(-75918890), ex.Message));
				}
				return result;
			}
			set
			{
				try
				{
					nativeBookmark.SetDestination(value.NativeDestination);
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(string.Format(StringResolver.Decode(-75918972), ex.Message));
				}
			}
		}

		public PdfBookmark Parent
		{
			get
			{
				PdfBookmark result;
				try
				{
					// GetParent is called twice, once to detect a top-level bookmark, which yields
					// null, and once to wrap the parent.
					if (nativeBookmark.GetParent() == null)
					{
						result = null;
					}
					else
					{
						result = PdfBookmark.Wrap(document, nativeBookmark.GetParent());
					}
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(string.Format(StringResolver.Decode(-75919030), ex.Message));
				}
				return result;
			}
		}

		public PdfBookmarksCollection ChildNodes
		{
			get
			{
				PdfBookmarksCollection result;
				try
				{
					if (nativeBookmark.GetChildren() == null)
					{
						result = null;
					}
					else
					{
						result = PdfBookmarksCollection.Wrap(document, nativeBookmark.GetChildren());
					}
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(string.Format(StringResolver.Decode(-75919001), ex.Message));
				}
				return result;
			}
		}
	}
}
