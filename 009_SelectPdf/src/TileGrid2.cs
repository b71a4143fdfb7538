/*
 * Joins several single-area sources into one grid. The constructor checks each source against its
 * paired offset and takes the largest primary and secondary offsets as the grid's width and
 * height. It then precomputes, for each source, how many of its steps cover that size.
 * Band-indexed queries pick a source by band number and forward the call with that source's stored
 * offset, so band i always means source i and offsets[i]. The grid reports area 1 and zero limits
 * and depth, so it passes the same checks it applies to its sources and can itself be a source of
 * another grid.
 */
using System;

    /// <summary>
    /// An <see cref="ITransform"/> combining several other <see cref="ITransform"/>s into one grid.
    /// </summary>
	internal sealed class TileGrid2 : ITransform, IBounds
	{
		private int m_Twidth;
		private int m_Theight;
		private int m_Tcount;
		/// <summary>
		/// These are parallel arrays indexed by band, each with m_Tcount entries; m_Tsubpicture and
		/// m_Toffsetx hold references to the caller's arrays, not copies.
		/// </summary>
		private ITransform[] m_Tsubpicture;
		private int[] m_Toffsetx;
		private int[] m_Tsubpwidth;
		private int[] m_Tsubpheight;

        /// <summary> 
        /// Creates a new <see cref="TileGrid2"/> from the given sources.
        /// </summary>
        ///
        /// <remarks>
        /// Exceptions:
        /// 
        /// ArgumentExceptions:
        /// <list type="bullet">
        /// <item>
        /// <description>
        /// if the sources and the offsets don't have the same length
        /// </description>
        /// </item>
        /// <item>
        /// <description>
        /// if one of the sources has an area not equal to 1 or non-zero limits at its offset
        /// </description>
        /// </item>
        /// </list>
        /// </remarks>
        /// <param name="sources">
        /// The <see cref="ITransform"/>s to be composed together.
        /// </param>
        /// <param name="offsets">
        /// The offset used for each of the sources.
        /// </param>
		internal TileGrid2(ITransform[] sources, int[] offsets)
		{

			m_Tsubpicture = sources;
			m_Toffsetx = offsets;

			// The lengths are compared before the per-band arrays are allocated, so every array
			// below shares one length.
			if (m_Tsubpicture.Length != m_Toffsetx.Length)
				throw new ArgumentException("Length of sources and offsets does not match");

			m_Tcount = sources.Length;
			m_Tsubpwidth = new int[m_Tcount];
			m_Tsubpheight = new int[m_Tcount];

			for (int i = 0; i < m_Tcount; i++)
			{
                // Every source must also implement IBounds, or the cast throws
                // InvalidCastException. With an empty sources array this loop and the next do
                // nothing, and the grid is 0 by 0.
                if (sources[i].Area() != 1 || ((IBounds)sources[i]).GetSecondaryLimitFor(offsets[i]) != 0 || ((IBounds)sources[i]).GetDepthFor(offsets[i]) != 0)
                    throw new ArgumentException("each of the pictures must have exactly one band and start at (0,0)");
            }

            int w = 0;

			int h = 0;

			for (int i = 0; i < m_Tcount; i++)
			{
				IBounds element = (IBounds)sources[i];

				// Width and height are the largest primary and secondary offsets among the
				// sources; for example, primary offsets 4, 8 and 2 give a width of 8.
				if (element.GetPrimaryOffsetFor(offsets[i]) > w)
                {
                    w = element.GetPrimaryOffsetFor(offsets[i]);
                }

                if (element.GetSecondaryOffsetFor(offsets[i]) > h)
                {
                    h = element.GetSecondaryOffsetFor(offsets[i]);
                }
            }

            m_Twidth = w;
			m_Theight = h;

			for (int i = 0; i < m_Tcount; i++)
			{
				IBounds element = (IBounds)sources[i];

				// This is the integer ceiling of the grid size over this source's offset: a width
				// of 8 with offset 3 gives (8 + 3 - 1) / 3 = 10 / 3 = 3, since three steps of 3
				// reach 9 and cover 8 while two reach only 6.
				m_Tsubpwidth[i] = (w + element.GetPrimaryOffsetFor(offsets[i]) - 1) / element.GetPrimaryOffsetFor(offsets[i]);

				m_Tsubpheight[i] = (h + element.GetSecondaryOffsetFor(offsets[i]) - 1) / element.GetSecondaryOffsetFor(offsets[i]);
			}
		}

        /// <inheritdoc/>
        public int MinX
        {
            // MinX, Left and Right all report the width, and MinY, Top and Bottom report the
            // height, while Capacity, Scale, Origin, Index and Position are fixed at 0.
            get { return this.m_Twidth; }
        }

        /// <inheritdoc/>
        public int MinY
        {
            get { return this.m_Theight; }
        }

        /// <inheritdoc/>
        public int Left
        {
            get { return this.m_Twidth; }
        }

        /// <inheritdoc/>
        public int Top
        {
            get { return this.m_Theight; }
        }

        /// <inheritdoc/>
        public int Right
        {
            get { return this.m_Twidth; }
        }

        /// <inheritdoc/>
        public int Bottom
        {
            get { return this.m_Theight; }
        }

        /// <inheritdoc/>
        public int Depth
        {
            // Depth is the number of sources, with one band per source.
            get { return this.m_Tcount; }
        }

        /// <inheritdoc/>
        public int Capacity
        {
            get { return 0; }
        }

        /// <inheritdoc/>
        public int Scale
        {
            get { return 0; }
        }

        /// <inheritdoc/>
        public int Origin
        {
            get { return 0; }
        }

        /// <inheritdoc/>
        public int Index
        {
            get { return 0; }
        }

        /// <inheritdoc/>
        public int Position
        {
            get { return 0; }
        }

        /// <inheritdoc/>
        public int GetFirstValueFor(int index)
        {
            // Returns the ceiling count computed in the constructor for that band; an index
            // outside 0 to Depth - 1 throws IndexOutOfRangeException.
            return this.m_Tsubpwidth[index];
        }

        /// <inheritdoc/>
        public int GetSecondValueFor(int index)
        {
            return this.m_Tsubpheight[index];
        }

        /// <inheritdoc/>
        public int GetFirstValueAt(int s, int b)
        {
            // Band b selects both the source and its stored offset, and s is passed through
            // unchanged.
            return ((IBounds)this.m_Tsubpicture[b]).GetFirstValueAt(s, this.m_Toffsetx[b]);
        }

        /// <inheritdoc/>
        public int GetSecondValueAt(int s, int b)
        {
            return ((IBounds)this.m_Tsubpicture[b]).GetSecondValueAt(s, this.m_Toffsetx[b]);
        }

        /// <inheritdoc/>
        public int GetPrimaryOffsetFor(int band)
        {
            return ((IBounds)this.m_Tsubpicture[band]).GetPrimaryOffsetFor(this.m_Toffsetx[band]);
        }

        /// <inheritdoc/>
        public int GetSecondaryOffsetFor(int band)
        {
            return ((IBounds)this.m_Tsubpicture[band]).GetSecondaryOffsetFor(this.m_Toffsetx[band]);
        }

        /// <inheritdoc/>
        public int ComputeLimit(int band)
        {
            return ((IBounds)this.m_Tsubpicture[band]).ComputeLimit(this.m_Toffsetx[band]);
        }

        /// <inheritdoc/>
        public int Rotate(int band)
        {
            return this.m_Tsubpicture[band].Rotate(this.m_Toffsetx[band]);
        }

        /// <inheritdoc/>
        public PixelFormat2 CombineState(PixelFormat2 dest, int band)
        {
            return this.m_Tsubpicture[band].CombineState(dest, this.m_Toffsetx[band]);
        }

        /// <inheritdoc/>
        public PixelFormat2 MergeState(PixelFormat2 dest, int band)
        {
            return this.m_Tsubpicture[band].MergeState(dest, this.m_Toffsetx[band]);
        }

        /// <inheritdoc/>
        public void SetPrimaryOffsetAt(int a, int c)
        {
            // Only the pair (0, 0) is accepted; any other pair throws ArgumentException and no
            // state changes.
            if (a != 0 || c != 0)
                throw new ArgumentException();
        }

        /// <inheritdoc/>
        public void Normalize()
        {
            throw new Exception();
        }

        /// <inheritdoc/>
        public IntPoint ResetPoint(IntPoint point)
        {
            // A non-null point is modified in place and returned, so the caller's object changes;
            // a null argument gets a fresh point instead.
            if (point != null)
            {
                point.X = 0;
                point.Y = 0;
            }
            else
                point = new IntPoint(0, 0);

            return point;
        }

        /// <inheritdoc/>
        public int GetSecondaryLimitFor(int band)
        {
            return 0;
        }

        /// <inheritdoc/>
        public int GetDepthFor(int band)
        {
            return 0;
        }

        /// <inheritdoc/>
        public IntPoint SetPoint(IntPoint point)
        {
            if (point != null)
            {
                point.X = 1;
                point.Y = 1;
            }
            else
                point = new IntPoint(1, 1);

            return point;
        }

        /// <inheritdoc/>
        public int Area()
        {
            return 1;
        }

        /// <inheritdoc/>
        public override string ToString()
        {
            string ret = "Size: " + this.m_Twidth + " x " + this.m_Theight;

            for (int i = 0; i < this.m_Tcount; i++)
            {
                // Each source appears on its own line after its band number, using that source's
                // own ToString.
                ret += "\n" + i + ": " + this.m_Tsubpicture[i];
            }

            return ret;
        }
	}
