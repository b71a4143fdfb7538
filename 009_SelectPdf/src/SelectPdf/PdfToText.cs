/*
 * Reads text, HTML or search-hit positions from the document held in pdfBytes by running
 * PdfTextExtractor with options built from this instance's settings. GetText, ExtractText, GetHtml
 * and Search share one sequence: check that bytes are loaded, narrow the page range when the
 * HasValidLicense flag is set, build ExtractionOptions, call Refresh, and treat IsFaulted as
 * failure. Each then caches document information from the secondary blocks into docInfo and reads
 * the primary blocks or section records. docInfo persists between calls and feeds both the HTML
 * header and the page-count fallback. Every failure inside extraction surfaces as
 * PdfToTextException carrying only the message.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Text;


namespace SelectPdf
{
	public class PdfToText : PdfTool
	{
		/// <summary>
		/// Passes false for both caseSensitive and wholeWordsOnly.
		/// </summary>
		public TextPosition[] Search(string textToSearch)
		{
			return this.Search(textToSearch, false, false);
		}

		public string GetText()
		{
			if (this.pdfBytes == null)
			{
				throw new PdfToTextException(MessageCatalog.Decode(-75913958));
			}
			string mode = MessageCatalog.Decode(-75914531);
			// When the flag is true, the range is forced to start at 1 and end at 3, or at
			// EndPageNumber if that is lower; an EndPageNumber of 0 is treated as open-ended. So 0
			// gives 1..3, 5 gives 1..3, and 2 gives 1..2.
			bool isngMode = this.HasValidLicense();
			int num = this.StartPageNumber;
			int num2 = this.EndPageNumber;
			if (isngMode)
			{
				num = 1;
				num2 = ((this.EndPageNumber == 0) ? 3 : Math.Min(3, this.EndPageNumber));
			}
			try
			{
				// Timeout is given in seconds and converted to milliseconds here, so 30 becomes
				// 30000; the four rectangle values are all zero for this call.
				PdfTextExtractor prcs = new PdfTextExtractor(new ExtractionOptions(mode, "", this.UserPassword, "", ExtractionMode.LogPath, num, num2, 0, 0, this.markPageBreaks, true, this.layout == TextLayout.Original, this.clipText, false, false, 0.0, 0.0, 0.0, 0.0, (uint)(this.Timeout * 1000), GlobalProperties.PdfToolsFullPath, this.pdfBytes));
				prcs.Refresh();
				if (prcs.IsFaulted())
				{
					throw new PdfToTextException(MessageCatalog.Decode(-75914515) + prcs.GetErrorText());
				}
				// docInfo is replaced only when secondary blocks came back; otherwise a value from
				// an earlier call stays in place.
				if (prcs.GetSecondaryBlocks().Count > 0)
				{
					this.docInfo = this.ParseDocInfo(prcs.GetSecondaryBlocks());
				}
				PageTextResult[] array = new PageTextResult[prcs.GetPrimaryBlocks().Count];
				prcs.GetPrimaryBlocks().CopyTo(array);
				// Only the first primary block is read; if none came back, the index throws and
				// the catch turns that into PdfToTextException.
				string text = array[0].ReadText();
				if (isngMode)
				{
					text = this.AddEvaluationNotice(text, false);
				}
				return text;
			}
			catch (Exception ex)
			{
				// This also catches the PdfToTextException thrown above and throws a new one with
				// the same message, so the original stack trace is lost.
				throw new PdfToTextException(ex.Message);
			}
		}

		/// <summary>
		/// Reads the text inside the rectangle X, Y, width, height on a single page; pageNumber
		/// must be at least 1.
		/// </summary>
		public string ExtractText(int pageNumber, double X, double Y, double width, double height)
		{
			if (this.pdfBytes == null)
			{
				throw new PdfToTextException(MessageCatalog.Decode(-75913958));
			}
			string mode = MessageCatalog.Decode(-75914594);
			bool isngMode = this.HasValidLicense();
			if (pageNumber < 1)
			{
				throw new PdfToTextException(string.Format(MessageCatalog.Decode(-75914592), pageNumber));
			}
			// A count of 0 means the page count could not be found, and the upper bound is then
			// skipped: page 9 of a known 5-page file throws, but page 9 passes when the count is
			// unknown.
			int num = this.GetPageCountSafe();
			if (num > 0)
			{
				if (pageNumber > num)
				{
					throw new PdfToTextException(string.Format(MessageCatalog.Decode(-75914668), pageNumber, num));
				}
			}
			// With the flag set, pages after 3 skip extraction entirely and return only the notice
			// wrapped around empty text.
			if (isngMode && pageNumber > 3)
			{
				return this.AddEvaluationNotice("", false);
			}
			try
			{
				// Start and end page are both pageNumber, and clipping is passed as false whatever
				// ClipText holds.
				PdfTextExtractor prcs = new PdfTextExtractor(new ExtractionOptions(mode, "", this.UserPassword, "", ExtractionMode.LogPath, pageNumber, pageNumber, 0, 0, this.markPageBreaks, true, this.layout == TextLayout.Original, false, false, false, X, Y, width, height, (uint)(this.Timeout * 1000), GlobalProperties.PdfToolsFullPath, this.pdfBytes));
				prcs.Refresh();
				if (prcs.IsFaulted())
				{
					throw new PdfToTextException(MessageCatalog.Decode(-75914515) + prcs.GetErrorText());
				}
				if (prcs.GetSecondaryBlocks().Count > 0)
				{
					this.docInfo = this.ParseDocInfo(prcs.GetSecondaryBlocks());
				}
				PageTextResult[] array = new PageTextResult[prcs.GetPrimaryBlocks().Count];
				prcs.GetPrimaryBlocks().CopyTo(array);
				string text = array[0].ReadText();
				if (isngMode)
				{
					text = this.AddEvaluationNotice(text, false);
				}
				return text;
			}
			catch (Exception ex)
			{
				throw new PdfToTextException(ex.Message);
			}
		}

		/// <summary>
		/// Extraction finishes before the file is written, so a failed extraction leaves any
		/// existing file untouched. File.WriteAllText without an encoding writes UTF-8 without a
		/// byte order mark.
		/// </summary>
		public void SaveText(string fileName)
		{
			string @string = this.GetText();
			File.WriteAllText(fileName, @string);
		}

		public void SaveText(string fileName, Encoding encoding)
		{
			string @string = this.GetText();
			File.WriteAllText(fileName, @string, encoding);
		}

		/// <summary>
		/// Runs the same extraction as GetText and, when document information is available, wraps
		/// the result in a header and footer built from catalog strings.
		/// </summary>
		public string GetHtml()
		{
			if (this.pdfBytes == null)
			{
				throw new PdfToTextException(MessageCatalog.Decode(-75913958));
			}
			string mode = MessageCatalog.Decode(-75914531);
			bool flag = this.HasValidLicense();
			int num = this.StartPageNumber;
			int num2 = this.EndPageNumber;
			if (flag)
			{
				num = 1;
				num2 = ((this.EndPageNumber == 0) ? 3 : Math.Min(3, this.EndPageNumber));
			}
			try
			{
				PdfTextExtractor prcs = new PdfTextExtractor(new ExtractionOptions(mode, "", this.UserPassword, "", ExtractionMode.LogPath, num, num2, 0, 0, this.markPageBreaks, true, this.layout == TextLayout.Original, this.clipText, false, false, 0.0, 0.0, 0.0, 0.0, (uint)(this.Timeout * 1000), GlobalProperties.PdfToolsFullPath, this.pdfBytes));
				prcs.Refresh();
				if (prcs.IsFaulted())
				{
					throw new PdfToTextException(MessageCatalog.Decode(-75914515) + prcs.GetErrorText());
				}
				if (prcs.GetSecondaryBlocks().Count > 0)
				{
					this.docInfo = this.ParseDocInfo(prcs.GetSecondaryBlocks());
				}
				PageTextResult[] array = new PageTextResult[prcs.GetPrimaryBlocks().Count];
				prcs.GetPrimaryBlocks().CopyTo(array);
				string text = array[0].ReadText();
				if (flag)
				{
					// Passing true selects the warning form of the notice footer.
					text = this.AddEvaluationNotice(text, true);
				}
				string result;
				// docInfo may come from an earlier call if this one returned no secondary blocks;
				// when there is none at all, the bare text is returned.
				if (this.docInfo != null)
				{
					StringBuilder stringBuilder = new StringBuilder(MessageCatalog.Decode(-75626630));
					stringBuilder.AppendLine();
					stringBuilder.AppendLine(MessageCatalog.Decode(-75914733));
					// Each header line is written only when its value is non-empty, so setting
					// HtmlCharset to null or empty drops the charset line.
					if (!string.IsNullOrEmpty(this.htmlCharset))
					{
						stringBuilder.AppendFormat(MessageCatalog.Decode(-75914708), this.htmlCharset);
						stringBuilder.AppendLine();
					}
					if (!string.IsNullOrEmpty(this.docInfo.Title))
					{
						stringBuilder.AppendFormat(MessageCatalog.Decode(-75914267), this.docInfo.Title);
						stringBuilder.AppendLine();
					}
					if (!string.IsNullOrEmpty(this.docInfo.Subject))
					{
						stringBuilder.AppendFormat(MessageCatalog.Decode(-75914366), this.docInfo.Subject);
						stringBuilder.AppendLine();
					}
					if (!string.IsNullOrEmpty(this.docInfo.Keywords))
					{
						stringBuilder.AppendFormat(MessageCatalog.Decode(-75914311), this.docInfo.Keywords);
						stringBuilder.AppendLine();
					}
					if (!string.IsNullOrEmpty(this.docInfo.Author))
					{
						stringBuilder.AppendFormat(MessageCatalog.Decode(-75914411), this.docInfo.Author);
						stringBuilder.AppendLine();
					}
					if (!string.IsNullOrEmpty(this.docInfo.Creator))
					{
						stringBuilder.AppendFormat(MessageCatalog.Decode(-75914493), this.docInfo.Creator);
						stringBuilder.AppendLine();
					}
					if (!string.IsNullOrEmpty(this.docInfo.Producer))
					{
						stringBuilder.AppendFormat(MessageCatalog.Decode(-75914434), this.docInfo.Producer);
						stringBuilder.AppendLine();
					}
					// LastModifiedDate is written only when CreationDate is non-empty, and then on
					// the line after it; when it is empty, a blank line is left in its place.
					if (!string.IsNullOrEmpty(this.docInfo.CreationDate))
					{
						stringBuilder.AppendFormat(MessageCatalog.Decode(-75915030), this.docInfo.CreationDate);
						stringBuilder.AppendLine();
						if (!string.IsNullOrEmpty(this.docInfo.LastModifiedDate))
						{
							stringBuilder.AppendFormat(MessageCatalog.Decode(-75915110), this.docInfo.LastModifiedDate);
						}
						stringBuilder.AppendLine();
					}
					stringBuilder.AppendLine(MessageCatalog.Decode(-75915087));
					stringBuilder.AppendLine(MessageCatalog.Decode(-75915197));
					stringBuilder.AppendLine(MessageCatalog.Decode(-75915172));
					stringBuilder.Append(text);
					stringBuilder.AppendLine();
					stringBuilder.AppendLine(MessageCatalog.Decode(-75915160));
					stringBuilder.AppendLine(MessageCatalog.Decode(-75915163));
					stringBuilder.AppendLine(MessageCatalog.Decode(-75626633));
					result = stringBuilder.ToString();
				}
				else
				{
					result = text;
				}
				return result;
			}
			catch (Exception ex)
			{
				throw new PdfToTextException(ex.Message);
			}
		}

		public void SaveHtml(string fileName)
		{
			string html = this.GetHtml();
			File.WriteAllText(fileName, html);
		}

		public void SaveHtml(string fileName, Encoding encoding)
		{
			string html = this.GetHtml();
			File.WriteAllText(fileName, html, encoding);
		}

		/// <summary>
		/// Returns one TextPosition for each section record, in the order the extractor gives them,
		/// or an empty array when it returns no records.
		/// </summary>
		public TextPosition[] Search(string textToSearch, bool caseSensitive, bool wholeWordsOnly)
		{
			if (this.pdfBytes == null)
			{
				throw new PdfToTextException(MessageCatalog.Decode(-75915145));
			}
			string mode = MessageCatalog.Decode(-75915209);
			bool isngMode = this.HasValidLicense();
			int num = this.StartPageNumber;
			int num2 = this.EndPageNumber;
			if (isngMode)
			{
				num = 1;
				num2 = ((this.EndPageNumber == 0) ? 3 : Math.Min(3, this.EndPageNumber));
			}
			try
			{
				// The search string travels as the fourth options argument, together with the
				// caseSensitive and wholeWordsOnly flags.
				PdfTextExtractor prcs = new PdfTextExtractor(new ExtractionOptions(mode, "", this.UserPassword, textToSearch, ExtractionMode.LogPath, num, num2, 0, 0, this.markPageBreaks, true, this.layout == TextLayout.Original, this.clipText, caseSensitive, wholeWordsOnly, 0.0, 0.0, 0.0, 0.0, (uint)(this.Timeout * 1000), GlobalProperties.PdfToolsFullPath, this.pdfBytes));
				prcs.Refresh();
				if (prcs.IsFaulted())
				{
					throw new PdfToTextException(MessageCatalog.Decode(-75914789) + prcs.GetErrorText());
				}
				if (prcs.GetSecondaryBlocks().Count > 0)
				{
					this.docInfo = this.ParseDocInfo(prcs.GetSecondaryBlocks());
				}
				TextPosition[] array = new TextPosition[prcs.GetSectionRecords().Count];
				for (int i = 0; i < array.Length; i++)
				{
					// Each record is cast to TextPositionInfo; a record of any other type makes
					// the cast throw, which ends as PdfToTextException.
					TextPositionInfo record = (TextPositionInfo)prcs.GetSectionRecords()[i];
					array[i] = new TextPosition(record);
				}
				return array;
			}
			catch (Exception ex)
			{
				throw new PdfToTextException(ex.Message);
			}
		}

		/// <summary>
		/// Returns the page count, or 0 when it cannot be found. If the first attempt gives 0 or
		/// less while docInfo is cached, docInfo is cleared and the count is tried again. The old
		/// docInfo is put back only if the retry did not set a new one. PdfDocumentException
		/// becomes 0, but any other exception propagates.
		/// </summary>
		private int GetPageCountSafe()
		{
			try
			{
				int num = this.GetPageCount();
				if (num <= 0)
				{
					if (this.docInfo != null)
					{
						DocumentInformation documentInformation = this.docInfo;
						this.docInfo = null;
						try
						{
							num = this.GetPageCount();
						}
						finally
						{
							if (this.docInfo == null)
							{
								this.docInfo = documentInformation;
							}
						}
					}
				}
				return num;
			}
			catch (PdfDocumentException)
			{
				return 0;
			}
		}

		/// <summary>
		/// Places the text between a header, built from a separator line repeated above and below
		/// the message lines, and a footer. showWarning picks one of two footer formats, both
		/// filled from the same two catalog strings.
		/// </summary>
		private string AddEvaluationNotice(string text, bool showWarning)
		{
			StringBuilder stringBuilder = new StringBuilder(MessageCatalog.Decode(-75914755));
			stringBuilder.AppendLine();
			stringBuilder.AppendLine();
			stringBuilder.AppendFormat(MessageCatalog.Decode(-75914823), MessageCatalog.Decode(-75753917));
			stringBuilder.AppendLine();
			stringBuilder.AppendLine(MessageCatalog.Decode(-75914887));
			stringBuilder.AppendLine();
			stringBuilder.AppendLine(MessageCatalog.Decode(-75914755));
			stringBuilder.AppendLine();
			stringBuilder.AppendLine();
			stringBuilder.Append(text);
			stringBuilder.AppendLine();
			if (showWarning)
			{
				stringBuilder.AppendFormat(MessageCatalog.Decode(-75914959), MessageCatalog.Decode(-75753917), MessageCatalog.Decode(-75997481));
			}
			else
			{
				stringBuilder.AppendFormat(MessageCatalog.Decode(-75997454), MessageCatalog.Decode(-75753917), MessageCatalog.Decode(-75997481));
			}
			stringBuilder.AppendLine();
			return stringBuilder.ToString();
		}

		public TextLayout Layout
		{
			get
			{
				return this.layout;
			}
			set
			{
				this.layout = value;
			}
		}

		public string HtmlCharset
		{
			get
			{
				return this.htmlCharset;
			}
			set
			{
				this.htmlCharset = value;
			}
		}

		public bool MarkPageBreaks
		{
			get
			{
				return this.markPageBreaks;
			}
			set
			{
				this.markPageBreaks = value;
			}
		}

		/// <summary>
		/// Read-only and fixed at the form feed character U+000C; only the MarkPageBreaks flag is
		/// passed to the extractor.
		/// </summary>
		public char PageBreakMark
		{
			get
			{
				return this.pageBreakMark;
			}
		}

		/// <summary>
		/// Used by GetText, GetHtml and Search; ExtractText always passes false instead.
		/// </summary>
		public bool ClipText
		{
			get
			{
				return this.clipText;
			}
			set
			{
				this.clipText = value;
			}
		}

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool markPageBreaks;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private TextLayout layout;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string htmlCharset = MessageCatalog.Decode(-75569725);

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool clipText = true;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private char pageBreakMark = '\f';
	}
}
