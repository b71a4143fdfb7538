/*
 * Wraps a native view holder as a go-to action: the public constructor builds the holder from a
 * PdfDestination through DocumentEngine, and FromNativeDestination wraps a holder that already
 * exists. The Destination property reads and writes through that holder and turns any native
 * failure into a PdfDocumentException.
 */
using System.Runtime.CompilerServices;
using System.Data.OleDb;
using System.Data.Odbc;
using System.Data.Sql;
using Microsoft.Win32.SafeHandles;
using Newtonsoft.Json;
using System.Data.Common;
using System.Security.Cryptography;


namespace SelectPdf
{
	/// <summary>
	/// An action that causes the viewer application to change the view to a specified destination (page, location and zoom factor).
	/// </summary>
	public partial class PdfActionGoTo : PdfAction
	{
		internal IViewHolder nativeDestination;

		private PdfDocument document;

		public PdfDestination Destination
		{
			get
			{
				PdfDestination destination = null;
				try
				{
					// Any exception, including one from a null holder, is replaced by a generic
					// PdfDocumentException, so the original message is not kept.
					destination = PdfDestination.FromNative(document, nativeDestination.Destination());
				}
				catch
				{
					throw new PdfDocumentException("Internal error. Can not get destination from PDF object.");
				}
				return destination;
			}
			set
			{
				// Null is rejected before the native object is touched, which matches the
				// constructor's check.
				if (value == null)
				{
					throw new PdfDocumentException("Destination can not be null.");
				}
				try
				{
					nativeDestination.Destination(value.nativeDestination);
				}
				catch
				{
					throw new PdfDocumentException("Internal error. Can not set destination to PDF object.");
				}
			}
		}

		public PdfActionGoTo(PdfDestination destination)
		{
			if (destination == null)
			{
				throw new PdfDocumentException("Destination can not be null.");
			}
			try
			{
				nativeDestination = DocumentEngine.owm(destination.nativeDestination);
			}
			catch
			{
				throw new PdfDocumentException("Internal error. Can not create action GoTo.");
			}
			// Runs only after the native holder is built, so a failure in DocumentEngine leaves
			// document unset; destination.Page must be non-null here.
			document = destination.Page.Document;
		}

		/// <summary>
		/// Stores the holder as given, without checks; a null viewHolder is accepted and only fails
		/// later, when Destination is read or written.
		/// </summary>
		internal static PdfActionGoTo FromNativeDestination(IViewHolder viewHolder)
		{
			return new PdfActionGoTo
			{
				nativeDestination = viewHolder
			};
		}
	}
}
