/*
 * Stores a page width and height in points, at 72 per inch, and publishes ready-made instances for
 * common paper sizes. The presets are created once through the two-argument constructor. The
 * parameterless constructor copies the A4 preset's current values into a new instance. Width and
 * height are plain mutable fields with no validation, so zero, negative or swapped values are kept
 * as given.
 */
using System.Diagnostics;

namespace SelectPdf
{
	/// <summary>
	/// Utility class to define common page sizes (as width and height in points).
	/// </summary>
	public sealed class PdfCustomPageSize
	{
        #region Fields

        /// <summary>
        /// Width in points at 72 per inch; the Letter preset's 612 is 8.5 x 72, and ArchE's 2592 is
        /// 36 x 72.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float m_width;

        /// <summary>
        /// Height in points; Letter's 792 is 11 x 72, and Ledger stores Letter11x17's pair with
        /// width and height swapped, 1224 x 792, which is the landscape form.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private float m_height;

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the PdfCustomPageSize class with default values (same as A4).
        /// </summary>
		public PdfCustomPageSize()
		{
			// Copies the values rather than sharing the A4 object, so later changes to this
			// instance never touch the preset; a change made earlier to A4.Width or A4.Height
			// would be copied, however.
			m_width = A4.Width;
			m_height = A4.Height;
		}

        /// <summary>
        /// Initializes a new instance of the PdfCustomPageSize class with specific width and height.
        /// </summary>
        /// <param name="width">The width in points.</param>
        /// <param name="height">The height in points.</param>
		public PdfCustomPageSize(float width, float height)
		{
			// Values are stored as passed with no range check. Every preset is built through this
			// constructor, which keeps static initialisation from reading A4 before that field has
			// been assigned.
			m_width = width;
			m_height = height;
		}

		#endregion
        
        #region Public static fields

		/// <summary>
		/// Letter (8.5" x 11").
		/// </summary>
        public static readonly PdfCustomPageSize Letter = new PdfCustomPageSize(612, 792);

		/// <summary>
		/// Note (7.5" x 10").
		/// </summary>
        public static readonly PdfCustomPageSize Note = new PdfCustomPageSize(540, 720);

		/// <summary>
		/// Legal (8.5" x 14").
		/// </summary>
        public static readonly PdfCustomPageSize Legal = new PdfCustomPageSize(612, 1008);

		/// <summary>
		/// A0 (33.11 x 46.8 in).
		/// </summary>
        public static readonly PdfCustomPageSize A0 = new PdfCustomPageSize(2380, 3368);

		/// <summary>
		/// A1 (23.4 x 33.11 in).
		/// </summary>
        public static readonly PdfCustomPageSize A1 = new PdfCustomPageSize(1684, 2380);

		/// <summary>
		/// A2 (16.54 x 23.4 in).
		/// </summary>
        public static readonly PdfCustomPageSize A2 = new PdfCustomPageSize(1190, 1684);

		/// <summary>
		/// A3 (11.7 x 16.54 in).
		/// </summary>
        public static readonly PdfCustomPageSize A3 = new PdfCustomPageSize(842, 1190);

		/// <summary>
		/// A4 (8.3 x 11.7 in).
		/// </summary>
        public static readonly PdfCustomPageSize A4 = new PdfCustomPageSize(595, 842);

		/// <summary>
		/// A5 (5.83 x 8.3 in).
		/// </summary>
        public static readonly PdfCustomPageSize A5 = new PdfCustomPageSize(421, 595);

		/// <summary>
		/// A6 (4.13 x 5.83 in).
		/// </summary>
        public static readonly PdfCustomPageSize A6 = new PdfCustomPageSize(297, 421);

		/// <summary>
		/// A7 (2.91 x 4.13 in).
		/// </summary>
        public static readonly PdfCustomPageSize A7 = new PdfCustomPageSize(210, 297);

		/// <summary>
		/// A8 (2.05 x 2.91 in).
		/// </summary>
        public static readonly PdfCustomPageSize A8 = new PdfCustomPageSize(148, 210);

