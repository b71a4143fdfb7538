/*
 * Loads a PDF into an in-memory byte array from a file, stream or array, optionally keeping a
 * password, and reads page count and metadata from it on demand. GetPageCount and GetInfo build
 * the same extraction options from the stored bytes, password, page range and timeout, run the
 * extractor, and parse its secondary blocks into a DocumentInformation that is cached in docInfo.
 * Load must be called before either query. Each Load clears docInfo, so after the first
 * successful parse both queries keep returning the cached values until the next Load.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Diagnostics;

namespace SelectPdf
{
	public class PdfTool
	{
		/// <summary>
		/// Holds the whole PDF; every Load overload replaces it, and both queries throw while it is
		/// still null.
		/// </summary>
		protected internal byte[] pdfBytes = null;
		/// <summary>
		/// Cache filled by ParseDocInfo; while it is null, each query runs the extractor again.
		/// </summary>
		protected DocumentInformation docInfo;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string password = null;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int startPageNumber = 1;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int endPageNumber = 0;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int timeout = 600;

		public PdfTool()
		{
		}

		public void Load(string fileName)
		{
			if (fileName == null)
			{
				throw new PdfDocumentException(MessageCatalog.Decode(-75910575));
			}
			try
			{
				pdfBytes = File.ReadAllBytes(fileName);
				docInfo = null;
			}
			catch (Exception ex)
			{
				// Any read failure, such as a missing file or denied access, is rethrown as
				// PdfDocumentException with the original message appended.
				throw new PdfDocumentException(String.Concat(MessageCatalog.Decode(-75997566), ex.Message));
			}
		}

		public void Load(string fileName, string password)
		{
			if (fileName == null)
			{
				throw new PdfDocumentException(MessageCatalog.Decode(-75910575));
			}
			if (password == null)
			{
				throw new PdfDocumentException(MessageCatalog.Decode(-75910179));
			}
			try
			{
				pdfBytes = File.ReadAllBytes(fileName);
				// Set only after the read succeeds, so a failed load keeps the previous password.
				this.password = password;
				docInfo = null;
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(String.Concat(MessageCatalog.Decode(-75910635), ex.Message));
			}
		}

		public void Load(Stream stream)
		{
			if (stream == null)
			{
				throw new PdfDocumentException(MessageCatalog.Decode(-75910256));
			}
			try
			{
				pdfBytes = ReadAllBytes(stream);
				docInfo = null;
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(String.Concat(MessageCatalog.Decode(-75910635), ex.Message));
			}
		}

		public void Load(Stream stream, string password)
		{
			if (stream == null)
			{
				throw new PdfDocumentException(MessageCatalog.Decode(-75910256));
			}
			if (password == null)
			{
				throw new PdfDocumentException(MessageCatalog.Decode(-75910179));
			}
			try
			{
				pdfBytes = ReadAllBytes(stream);
				this.password = password;
				docInfo = null;
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(String.Concat(MessageCatalog.Decode(-75910635), ex.Message));
			}
		}

		public void Load(byte[] fileBytes)
		{
			if (fileBytes == null)
			{
				throw new PdfDocumentException(MessageCatalog.Decode(-75910319));
			}
			try
			{
				pdfBytes = fileBytes;
				docInfo = null;
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(String.Concat(MessageCatalog.Decode(-75910635), ex.Message));
			}
		}

		public void Load(byte[] fileBytes, string password)
		{
			if (fileBytes == null)
			{
				throw new PdfDocumentException(MessageCatalog.Decode(-75910319));
			}
			if (password == null)
			{
				throw new PdfDocumentException(MessageCatalog.Decode(-75910179));
			}
			try
			{
				pdfBytes = fileBytes;
				this.password = password;
				docInfo = null;
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(String.Concat(MessageCatalog.Decode(-75910635), ex.Message));
			}
		}

		/// <summary>
		/// Returns true when no license key is set. With a key, it throws when the status is
		/// Limited and the current time is past GetIssuedAt, and it returns false when GetKind is
		/// nonzero.
		/// </summary>
		internal bool HasValidLicense()
		{
			bool result = true;
			bool flag = GlobalProperties.LicenseKey != null && GlobalProperties.LicenseKey.Length > 0;
			if (flag)
			{
				ReceiptRecord license = VersionValidator.ValidateVersion(GlobalProperties.LicenseKey);
				bool flag2 = license.GetStatus() == LicenseType.Limited && DateTime.Now.CompareTo(license.GetIssuedAt()) > 0;
				if (flag2)
				{
					throw new HtmlToPdfException("Error while processing data by Select.Pdf: failed to process the document");
				}
				bool flag3 = (int)license.GetKind() != 0;
				if (flag3)
				{
					result = false;
				}
			}
			return result;
		}

		/// <summary>
		/// Copies in 1024-byte chunks from the input's current position until Read returns 0.
		/// </summary>
		private void CopyStream(Stream input, Stream output)
		{
			int bufferSize = 1024;
			byte[] buffer = new byte[bufferSize];
			int bytesRead = input.Read(buffer, 0, bufferSize);
			while (bytesRead > 0)
			{
				output.Write(buffer, 0, bytesRead);
				bytesRead = input.Read(buffer, 0, bufferSize);
			}
		}

		private byte[] ConvertStreamToByteArray(Stream input)
		{
			byte[] result;
			using (MemoryStream ms = new MemoryStream())
			{
				CopyStream(input, ms);
				result = ms.ToArray();
			}
			return result;
		}

		/// <summary>
		/// A MemoryStream is copied with ToArray, which takes its whole content regardless of
		/// Position. Any other stream is read only from its current position to its end.
		/// </summary>
		private byte[] ReadAllBytes(Stream stream)
		{
			bool flag = stream is MemoryStream;
			byte[] result;
			if (flag)
			{
				result = ((MemoryStream)stream).ToArray();
			}
			else
			{
				result = ConvertStreamToByteArray(stream);
			}
			return result;
		}

		public int StartPageNumber
		{
			get { return startPageNumber; }
			set { startPageNumber = value; }
		}

		public int EndPageNumber
		{
			get { return endPageNumber; }
			set { endPageNumber = value; }
		}

		public string UserPassword
		{
			get { return password; }
			set { password = value; }
		}

		public int Timeout
		{
			get { return timeout; }
			set { timeout = value; }
		}

		public DocumentInformation DocumentInformation
		{
			get { return docInfo; }
		}

		public int GetPageCount()
		{
			// A cached result skips the extractor entirely.
			bool flag = docInfo != null;
			int result;
			if (flag)
			{
				result = docInfo.PageCount;
			}
			else
			{
				bool flag2 = pdfBytes == null;
				if (flag2)
				{
					throw new PdfDocumentException("PDF not specified. To retrieve the number of pages, call Load() first.");
				}
				string toolId = "Select.Pdf.DotNet ";
				PdfTextExtractor task;
				try
				{
					// Passes the stored password, the page range and the timeout in milliseconds
					// along with the PDF bytes.
					task = new PdfTextExtractor(new ExtractionOptions(toolId, string.Empty, password, string.Empty, ExtractionMode.LogPath, startPageNumber, endPageNumber, 0, 0, false, false, false, false, false, false, 0d, 0d, 0d, 0d, (uint)(timeout * 1000), GlobalProperties.PdfToolsFullPath, pdfBytes));
					task.Refresh();
					bool flag3 = task.IsFaulted();
					if (flag3)
					{
						// This exception is caught by the handler below and rethrown with only its
						// message kept.
						throw new PdfDocumentException(String.Concat("Error while processing data by Select.Pdf: ", task.GetErrorText()));
					}
					bool flag4 = task.GetSecondaryBlocks().Count > 0;
					if (flag4)
					{
						// No secondary blocks leaves docInfo null, so the next call runs the
						// extractor again.
						docInfo = ParseDocInfo(task.GetSecondaryBlocks());
						if (docInfo != null)
						{
							docInfo.PageCount = task.GetBaseOffset();
						}
					}
					// The first call returns GetBaseOffset, and later calls return the cached
					// PageCount, which holds the same value.
					result = task.GetBaseOffset();
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(ex.Message);
				}
			}
			return result;
		}

		public DocumentInformation GetInfo()
		{
			bool flag = docInfo != null;
			DocumentInformation result;
			if (flag)
			{
				result = docInfo;
			}
			else
			{
				bool flag2 = pdfBytes == null;
				if (flag2)
				{
					throw new PdfDocumentException("PDF not specified. To retrieve the number of pages, call Load() first.");
				}
				string toolId = "Select.Pdf.DotNet ";
				PdfTextExtractor task;
				try
				{
					task = new PdfTextExtractor(new ExtractionOptions(toolId, string.Empty, password, string.Empty, ExtractionMode.LogPath, startPageNumber, endPageNumber, 0, 0, false, false, false, false, false, false, 0d, 0d, 0d, 0d, (uint)(timeout * 1000), GlobalProperties.PdfToolsFullPath, pdfBytes));
					task.Refresh();
					bool flag3 = task.IsFaulted();
					if (flag3)
					{
						throw new PdfDocumentException(String.Concat("Error while processing data by Select.Pdf: ", task.GetErrorText()));
					}
					bool flag4 = task.GetSecondaryBlocks().Count > 0;
					if (flag4)
					{
						docInfo = ParseDocInfo(task.GetSecondaryBlocks());
					}
					// May be null when the extractor returned no secondary blocks or parsing
					// failed.
					result = docInfo;
				}
				catch (Exception ex)
				{
					throw new PdfDocumentException(ex.Message);
				}
			}
			return result;
		}

		/// <summary>
		/// Expects the blocks as PageTextResult items in a fixed order: title, subject, keywords,
		/// author, creator, producer, creation date, modified date and page count. Fewer than eight
		/// items, or an item of another type, makes the outer catch return null.
		/// </summary>
		protected DocumentInformation ParseDocInfo(ArrayList docInfo)
		{
			DocumentInformation result;
			try
			{
				DocumentInformation documentinformation = new DocumentInformation();
				PageTextResult[] array = new PageTextResult[docInfo.Count];
				docInfo.CopyTo(array);
				documentinformation.Title = array[0].ReadText();
				documentinformation.Subject = array[1].ReadText();
				documentinformation.Keywords = array[2].ReadText();
				documentinformation.Author = array[3].ReadText();
				documentinformation.Creator = array[4].ReadText();
				documentinformation.Producer = array[5].ReadText();
				documentinformation.CreationDate = array[6].ReadText();
				documentinformation.LastModifiedDate = array[7].ReadText();
				documentinformation.PageCount = 0;
				try
				{
					// A missing ninth item or non-numeric text leaves PageCount at 0 instead of
					// failing the whole parse.
					documentinformation.PageCount = Convert.ToInt32(array[8].ReadText());
				}
				catch
				{
				}
				result = documentinformation;
			}
			catch
			{
				result = null;
			}
			return result;
		}
	}
}
