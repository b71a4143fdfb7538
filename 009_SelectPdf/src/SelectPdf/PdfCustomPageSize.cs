/*
 * Holds a page width and height, with ready-made instances for common paper sizes and a default
 * constructor that copies A4. The static fields are shared objects, and readonly fixes only the
 * reference. Setting Width or Height on one of them therefore changes it for every user, including
 * later calls to the parameterless constructor. Width comes before height in every preset, so most
 * presets are portrait.
 */
using System.Diagnostics;
namespace SelectPdf
{
	public sealed class PdfCustomPageSize
	{
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private float width;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private float height;

		/// <summary>
		/// Read as PDF units of 1/72 inch, Letter gives 612 / 72 = 8.5 by 792 / 72 = 11 inches.
		/// </summary>
		public static readonly PdfCustomPageSize Letter = new PdfCustomPageSize(612f, 792f);

		public static readonly PdfCustomPageSize Note = new PdfCustomPageSize(540f, 720f);

		public static readonly PdfCustomPageSize Legal = new PdfCustomPageSize(612f, 1008f);

		public static readonly PdfCustomPageSize A0 = new PdfCustomPageSize(2380f, 3368f);

		public static readonly PdfCustomPageSize A1 = new PdfCustomPageSize(1684f, 2380f);

		public static readonly PdfCustomPageSize A2 = new PdfCustomPageSize(1190f, 1684f);

		public static readonly PdfCustomPageSize A3 = new PdfCustomPageSize(842f, 1190f);

		public static readonly PdfCustomPageSize A4 = new PdfCustomPageSize(595f, 842f);

		/// <summary>
		/// Each A size halves the one above along its long side: A4's width 595 becomes A5's
		/// height, and 842 / 2 = 421 becomes A5's width.
		/// </summary>
		public static readonly PdfCustomPageSize A5 = new PdfCustomPageSize(421f, 595f);

		public static readonly PdfCustomPageSize A6 = new PdfCustomPageSize(297f, 421f);

		public static readonly PdfCustomPageSize A7 = new PdfCustomPageSize(210f, 297f);

		public static readonly PdfCustomPageSize A8 = new PdfCustomPageSize(148f, 210f);

		public static readonly PdfCustomPageSize A9 = new PdfCustomPageSize(105f, 148f);

		public static readonly PdfCustomPageSize A10 = new PdfCustomPageSize(74f, 105f);

		public static readonly PdfCustomPageSize B0 = new PdfCustomPageSize(2836f, 4008f);

		public static readonly PdfCustomPageSize B1 = new PdfCustomPageSize(2004f, 2836f);

		public static readonly PdfCustomPageSize B2 = new PdfCustomPageSize(1418f, 2004f);

		public static readonly PdfCustomPageSize B3 = new PdfCustomPageSize(1002f, 1418f);

		public static readonly PdfCustomPageSize B4 = new PdfCustomPageSize(709f, 1002f);

		public static readonly PdfCustomPageSize B5 = new PdfCustomPageSize(501f, 709f);

		public static readonly PdfCustomPageSize ArchE = new PdfCustomPageSize(2592f, 3456f);

		public static readonly PdfCustomPageSize ArchD = new PdfCustomPageSize(1728f, 2592f);

		public static readonly PdfCustomPageSize ArchC = new PdfCustomPageSize(1296f, 1728f);

		public static readonly PdfCustomPageSize ArchB = new PdfCustomPageSize(864f, 1296f);

		public static readonly PdfCustomPageSize ArchA = new PdfCustomPageSize(648f, 864f);

		public static readonly PdfCustomPageSize Flsa = new PdfCustomPageSize(612f, 936f);

		public static readonly PdfCustomPageSize HalfLetter = new PdfCustomPageSize(396f, 612f);

		public static readonly PdfCustomPageSize Letter11x17 = new PdfCustomPageSize(792f, 1224f);

		/// <summary>
		/// Ledger is Letter11x17 with the two values swapped, 1224 wide by 792 high, which makes it
		/// the only landscape preset.
		/// </summary>
		public static readonly PdfCustomPageSize Ledger = new PdfCustomPageSize(1224f, 792f);

		public float Width
		{
			get
			{
				return width;
			}
			set
			{
				width = value;
			}
		}

		public float Height
		{
			get
			{
				return height;
			}
			set
			{
				height = value;
			}
		}

		public PdfCustomPageSize()
		{
			// Copies the values rather than the reference, so editing this instance leaves A4
			// unchanged; A4 is created during static initialization before any instance is built,
			// so it is not null here.
			this.Width = PdfCustomPageSize.A4.Width;
			this.Height = PdfCustomPageSize.A4.Height;
		}

		public PdfCustomPageSize(float width, float height)
		{
			this.Width = width;
			this.Height = height;
		}
	}
}
