/// <summary>
/// Integer rectangle given by X, Y, Width and Height, plus a Tag that ToRectangle and IsZero leave
/// out.
/// </summary>
struct Bounds3
{
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		public int X;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		public int Y;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		public int Width;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		public int Height;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		public int Tag;

		public System.Drawing.Rectangle ToRectangle()
		{
				var x = this.X;

				var y = this.Y;

				var rectangle = new System.Drawing.Rectangle(x, y, this.Width, this.Height);
				return rectangle;
		}

		/// <summary>
		/// True only when X, Y, Width and Height are all zero. Tag is ignored, so an empty
		/// rectangle at 0,0 with Tag 5 still counts as zero.
		/// </summary>
		public bool IsZero()
		{

				if (this.Height != 0)
				{

						return false;
				}

				var nonZero = this.Width != 0
								|| this.X != 0;

				if (nonZero)
				{

						return false;
				}

				return this.Y == 0;
		}

		public int GetX()
		{
				var result = this.X;
				return result;
		}

		/// <summary>
		/// The result is X plus Width, so X 10 and Width 5 give 15. The int addition is unchecked
		/// by default, so very large values wrap around instead of throwing; GetBottom works the
		/// same way.
		/// </summary>
		public int GetRight()
		{
				var left = this.X;

				var result = left + this.Width;
				return result;
		}

		public int GetY()
		{
				var result = this.Y;
				return result;
		}

		public int GetBottom()
		{
				var top = this.Y;

				var result = top + this.Height;
				return result;
		}
}
