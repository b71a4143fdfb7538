/*
 * Holds the page number and the position and size of a text item as plain settable values.
 */
using System.Diagnostics;

namespace SelectPdf
{
	public class TextPosition
	{
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int pageNumber;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private float x;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private float y;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private float width;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private float height;

		public TextPosition()
		{
			pageNumber = 0;
			x = 0.0f;
			y = 0.0f;
			width = 0.0f;
			height = 0.0f;
		}

		/// <summary>
		/// Copies PageIndex into pageNumber unchanged, with no renumbering.
		/// </summary>
		internal TextPosition(TextPositionInfo info)
		{
			pageNumber = info.PageIndex;
			x = info.XPos;
			y = info.YPos;
			width = info.Width;
			height = info.Height;
		}

		public int PageNumber
		{
			get { return pageNumber; }
			set { pageNumber = value; }
		}

		public float X
		{
			get { return x; }
			set { x = value; }
		}

		public float Y
		{
			get { return y; }
			set { y = value; }
		}

		public float Width
		{
			get { return width; }
			set { width = value; }
		}

		public float Height
		{
			get { return height; }
			set { height = value; }
		}
	}
}