		/// <summary>
		/// A9 (1.46 x 2.05 in).
		/// </summary>
        public static readonly PdfCustomPageSize A9 = new PdfCustomPageSize(105, 148);

		/// <summary>
		/// A10 (1.02 x 1.46 in).
		/// </summary>
        public static readonly PdfCustomPageSize A10 = new PdfCustomPageSize(74, 105);

		/// <summary>
		/// B0 (39.37 x 55.67 in).
		/// </summary>
        public static readonly PdfCustomPageSize B0 = new PdfCustomPageSize(2836, 4008);

		/// <summary>
		/// B1 (27.83 x 39.37 in).
		/// </summary>
        public static readonly PdfCustomPageSize B1 = new PdfCustomPageSize(2004, 2836);

		/// <summary>
		/// B2 (19.69 x 27.83 in).
		/// </summary>
        public static readonly PdfCustomPageSize B2 = new PdfCustomPageSize(1418, 2004);

		/// <summary>
		/// B3 (13.9 x 19.69 in).
		/// </summary>
        public static readonly PdfCustomPageSize B3 = new PdfCustomPageSize(1002, 1418);

		/// <summary>
		/// B4 (9.84 x 13.9 in).
		/// </summary>
        public static readonly PdfCustomPageSize B4 = new PdfCustomPageSize(709, 1002);

		/// <summary>
		/// B5 (6.93 x 9.84 in).
		/// </summary>
        public static readonly PdfCustomPageSize B5 = new PdfCustomPageSize(501, 709);

		/// <summary>
		/// ArchE (36" x 48").
		/// </summary>
        public static readonly PdfCustomPageSize ArchE = new PdfCustomPageSize(2592, 3456);

		/// <summary>
		/// ArchD (24" x 36").
		/// </summary>
        public static readonly PdfCustomPageSize ArchD = new PdfCustomPageSize(1728, 2592);

		/// <summary>
		/// ArchC (18" x 24").
		/// </summary>
        public static readonly PdfCustomPageSize ArchC = new PdfCustomPageSize(1296, 1728);

		/// <summary>
		/// ArchB (12" x 18").
		/// </summary>
        public static readonly PdfCustomPageSize ArchB = new PdfCustomPageSize(864, 1296);

		/// <summary>
		/// ArchA (9" x 12").
		/// </summary>
        public static readonly PdfCustomPageSize ArchA = new PdfCustomPageSize(648, 864);

		/// <summary>
		/// Flsa (8.5x13).
		/// </summary>
        public static readonly PdfCustomPageSize Flsa = new PdfCustomPageSize(612, 936);

		/// <summary>
		/// HalfLetter (5.5 x 8.5).
		/// </summary>
        public static readonly PdfCustomPageSize HalfLetter = new PdfCustomPageSize(396, 612);

		/// <summary>
		/// Letter11x17 (11 x 17).
		/// </summary>
        public static readonly PdfCustomPageSize Letter11x17 = new PdfCustomPageSize(792, 1224);

		/// <summary>
		/// Ledger (17 x 11).
		/// </summary>
        public static readonly PdfCustomPageSize Ledger = new PdfCustomPageSize(1224, 792);
        
        #endregion

        #region Public properties

        /// <summary>
		/// Gets or sets the width of the page (in points, where 1 point = 1/72 inch).
		/// </summary>
		public float Width
		{
			get { return m_width; }
			// Setters work on the shared presets too: static readonly only fixes the reference, so
			// A4.Width = 600 would change A4 for all code, including the parameterless
			// constructor.
			set { m_width = value; }
		}

		/// <summary>
		/// Gets or sets the height of the page (in points, where 1 point = 1/72 inch).
		/// </summary>
		public float Height
		{
			get { return m_height; }
			// Nothing ties height to width; a landscape page is made by giving the larger value as
			// the width.
			set { m_height = value; }
		}

        #endregion
    }
}
