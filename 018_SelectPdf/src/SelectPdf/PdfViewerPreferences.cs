/*
 * Reads and writes a document's viewer display settings, such as hiding toolbars, fitting or
 * centering the window, and the initial page mode and layout. Each property goes to the object
 * returned by document.Engine.owu() on every access, so nothing is cached and values are written
 * straight to the engine. The three enum properties convert between the library's public enums and
 * the engine's values through EnumMapper in both directions.
 */
using System.Diagnostics;

namespace SelectPdf
{
	public class PdfViewerPreferences
	{
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private PdfDocument document;

		/// <summary>
		/// Rejects a null document up front, because every property dereferences document.Engine.
		/// </summary>
		internal PdfViewerPreferences(PdfDocument document)
		{
			if (document == null)
			{
				throw new PdfDocumentException(ErrorMessages.msu(-1997796360));
			}
			this.document = document;
		}

		public bool HideToolbar
		{
			get
			{
				return this.document.Engine.owu().__n318adb6a9a7235b3da7ae837();
			}
			set
			{
				this.document.Engine.owu().__n15f47471c3a53f33a0a6e8b4(value);
			}
		}

		public bool HideMenuBar
		{
			get
			{
				return this.document.Engine.owu().__nf9126b757c7951a81ad914c2();
			}
			set
			{
				this.document.Engine.owu().__n318adb6a9a7235b3da7ae837(value);
			}
		}

		public bool HideWindowUI
		{
			get
			{
				return this.document.Engine.owu().__n3c97423806e174a5a8196b60();
			}
			set
			{
				this.document.Engine.owu().__nf9126b757c7951a81ad914c2(value);
			}
		}

		public bool FitWindow
		{
			get
			{
				return this.document.Engine.owu().__n312f8276b3301c314fc4925c();
			}
			set
			{
				this.document.Engine.owu().__n3c97423806e174a5a8196b60(value);
			}
		}

		public bool CenterWindow
		{
			get
			{
				return this.document.Engine.owu().__na3aa65e45686fff8a2ed693d();
			}
			set
			{
				this.document.Engine.owu().__n312f8276b3301c314fc4925c(value);
			}
		}

		public bool DisplayDocTitle
		{
			get
			{
				return this.document.Engine.owu().__n525f1b5452192a4910650723();
			}
			set
			{
				this.document.Engine.owu().__na3aa65e45686fff8a2ed693d(value);
			}
		}

		/// <summary>
		/// Each enum setter maps the public value with the matching EnumMapper.From method before
		/// storing it, and the getter maps it back with the To method. Both mappings must therefore
		/// stay in step.
		/// </summary>
		public PdfViewerFullScreenExitMode NonFullScreenPageMode
		{
			get
			{
				return EnumMapper.ToLibraryFullScreenExitMode(this.document.Engine.owu().__n821fde66f382506c32d50c42());
			}
			set
			{
				this.document.Engine.owu().__n15f47471c3a53f33a0a6e8b4(EnumMapper.FromLibraryFullScreenExitMode(value));
			}
		}

		public PdfViewerPageMode PageMode
		{
			get
			{
				return EnumMapper.ToLibraryPageMode(this.document.Engine.owu().__nf4003031fb7fa7273304bcad());
			}
			set
			{
				this.document.Engine.owu().__n15f47471c3a53f33a0a6e8b4(EnumMapper.FromLibraryPageMode(value));
			}
		}

		public PdfViewerPageLayout PageLayout
		{
			get
			{
				return EnumMapper.ToLibraryPageLayout(this.document.Engine.owu().__n40a09c4caf0291555a46fd4d());
			}
			set
			{
				this.document.Engine.owu().__n15f47471c3a53f33a0a6e8b4(EnumMapper.FromLibraryPageLayout(value));
			}
		}
	}
}
