/*
 * Replays EMF drawing and state records onto a GDI+ drawing source, and also passes some of them
 * to the native device context. Each handler either reads a fixed record structure from an
 * unmanaged address or parses a raw byte payload. It then converts logical coordinates to device
 * space and either appends the geometry to the device context's open path or draws it with the
 * current pen or brush. Before each visible draw, a handler computes bounds and skips the draw
 * when those bounds fall in an excluded area. Otherwise it passes the matching layout nodes and
 * cells to ReleaseSegments and ReleaseBlocks, and calls both with null after drawing. Records for
 * colors, modes, pens, transforms and clipping change state rather than draw.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Runtime.InteropServices;
using System.Security;

/// <summary>
/// Metafile conversion
/// </summary>
internal sealed partial class EmfRecordPlayer : MetafileRenderer
{
	/// <summary>
	/// Replays a polyline-to record. The record's points go to the native PolylineTo, which starts
	/// at the native current position and advances it. The same points, with the current position
	/// prepended, are then added to the open path or stroked with the selected pen. When no path is
	/// open and no pen is selected, nothing is drawn.
	/// </summary>
	[SecuritySafeCritical]
	private void PlayPolyline2(nint address)
	{
		PolyPointsRecord record = new PolyPointsRecord();
		// ReadStructureFields fills the preallocated record from unmanaged memory, and its result
		// is cast back to the record type.
		record = (PolyPointsRecord)ReadStructureFields(address, record);

		PointF[] recordPoints = ToPointFArray(record.apts);

		// The current position becomes the first vertex. Starting at (0,0) with record points
		// (10,10) and (20,20), the stroke runs (0,0)-(10,10)-(20,20).
		PointF[] points = PrependCurrentPoint(recordPoints);

		// The native call receives only the record's own points, because PolylineTo itself begins
		// at the native current position.
		PackedPoint2[] devicePoints = ToDevicePoints(record.apts);

		GdiNative.PolylineTo(GetDeviceContext().GetHandle(), devicePoints, record.cpts);

		if (GetDeviceContext().IsInPath() == true)
		{
			GetDeviceContext().GetPath().AddLines(points);
		}
		else
		{
			if (GetDeviceContext().GetPen() != null)
			{
				// Minimums start at MaxValue and maximums at MinValue, so the first point sets
				// both. For example, (0,0), (10,5) and (4,20) yield bounds with X 0, Y 0, width 10
				// and height 20.
				float mnX = float.MaxValue;
				float mxX = float.MinValue;
				float mnY = float.MaxValue;
				float mxY = float.MinValue;
				foreach (PointF p in points)
				{
					if (p.Y < mnY)
					{
						mnY = p.Y;
					}
					if (p.X < mnX)
					{
						mnX = p.X;
					}
					if (p.Y > mxY)
					{
						mxY = p.Y;
					}
					if (p.X > mxX)
					{
						mxX = p.X;
					}
				}
				RectangleF bounds = new RectangleF(mnX, mnY, mxX - mnX, mxY - mnY);

				bool excluded = false;
				// The Y value is shifted by the top offset before every lookup against excluded
				// areas, layout nodes and cells. A shape whose bounds are contained in an excluded
				// area is not drawn at all.
				if (renderContext.GetExcludedAreas().GetCount() > 0)
				{
					excluded = renderContext.GetExcludedAreas().Contains(bounds.X, renderContext.GetTopOffset() + bounds.Y, bounds.Width, bounds.Height);
				}
				if (excluded == false)
				{
					// Only the vertical extent is needed here, because FindNodes is queried by
					// offset Y, page number and height.
					if (clipEnabled)
					{
						// compute absolute boundary of vertices
						float y = float.MaxValue;
						float yy = float.MinValue;
						foreach (PointF p in points)
						{
							if (p.Y < y)
							{
								y = p.Y;
							}
							if (p.Y > yy)
							{
								yy = p.Y;
							}
						}
						float _height = yy - y;
						LayoutNode[] nodes = renderContext.GetLayoutTree().FindNodes(renderContext.GetTopOffset() + y, renderContext.GetPage().Number, _height);
						// The matching nodes are handed over just before the draw and cleared with
						// null just after it. Any new draw call added here should keep this
						// bracketing.
						ReleaseSegments(nodes);
					}

					if (renderContext.GetCellMap().GetCount() > 0)
					{
						ViewportCell[] cells = renderContext.GetCellMap().FindCells(renderContext.GetPage().Number, bounds.X, renderContext.GetTopOffset() + bounds.Y, bounds.Width, bounds.Height);
						ReleaseBlocks(cells);
					}

					GetSource().DrawLines(GetDeviceContext().GetPen(), points);

					if (clipEnabled)
					{
						ReleaseSegments(null);
					}
					ReleaseBlocks(null);
				}
			}
		}
	}


	/// <summary>
	/// Parses a poly-polyline payload: a bounds rectangle, the polygon count, the total point
	/// count, one length per polygon, and then every point. Points are read in compact form when
	/// compact is set. Each polygon becomes a closed figure of one GraphicsPath that uses the
	/// current fill mode, and the path is then added to the open path or stroked.
	/// </summary>
	private void PlayPolyPath(byte[] data, bool compact)
	{
		if (data == null)
		{
			throw new Exception(StringResolver.Decode(-75905950));
		}

		int delta = 0;
		int elementSize = MetafileRenderer.IntSize;

		// ReadViewport consumes the leading bounds rectangle and advances delta; its value is not
		// kept here.
		ReadViewport(data, ref delta);

		int polyCount = BitConverter.ToInt32(data, delta);
		delta = delta + elementSize;

		int cpts = BitConverter.ToInt32(data, delta);
		delta = delta + elementSize;

		// The polygon count is clamped to zero when negative and to the number of IntSize entries
		// left in the buffer. With IntSize 4, 100 bytes remaining and a count of 50, the count
		// becomes 25.
		polyCount = Math.Max(0, Math.Min(polyCount, (data.Length - delta) / elementSize));

		int[] polyLengths = ReadInt32Array(data, polyCount, ref delta);

		PointF[] allPoints = ReadPointArray(data, cpts, ref delta, compact);

		int pointCount = 0;

		GraphicsPath path = new GraphicsPath(GetDeviceContext().GetFillMode());

		// Guards against ReadInt32Array returning fewer lengths than were requested.
		int availableCount = Math.Min(polyCount, polyLengths.Length);
		for (int polyIndex = 0; polyIndex < availableCount; polyIndex++)
		{
			// Each polygon takes the next polyLength points from the shared array, capped at the
			// points left. With 10 points and lengths 4, 4, 4, the third polygon gets 2 points and
			// any later polygon gets none.
			int polyLength = Math.Max(0, Math.Min(polyLengths[polyIndex], allPoints.Length - pointCount));

			PointF[] polyPoints = new PointF[polyLength];

			int polyPointIndex = 0;
			for (int i = pointCount; i < pointCount + polyLength; i++)
			{
				PointF p = allPoints[i];
				polyPoints[polyPointIndex] = p;
				polyPointIndex++;
			}

			// pointCount is the running start index of the next polygon inside allPoints.
			pointCount += polyPointIndex;

			// Figures are built only when a pen is selected. Without a pen the path stays empty,
			// and an open path receives no figures from this record.
			if (GetDeviceContext().GetPen() != null)
			{
				path.AddLines(polyPoints);
				// CloseFigure joins each polygon's last point to its first and keeps separate
				// polygons from being connected by a stray line.
				path.CloseFigure();
			}
		}

		if (GetDeviceContext().IsInPath() == true)
		{
			GetDeviceContext().GetPath().AddPath(path, false);
		}
		else
		{
			if (GetDeviceContext().GetPen() != null)
			{
				// Bounds are measured after applying the Graphics transform.
				RectangleF bounds = path.GetBounds(GetGraphics().Transform);
				bool excluded = false;
				if (renderContext.GetExcludedAreas().GetCount() > 0)
				{
					excluded = renderContext.GetExcludedAreas().Contains(bounds.X, renderContext.GetTopOffset() + bounds.Y, bounds.Width, bounds.Height);
				}
				if (excluded == false)
				{
					if (clipEnabled)
					{
						RectangleF pathBounds = path.GetBounds(GetGraphics().Transform);
						LayoutNode[] nodes = renderContext.GetLayoutTree().FindNodes(renderContext.GetTopOffset() + pathBounds.Y, renderContext.GetPage().Number, pathBounds.Height);
						ReleaseSegments(nodes);
					}

					if (renderContext.GetCellMap().GetCount() > 0)
					{
						ViewportCell[] cells = renderContext.GetCellMap().FindCells(renderContext.GetPage().Number, bounds.X, renderContext.GetTopOffset() + bounds.Y, bounds.Width, bounds.Height);
						ReleaseBlocks(cells);
					}

					GetSource().DrawPath(GetDeviceContext().GetPen(), path);

					if (clipEnabled)
					{
						ReleaseSegments(null);
					}
					ReleaseBlocks(null);
				}
			}
		}
		// The temporary path is disposed on every branch, after it has been appended or drawn.
		path.Dispose();
	}

	/// <summary>
	/// Converts the record's viewport origin to device units and moves the drawing source's origin
	/// there.
	/// </summary>
	private void PlaySetViewportOrg2(nint address)
	{
		Type recordType = typeof(SetViewportOrgRecord);
		SetViewportOrgRecord record = (SetViewportOrgRecord)ReadStructure(address, recordType);

		float x = ToDeviceX((float)record.ptlOffset.x);
		float y = ToDeviceY((float)record.ptlOffset.y);

		GetSource().SetOrigin(x, y);
	}

	/// <summary>
	/// Intersects the clip with the record's rectangle after truncating it to integers. For
	/// example, (1.7, 2.9, 10.6, 5.2) becomes (1, 2, 10, 5).
	/// </summary>
	private void PlayIntersectClipRect(nint address)
	{
		Type recordType = typeof(ClipRectRecord);
		ClipRectRecord record = (ClipRectRecord)ReadStructure(address, recordType);

		RectangleF clipRect = ToDeviceRectangle((RectangleF)record.rclClip);

		GetSource().IntersectClip(Rectangle.Truncate(clipRect));
	}

	/// <summary>
	/// Works like the integer variant but keeps the fractional device rectangle when intersecting
	/// the clip.
	/// </summary>
	private void PlayExtIntersectClipRect(nint address)
	{
		Type recordType = typeof(ClipRectRecord);
		ClipRectRecord record = (ClipRectRecord)ReadStructure(address, recordType);

		RectangleF clipRect = ToDeviceRectangle((RectangleF)record.rclClip);
		GetSource().IntersectClip(clipRect);
	}

	/// <summary>
	/// Parses a poly-draw payload: bounds, point count, points, and then one type byte per point
	/// directly after the points. Each type byte is translated to GDI+ PathPointType flags so that
	/// the lines, Béziers and closures can be rebuilt as a GraphicsPath.
	/// </summary>
	private void PlayPolyDraw(byte[] data, bool compact)
	{
		if (data == null)
		{
			throw new Exception(StringResolver.Decode(-75905981));
		}

		int elementSize = MetafileRenderer.IntSize;
		int delta = 0;

		ReadViewport(data, ref delta);

		int cpts = BitConverter.ToInt32(data, delta);
		delta = delta + elementSize;

		PointF[] points = ReadPointArray(data, cpts, ref delta, compact);
		// The number of type bytes read is capped by the bytes remaining after the points. For
		// example, 5 points with only 3 bytes left yields 3 types.
		int count = Math.Min(points.Length, data.Length - delta);

		GetDeviceContext().GetCurrentPosition();

		byte[] types = new byte[count];
		for (int i = 0; i < count; i++)
		{
			PathPointKind kind = (PathPointKind)data[delta + i];
			PathPointType pointType = PathPointType.Start;

			// see http://msdn.microsoft.com/en-us/library/windows/desktop/dd145005(v=vs.85).aspx
			if (kind == PathPointKind.PT_MOVETO)
			{
				// A move-to maps to Start, which begins a new figure.
				pointType = PathPointType.Start;
			}
			else
			{
				// Any other byte starts from Start (0) and ORs in flags: bit 1 closes the subpath,
				// bit 2 marks a line and bit 4 marks a Bézier. A byte of 3 therefore becomes Line
				// plus CloseSubpath.
				if (((byte)kind & (byte)1) > 0) pointType |= PathPointType.CloseSubpath;
				if (((byte)kind & (byte)2) > 0) pointType |= PathPointType.Line;
				if (((byte)kind & (byte)4) > 0) pointType |= PathPointType.Bezier;
			}

			types[i] = (byte)pointType;
		}

		GraphicsPath path = new GraphicsPath(points, types);
		// eat last point to maintain figures
		if (count > 1)
		{
			// A final Start point would open a figure holding a single point. The path is rebuilt
			// from the first count - 1 points and types to drop it.
			if (types[count - 1] == (byte)0)
			{
				// regenerate path
				PointF[] trimmedPoints = new PointF[count - 1];
				byte[] trimmedTypes = new byte[count - 1];
				for (int i = 0; i < count - 1; i++)
				{
					trimmedPoints[i] = points[i];
					trimmedTypes[i] = types[i];
				}
				path.Dispose();
				path = new GraphicsPath(trimmedPoints, trimmedTypes);
			}
		}
		// The fill mode is set after any rebuild so that it applies to the path that is finally
		// used.
		path.FillMode = GetDeviceContext().GetFillMode();

		if (GetDeviceContext().IsInPath() == true)
		{
			GetDeviceContext().GetPath().AddPath(path, false);
		}
		else
		{
			if (GetDeviceContext().GetPen() != null)
			{
				RectangleF bounds = path.GetBounds(GetGraphics().Transform);
				bool excluded = false;
				if (renderContext.GetExcludedAreas().GetCount() > 0)
				{
					excluded = renderContext.GetExcludedAreas().Contains(bounds.X, renderContext.GetTopOffset() + bounds.Y, bounds.Width, bounds.Height);
				}
				if (excluded == false)
				{
					if (clipEnabled)
					{
						RectangleF pathBounds = path.GetBounds(GetGraphics().Transform);
						LayoutNode[] nodes = renderContext.GetLayoutTree().FindNodes(renderContext.GetTopOffset() + pathBounds.Y, renderContext.GetPage().Number, pathBounds.Height);
						ReleaseSegments(nodes);
					}

					if (renderContext.GetCellMap().GetCount() > 0)
					{
						ViewportCell[] cells = renderContext.GetCellMap().FindCells(renderContext.GetPage().Number, bounds.X, renderContext.GetTopOffset() + bounds.Y, bounds.Width, bounds.Height);
						ReleaseBlocks(cells);
					}

					GetSource().DrawPath(GetDeviceContext().GetPen(), path);

					if (clipEnabled)
					{
						ReleaseSegments(null);
					}
					ReleaseBlocks(null);
				}
			}
		}
		path.Dispose();
	}

	/// <summary>
	/// Stores the record's arc direction on the device context; nothing is drawn.
	/// </summary>
	private void PlaySetArcDirection(nint address)
	{
		Type recordType = typeof(ArcDirectionInfo);
		ArcDirection direction = (ArcDirection)((ArcDirectionInfo)ReadStructure(address, recordType)).iArcDirection;

		GetDeviceContext().SetArcDirection(direction);
	}

	/// <summary>
	/// Flattens curves in the open path into line segments in place. When no path exists, this does
	/// nothing.
	/// </summary>
	private void PlayFlattenPath(nint address)
	{
		if (GetDeviceContext().GetPath() != null)
		{
			GetDeviceContext().GetPath().Flatten();
		}
	}

	/// <summary>
	/// Replaces the open path with the outline the current pen would stroke. Both a path and a pen
	/// are required.
	/// </summary>
	private void PlayWidenPath(nint address)
	{
		if (GetDeviceContext().GetPath() != null && GetDeviceContext().GetPen() != null)
		{
			GetDeviceContext().GetPath().Widen(GetDeviceContext().GetPen());
		}
	}

	/// <summary>
	/// Builds a region from the rectangles that follow the record header, converting each one to
	/// device space and uniting it with the rest. The region is then filled with the brush stored
	/// in the object table at the record's brush index.
	/// </summary>
	[SecuritySafeCritical]
	private void PlayFillRegion(byte[] data, nint address)
	{
		if (data == null)
		{
			throw new Exception(StringResolver.Decode(-75906046));
		}

		Type recordType = typeof(FillRegionRecord);
		FillRegionRecord record = (FillRegionRecord)ReadStructure(address, recordType);

		int offset = Marshal.SizeOf(recordType);
		int rectCount = record.RgnData.rdh.nCount;
		// The byte budget is rectCount × 4 ints, capped at the bytes present after the header. The
		// loop steps by rectSize while each ReadViewport advances offset past one rectangle.
		int length = Math.Min(rectCount * MetafileRenderer.IntSize * 4, data.Length - offset);
		int rectSize = Marshal.SizeOf(typeof(GlyphBounds));

		// The region starts empty, so after the union it covers only the listed rectangles.
		Region region = new Region(Rectangle.Empty);
		for (int i = 0; i < length; i += rectSize)
		{
			RectangleF rect = (RectangleF)ReadViewport(data, ref offset);
			rect = ToDeviceRectangle(rect);
			region.Union(rect);
		}

		int brushId = record.ihBrush;
		// An object-table entry that is not a Brush yields null, and the fill is skipped.
		Brush brush = GetDeviceContext().GetObjectTable().GetEntries()[brushId] as Brush;
		if (brush != null)
		{
			// Region bounds are measured with the current Graphics.
			RectangleF bounds = region.GetBounds(GetGraphics());
			bool excluded = false;
			if (renderContext.GetExcludedAreas().GetCount() > 0)
			{
				excluded = renderContext.GetExcludedAreas().Contains(bounds.X, renderContext.GetTopOffset() + bounds.Y, bounds.Width, bounds.Height);
			}
			if (excluded == false)
			{
				if (clipEnabled)
				{
					RectangleF regionBounds = region.GetBounds(GetGraphics());
					LayoutNode[] nodes = renderContext.GetLayoutTree().FindNodes(renderContext.GetTopOffset() + regionBounds.Y, renderContext.GetPage().Number, regionBounds.Height);
					ReleaseSegments(nodes);
				}

				if (renderContext.GetCellMap().GetCount() > 0)
				{
					ViewportCell[] cells = renderContext.GetCellMap().FindCells(renderContext.GetPage().Number, bounds.X, renderContext.GetTopOffset() + bounds.Y, bounds.Width, bounds.Height);
					ReleaseBlocks(cells);
				}

				GetSource().FillRegion(brush, region);

				if (clipEnabled)
				{
					ReleaseSegments(null);
				}
				ReleaseBlocks(null);
			}
		}
		region.Dispose();
	}

	[SecuritySafeCritical]
	private void PlayPaintRegion(byte[] data, nint address)
	{
		if (data == null)
		{
			throw new Exception(StringResolver.Decode(-75906046));
		}

		Type recordType = typeof(PaintRegionRecord);
		PaintRegionRecord record = (PaintRegionRecord)ReadStructure(address, recordType);

		int offset = Marshal.SizeOf(recordType);
		int rectCount = record.RgnData.rdh.nCount;
		int length = Math.Min(rectCount * MetafileRenderer.IntSize * 4, data.Length - offset);
		int rectSize = Marshal.SizeOf(typeof(GlyphBounds));

		Region region = new Region(Rectangle.Empty);
		for (int i = 0; i < length; i += rectSize)
		{
			RectangleF rect = (RectangleF)ReadViewport(data, ref offset);
			rect = ToDeviceRectangle(rect);
			region.Union(rect);
		}

		if (GetDeviceContext().GetBrush() != null)
		{
			RectangleF bounds = region.GetBounds(GetGraphics());
			bool excluded = false;
			if (renderContext.GetExcludedAreas().GetCount() > 0)
			{
				excluded = renderContext.GetExcludedAreas().Contains(bounds.X, renderContext.GetTopOffset() + bounds.Y, bounds.Width, bounds.Height);
			}
			if (excluded == false)
			{
				if (clipEnabled)
				{
					RectangleF regionBounds = region.GetBounds(GetGraphics());
					LayoutNode[] nodes = renderContext.GetLayoutTree().FindNodes(renderContext.GetTopOffset() + regionBounds.Y, renderContext.GetPage().Number, regionBounds.Height);
					ReleaseSegments(nodes);
				}

				if (renderContext.GetCellMap().GetCount() > 0)
				{
					ViewportCell[] cells = renderContext.GetCellMap().FindCells(renderContext.GetPage().Number, bounds.X, renderContext.GetTopOffset() + bounds.Y, bounds.Width, bounds.Height);
					ReleaseBlocks(cells);
				}

				GetSource().FillRegion(GetDeviceContext().GetBrush(), region);

				if (clipEnabled)
				{
					ReleaseSegments(null);
				}
				ReleaseBlocks(null);
			}
		}
		region.Dispose();
	}

	[SecuritySafeCritical]
	private void PlayExtCreateRegion(byte[] data, nint address)
	{
		if (data == null)
		{
			throw new Exception(StringResolver.Decode(-75601892));
		}

		Type recordType = typeof(ExtCreateRegionRecord);
		int headerSize = Marshal.SizeOf(recordType);
		bool resetClip = data.Length < headerSize;
		ClipMode resetMode = ClipMode.RGN_COPY;

		if (!resetClip)
		{
			ExtCreateRegionRecord record = (ExtCreateRegionRecord)ReadStructure(address, recordType);
			ClipBounds = RectangleF.Empty;
			if (record.cbRgnData > 0)
			{
				int rectCount = record.RgnData.rdh.nCount;
				int offset = headerSize;
				int length = Math.Min(rectCount * MetafileRenderer.IntSize * 4, data.Length - offset);
				int rectSize = Marshal.SizeOf(typeof(GlyphBounds));

				Region region = new Region(Rectangle.Empty);
				for (int i = 0; i < length; i += rectSize)
				{
					RectangleF rect = (RectangleF)ReadViewport(data, ref offset);
					rect = ToDeviceRectangle(rect);
					region.Union(rect);
					ClipBounds = rect;
				}

				ClipMode regionMode = (ClipMode)record.iMode;
				// Copy maps to Replace; every other mode is cast numerically to CombineMode.
				CombineMode combineMode = regionMode == ClipMode.RGN_COPY ? CombineMode.Replace : (CombineMode)regionMode;
				// A region listing more than 256 rectangles is built but not applied, so the clip
				// stays unchanged.
				if (rectCount <= 256)
				{
					GetSource().SetClip(region, combineMode);
				}
				region.Dispose();
			}
			else
			{
				resetMode = (ClipMode)record.iMode;
				resetClip = true;
			}
		}

		if (resetClip && resetMode == ClipMode.RGN_COPY)
		{
			// A default Region is infinite, so replacing the clip with it removes clipping.
			Region region = new Region();
			GetSource().SetClip(region, CombineMode.Replace);
			region.Dispose();
		}
	}

	[SecuritySafeCritical]
	private void PlayCombineRegions(byte[] data, nint address)
	{
		if (data == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75601892));
		}

		Type recordType = typeof(ExtCreateRegionRecord);
		ExtCreateRegionRecord record = (ExtCreateRegionRecord)ReadStructure(address, recordType);
		int headerSize = Marshal.SizeOf(recordType);

		ClipBounds = RectangleF.Empty;
		if (record.cbRgnData > 0)
		{
			int rectCount = record.RgnData.rdh.nCount;
			int offset = headerSize;
			int length = Math.Min(rectCount * MetafileRenderer.IntSize * 4, data.Length - offset);
			int rectSize = Marshal.SizeOf(typeof(GlyphBounds));

			Region region = new Region(Rectangle.Empty);
			for (int i = 0; i < length; i += rectSize)
			{
				RectangleF rect = (RectangleF)ReadViewport(data, ref offset);
				rect = ToDeviceRectangle(rect);
				// ClipBounds is overwritten on each pass and ends as the last rectangle.
				ClipBounds = rect;
				switch ((ClipMode)record.iMode)
				{
					case ClipMode.RGN_AND:
						region.Intersect(rect);
						break;
					case ClipMode.RGN_OR:
						region.Union(rect);
						break;
					case ClipMode.RGN_XOR:
						region.Xor(rect);
						break;
					case ClipMode.RGN_DIFF:
						region.Exclude(rect);
						break;
					case ClipMode.RGN_COPY:
						region = new Region(rect);
						break;
				}
			}

			ClipMode regionMode = (ClipMode)record.iMode;
			CombineMode combineMode = regionMode == ClipMode.RGN_COPY ? CombineMode.Replace : (CombineMode)regionMode;
			GetSource().SetClip(region, combineMode);
			region.Dispose();
		}
	}

	[SecuritySafeCritical]
	private void PlaySetBkMode(nint address)
	{
		Type recordType = typeof(ModeInfo);
		ModeInfo record = (ModeInfo)ReadStructure(address, recordType);

		GdiNative.SetBkMode(GetDeviceContext().GetHandle(), record.iMode);
	}

	/// <summary>
	/// Stores the record's raster operation as the device context's draw mode.
	/// </summary>
	private void PlaySetRop2(nint address)
	{
		Type recordType = typeof(ModeInfo);
		DrawMode mode = (DrawMode)((ModeInfo)ReadStructure(address, recordType)).iMode;

		GetDeviceContext().SetDrawMode(mode);
	}

	/// <summary>
	/// Converts the record's COLORREF with ColorFromRgb and stores it as the text color.
	/// </summary>
	private void PlaySetTextColor(nint address)
	{
		Type recordType = typeof(ColorRefHolder);
		Color color = ColorFromRgb(((ColorRefHolder)ReadStructure(address, recordType)).crColor);

		GetDeviceContext().SetTextColor(color);
	}

	/// <summary>
	/// Converts the record's COLORREF with ColorFromRgb and stores it as the background color.
	/// </summary>
	private void PlaySetBkColor(nint address)
	{
		Type recordType = typeof(ColorRefHolder);
		Color color = ColorFromRgb(((ColorRefHolder)ReadStructure(address, recordType)).crColor);

		GetDeviceContext().SetBackgroundColor(color);
	}

	[SecuritySafeCritical]
	private void PlaySetWorldTransform(nint address)
	{
		Type recordType = typeof(TransformHolder2);
		TransformHolder2 record = (TransformHolder2)ReadStructure(address, recordType);

		EnsureAdvancedGraphicsMode();

		MetafileRenderer.HandleLastError(GdiNative.SetWorldTransform(GetDeviceContext().GetHandle(), ref record.xform));
	}

	/// <summary>
	/// Creates a GDI+ pen from a logical-pen record and stores it in the object table under the
	/// record's pen index.
	/// </summary>
	private void PlayCreatePen2(nint address)
	{
		Type recordType = typeof(PenRecord);
		PenRecord record = (PenRecord)ReadStructure(address, recordType);

		Pen pen = new Pen(ColorFromRgb(record.lopn.lopnColor));

		Point size = (Point)record.lopn.lopnWidth;
		// A zero width becomes a 1-unit pen. Otherwise only the X of the width point is converted
		// to device units.
		if (size.IsEmpty)
		{
			pen.Width = 1f;
		}
		else
		{
			pen.Width = DeviceWidth((float)size.X);
		}
		// 6 = PS_INSIDEFRAME
		if (record.lopn.lopnStyle != 6u)
			pen.DashStyle = (DashStyle)(int)record.lopn.lopnStyle;
		int id = record.ihPen;
		GetDeviceContext().GetObjectTable().Store(pen, id);
	}

	[SecuritySafeCritical]
	private void PlayArc(nint address)
	{
		Type recordType = typeof(ArcRecord2);
		ArcRecord2 record = (ArcRecord2)ReadStructure(address, recordType);

		int radius = record.nRadius;
		RectangleF innerRect = RectangleF.Empty;

		// The arc's bounding square is centered on the record's center. For example, center
		// (50,50) with radius 10 gives (40, 40, 20, 20) before device conversion.
		innerRect.X = record.ptlCenter.x - radius;
		innerRect.Y = record.ptlCenter.y - radius;
		innerRect.Width = 2 * radius;
		innerRect.Height = 2 * radius;

		PointF startPoint = GetDeviceContext().GetCurrentPosition();
		MetafileRenderer.HandleLastError(GdiNative.AngleArc(GetDeviceContext().GetHandle(), record.ptlCenter.x, record.ptlCenter.y, record.nRadius, record.eStartAngle, record.eSweepAngle));
		PointF endPoint = GetDeviceContext().GetCurrentPosition();

		// The angles are negated because GDI measures counterclockwise, while GDI+ arcs run
		// clockwise on a downward Y axis.
		float eStartAngle = -record.eStartAngle;
		float eSweepAngle = -record.eSweepAngle;

		innerRect = ToDeviceRectangle(innerRect);
		startPoint = ToDevicePoint(startPoint);
		endPoint = ToDevicePoint(endPoint);

		if (GetDeviceContext().IsInPath() == true)
		{
			GetDeviceContext().GetPath().AddLine(startPoint, endPoint);
			GetDeviceContext().GetPath().AddArc(innerRect, eStartAngle, eSweepAngle);
		}
		else if (GetDeviceContext().GetPen() != null)
		{
			PointF[] linePoints = new PointF[] { startPoint, endPoint };

			float mnX = float.MaxValue;
			float mxX = 0;
			float mnY = float.MaxValue;
			float mxY = 0;
			foreach (PointF rc in linePoints)
			{
				if (rc.Y < mnY)
				{
					mnY = rc.Y;
				}
				if (rc.X < mnX)
				{
					mnX = rc.X;
				}
				if (rc.Y > mxY)
				{
					mxY = rc.Y;
				}
				if (rc.X > mxX)
				{
					mxX = rc.X;
				}
			}
			RectangleF bounds = new RectangleF(mnX, mnY, mxX - mnX, mxY - mnY);
			bool excluded = false;
			if (renderContext.GetExcludedAreas().GetCount() > 0)
			{
				excluded = renderContext.GetExcludedAreas().Contains(bounds.X, renderContext.GetTopOffset() + bounds.Y, bounds.Width, bounds.Height);
			}
			if (excluded == false)
			{
				if (clipEnabled)
				{
					// compute absolute boundary of vertices
					float y = Math.Min(startPoint.Y, endPoint.Y);
					float _height = Math.Abs(startPoint.Y - endPoint.Y);
					LayoutNode[] nodes = renderContext.GetLayoutTree().FindNodes(renderContext.GetTopOffset() + y, renderContext.GetPage().Number, _height);
					ReleaseSegments(nodes);
				}

				if (renderContext.GetCellMap().GetCount() > 0)
				{
					ViewportCell[] cells = renderContext.GetCellMap().FindCells(renderContext.GetPage().Number, bounds.X, renderContext.GetTopOffset() + bounds.Y, bounds.Width, bounds.Height);
					ReleaseBlocks(cells);
				}

				GetSource().DrawLines(GetDeviceContext().GetPen(), linePoints);

				if (clipEnabled)
				{
					ReleaseSegments(null);
				}
				ReleaseBlocks(null);
			}

			// full bounds
			bounds = innerRect;
			excluded = false;
			if (renderContext.GetExcludedAreas().GetCount() > 0)
			{
				excluded = renderContext.GetExcludedAreas().Contains(bounds.X, renderContext.GetTopOffset() + bounds.Y, bounds.Width, bounds.Height);
			}
			if (excluded == false)
			{
				if (clipEnabled)
				{
					RectangleF arcBounds = innerRect;
					LayoutNode[] nodes = renderContext.GetLayoutTree().FindNodes(renderContext.GetTopOffset() + arcBounds.Y, renderContext.GetPage().Number, arcBounds.Height);
					ReleaseSegments(nodes);
				}

				if (renderContext.GetCellMap().GetCount() > 0)
				{
					ViewportCell[] cells = renderContext.GetCellMap().FindCells(renderContext.GetPage().Number, bounds.X, renderContext.GetTopOffset() + bounds.Y, bounds.Width, bounds.Height);
					ReleaseBlocks(cells);
				}

				GetSource().DrawArc(GetDeviceContext().GetPen(), innerRect, eStartAngle, eSweepAngle);

				if (clipEnabled)
				{
					ReleaseSegments(null);
				}
				ReleaseBlocks(null);
			}
		}
		GdiNative.AngleArc(GetDeviceContext().GetHandle(), record.ptlCenter.x, record.ptlCenter.y, radius, record.eStartAngle, record.eSweepAngle);
	}

	/// <summary>
	/// Replays an ellipse record using the record's box converted to device space. Inside a path,
	/// the ellipse is appended. Otherwise it is filled with the selected brush and then outlined
	/// with the selected pen, and each step is skipped when its tool is missing. The exclusion
	/// check and the release calls run even when neither a brush nor a pen is selected.
	/// </summary>
	private void PlayEllipse(nint address)
	{
		Type recordType = typeof(BoundingBoxInfo);
		BoundingBoxInfo record = (BoundingBoxInfo)ReadStructure(address, recordType);

		RectangleF rect = ToDeviceRectangle((RectangleF)record.rclBox);
		if (GetDeviceContext().IsInPath() == true)
		{
			GetDeviceContext().GetPath().AddEllipse(rect);
		}
		else
		{
			RectangleF bounds = rect;
			bool excluded = false;
			if (renderContext.GetExcludedAreas().GetCount() > 0)
			{
				excluded = renderContext.GetExcludedAreas().Contains(bounds.X, renderContext.GetTopOffset() + bounds.Y, bounds.Width, bounds.Height);
			}
			if (excluded == false)
			{
				if (clipEnabled)
				{
					RectangleF ellipseBounds = rect;
					LayoutNode[] nodes = renderContext.GetLayoutTree().FindNodes(renderContext.GetTopOffset() + ellipseBounds.Y, renderContext.GetPage().Number, ellipseBounds.Height);
					ReleaseSegments(nodes);
				}

				if (renderContext.GetCellMap().GetCount() > 0)
				{
					ViewportCell[] cells = renderContext.GetCellMap().FindCells(renderContext.GetPage().Number, bounds.X, renderContext.GetTopOffset() + bounds.Y, bounds.Width, bounds.Height);
					ReleaseBlocks(cells);
				}

				if (GetDeviceContext().GetBrush() != null)
				{
					GetSource().FillEllipse(GetDeviceContext().GetBrush(), rect);
				}
				if (GetDeviceContext().GetPen() != null)
				{
					GetSource().DrawEllipse(GetDeviceContext().GetPen(), rect);
				}

				if (clipEnabled)
				{
					ReleaseSegments(null);
				}
				ReleaseBlocks(null);
			}
		}
	}
}
