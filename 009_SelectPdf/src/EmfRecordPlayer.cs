/*
 * Plays an enhanced metafile one record at a time through a GDI+ enumeration callback. Every state
 * record is copied into a native device context held by DeviceContext, so GDI itself tracks
 * mapping, transforms, paths and clipping. Drawing records are rebuilt as GDI+ pens, brushes and
 * paths and handed to the object returned by GetSource. Pens and brushes that records create are
 * cached under the record's handle index, and later select and delete records look them up by that
 * index. Between BeginPath and EndPath, shapes are added to a GraphicsPath instead of being drawn.
 * Outside a path, each shape is drawn right away, after two region checks against the render
 * context.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.IO;
using System.Security;

/// <summary>
/// Converts a Windows Metafile object (contained in <see cref="T:System.Drawing.Image" /> object) into a sequence of PDF drawing commands.
/// </summary>
internal sealed partial class EmfRecordPlayer : MetafileRenderer
{
	/// <summary>
	/// Type of the metafile to convert.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private MetafileType metafileType;

	/// <summary>
	/// PDF graphics to convert to.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private RenderContext2 renderContext;

	/// <summary>
	/// Device context used to track the GDI state of the metafile.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private DeviceContext deviceContext = new DeviceContext();

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private SizeF pixelSize = SizeF.Empty;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private Hashtable objectTable = new Hashtable();

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private Hashtable spareTable = new Hashtable();

	/// <summary>
	/// Read only once, in the constructor, from the render context's jxg. When true, each immediate
	/// draw is wrapped in ReleaseSegments, first for the shape's vertical span and then with null
	/// after output.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool clipEnabled;

	/// <summary>
	/// Overwritten by every modify-world-transform record with the rotation GetRotation derives
	/// from that record, after small shear terms have been snapped to zero.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal float defaultAngle;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal RectangleF ClipBounds;

	/// <summary>
	/// Constructor.
	/// </summary>
	/// <param name="type">Type of the metafile to convert.</param>
	/// <param name="pdf">PDF graphics to convert to.</param>
	public EmfRecordPlayer(MetafileType type, RenderContext2 pdf)
	{
		this.metafileType = type;
		this.renderContext = pdf;
		// A null render context leaves clipEnabled false. Because the flag is copied here only,
		// later changes to jxg on the render context have no effect on this player.
		if (pdf != null)
		{
			if (pdf.__n7d1a76e8d21e7eb822a2bbf9() != null)
			{
				this.clipEnabled = pdf.__n7d1a76e8d21e7eb822a2bbf9().jxg;
			}
		}
	}

	[System.Runtime.CompilerServices.SpecialName]
	public override MetafileType GetMetafileType()
	{
		return this.metafileType;
	}

	private DeviceContext GetDeviceContext()
	{
		return this.deviceContext;
	}

	/// <summary>
	/// Dispose this object.
	/// </summary>
	public override void Dispose()
	{
		base.Dispose();
		// Base disposal runs first. Setting the field to null afterwards makes a second Dispose
		// call skip the device context instead of disposing it twice.
		if (this.deviceContext != null)
		{
			this.deviceContext.Dispose();
			this.deviceContext = null;
		}
	}

	protected override Graphics.EnumerateMetafileProc CreateEnumProc()
	{
		// Hands PlayRecord to the base class as the metafile enumeration callback, so each record
		// in the metafile reaches PlayRecord in file order.
		return new Graphics.EnumerateMetafileProc(this.PlayRecord);
	}

	/// <summary>
	/// Callback function, converting one item at a time.
	/// </summary>
	/// <param name="recordType">Record type to be converted.</param>
	/// <param name="flags">Record flags.</param>
	/// <param name="dataSize">Size of data.</param>
	/// <param name="data">Pointer to data.</param>
	/// <param name="callbackData">Callback data.</param>
	/// <returns>True.</returns>
	private bool PlayRecord(EmfPlusRecordType recordType, int flags, int dataSize, IntPtr data, PlayRecordCallback callbackData)
	{
		// jxf is read again for every record. When it is true, both ExtTextOut record types go to
		// PlayPolyTextOut and return early, so they never reach PlayExtTextOut in the main switch
		// below.
		bool flag = false;
		if (this.renderContext != null && this.renderContext.__n7d1a76e8d21e7eb822a2bbf9() != null)
		{
			flag = this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxf;
		}
		try
		{
			if (flag)
			{
				switch (recordType)
				{
				case EmfPlusRecordType.EmfExtTextOutA:
					this.PlayPolyTextOut(data, false);
					return true;
				case EmfPlusRecordType.EmfExtTextOutW:
					this.PlayPolyTextOut(data, true);
					return true;
				}
			}
			// Record types not listed here are ignored. Some handlers get a copy of dataSize bytes
			// from ReadBytes; the others read fixed structures straight from the data pointer.
			switch (recordType)
			{
			case EmfPlusRecordType.EmfHeader:
				this.PlayHeader(this.ReadBytes(data, dataSize));
				break;
			case EmfPlusRecordType.EmfSaveDC:
				this.PlaySaveDc(this.ReadBytes(data, dataSize));
				break;
			case EmfPlusRecordType.EmfRestoreDC:
				this.PlayRestoreDc(this.ReadBytes(data, dataSize));
				break;
			case EmfPlusRecordType.EmfEof:
				// The end-of-file record is the last chance to push pending output, so the source
				// is flushed here.
				this.FlushPendingState();
				break;
			case EmfPlusRecordType.EmfAbortPath:
				this.PlayAbortPath(data);
				break;
			case EmfPlusRecordType.EmfAlphaBlend:
				this.PlayStretchDiBits(data);
				break;
			case EmfPlusRecordType.EmfSetIcmMode:
				this.PlaySetIcmMode(data);
				break;
			case EmfPlusRecordType.EmfSetMiterLimit:
				this.PlaySetMiterLimit(data);
				break;
			case EmfPlusRecordType.EmfModifyWorldTransform:
				this.PlayModifyWorldTransform(data);
				break;
			case EmfPlusRecordType.EmfExtCreatePen:
				this.PlayCreatePen(data);
				break;
			case EmfPlusRecordType.EmfSelectObject:
				this.PlaySelectObject(this.ReadBytes(data, dataSize));
				break;
			case EmfPlusRecordType.EmfDeleteObject:
				this.PlayDeleteObject(this.ReadBytes(data, dataSize));
				break;
			case EmfPlusRecordType.EmfCreateBrushIndirect:
				this.PlayCreateBrush(data);
				break;
			case EmfPlusRecordType.EmfSetPolyFillMode:
				this.PlaySetPolyFillMode(data);
				break;
			case EmfPlusRecordType.EmfPolyPolygon16:
				this.PlayPolyPolygon(this.ReadBytes(data, dataSize), false);
				break;
			case EmfPlusRecordType.EmfSetMapMode:
				this.PlaySetMapMode(data);
				break;
			case EmfPlusRecordType.EmfSetWindowOrgEx:
				this.PlaySetWindowOrg(data);
				break;
			case EmfPlusRecordType.EmfSetWindowExtEx:
				this.PlaySetWindowExt(data);
				break;
			case EmfPlusRecordType.EmfSetViewportOrgEx:
				this.PlaySetViewportOrg(data);
				break;
			case EmfPlusRecordType.EmfSetViewportExtEx:
				this.PlaySetViewportExt(data);
				break;
			case EmfPlusRecordType.EmfBeginPath:
				this.PlayBeginPath(data);
				break;
			case EmfPlusRecordType.EmfMoveToEx:
				this.PlayMoveTo(data);
				break;
			case EmfPlusRecordType.EmfLineTo:
				this.PlayLineTo(data);
				break;
			case EmfPlusRecordType.EmfEndPath:
				this.PlayEndPath(data);
				break;
			case EmfPlusRecordType.EmfSelectClipPath:
				this.PlaySelectClipPath(data);
				break;
			case EmfPlusRecordType.EmfPolygon16:
				this.PlayPolygon(data);
				break;
			case EmfPlusRecordType.EmfPolyBezier:
				this.PlayPolyBezier16(data);
				break;
			case EmfPlusRecordType.EmfPolyBezier16:
				this.PlayPolyBezier(data);
				break;
			case EmfPlusRecordType.EmfPolygon:
				this.PlayPolygon16(data);
				break;
			case EmfPlusRecordType.EmfPolyline:
				this.PlayPolyline16(data);
				break;
			case EmfPlusRecordType.EmfPolyline16:
				this.PlayPolyline(data);
				break;
			case EmfPlusRecordType.EmfPolyBezierTo:
				this.PlayPolyBezierTo16(data);
				break;
			case EmfPlusRecordType.EmfPolyBezierTo16:
				this.PlayPolyBezierTo(data);
				break;
			case EmfPlusRecordType.EmfPolyLineTo:
				this.PlayPolylineTo16(data);
				break;
			case EmfPlusRecordType.EmfPolylineTo16:
				this.PlayPolyline2(data);
				break;
			case EmfPlusRecordType.EmfPolyPolyline:
				this.PlayPolyPath(this.ReadBytes(data, dataSize), true);
				break;
			case EmfPlusRecordType.EmfPolyPolygon:
				this.PlayPolyPolygon(this.ReadBytes(data, dataSize), true);
				break;
			case EmfPlusRecordType.EmfOffsetClipRgn:
				this.PlaySetViewportOrg2(data);
				break;
			case EmfPlusRecordType.EmfExcludeClipRect:
				this.PlayIntersectClipRect(data);
				break;
			case EmfPlusRecordType.EmfIntersectClipRect:
				this.PlayExtIntersectClipRect(data);
				break;
			case EmfPlusRecordType.EmfPolyDraw:
				this.PlayPolyDraw(this.ReadBytes(data, dataSize), true);
				break;
			case EmfPlusRecordType.EmfSetArcDirection:
				this.PlaySetArcDirection(data);
				break;
			case EmfPlusRecordType.EmfFlattenPath:
				this.PlayFlattenPath(data);
				break;
			case EmfPlusRecordType.EmfWidenPath:
				this.PlayWidenPath(data);
				break;
			case EmfPlusRecordType.EmfFillRgn:
				this.PlayFillRegion(this.ReadBytes(data, dataSize), data);
				break;
			case EmfPlusRecordType.EmfPaintRgn:
				this.PlayPaintRegion(this.ReadBytes(data, dataSize), data);
				break;
			case EmfPlusRecordType.EmfExtSelectClipRgn:
				this.PlayExtCreateRegion(this.ReadBytes(data, dataSize), data);
				break;
			case EmfPlusRecordType.EmfPolyDraw16:
				this.PlayPolyDraw(this.ReadBytes(data, dataSize), false);
				break;
			case EmfPlusRecordType.EmfSetBkMode:
				this.PlaySetBkMode(data);
				break;
			case EmfPlusRecordType.EmfSetTextAlign:
				this.PlaySetRop2(data);
				break;
			case EmfPlusRecordType.EmfSetTextColor:
				this.PlaySetTextColor(data);
				break;
			case EmfPlusRecordType.EmfSetBkColor:
				this.PlaySetBkColor(data);
				break;
			case EmfPlusRecordType.EmfSetWorldTransform:
				this.PlaySetWorldTransform(data);
				break;
			case EmfPlusRecordType.EmfCreatePen:
				this.PlayCreatePen2(data);
				break;
			case EmfPlusRecordType.EmfAngleArc:
				this.PlayArc(data);
				break;
			case EmfPlusRecordType.EmfEllipse:
				this.PlayEllipse(data);
				break;
			case EmfPlusRecordType.EmfRectangle:
				this.PlayRectangle(data);
				break;
			case EmfPlusRecordType.EmfRoundRect:
				this.PlayRoundRect(data);
				break;
			case EmfPlusRecordType.EmfChord:
				this.PlayArc2(data);
				break;
			case EmfPlusRecordType.EmfPie:
				this.PlayPie(data);
				break;
			case EmfPlusRecordType.EmfArcTo:
				this.PlayArcTo(data, true);
				break;
			case EmfPlusRecordType.EmfRoundArc:
				this.PlayArcTo(data, false);
				break;
			case EmfPlusRecordType.EmfCloseFigure:
				this.PlayCloseFigure(data);
				break;
			case EmfPlusRecordType.EmfFillPath:
				this.PlayFillPath(data);
				break;
			case EmfPlusRecordType.EmfStrokeAndFillPath:
				this.PlayStrokeAndFillPath(data);
				break;
			case EmfPlusRecordType.EmfStrokePath:
				this.PlayStrokePath(data);
				break;
			case EmfPlusRecordType.EmfStretchDIBits:
				this.PlayBitBlt(data);
				break;
			case EmfPlusRecordType.EmfBitBlt:
				this.PlayStretchDibBlt(data);
				break;
			case EmfPlusRecordType.EmfStretchBlt:
				this.PlayPlainBlt(data);
				break;
			case EmfPlusRecordType.EmfExtCreateFontIndirect:
				this.PlayCreateFontIndirect(data);
				break;
			case EmfPlusRecordType.EmfExtTextOutA:
				this.PlayExtTextOut(data, false);
				break;
			case EmfPlusRecordType.EmfExtTextOutW:
				this.PlayExtTextOut(data, true);
				break;
			case EmfPlusRecordType.EmfCreateDibPatternBrushPt:
				this.PlayCreateDibPatternBrush(data);
				break;
			case EmfPlusRecordType.EmfSetStretchBltMode:
				this.PlaySetStretchBltMode(data);
				break;
			case EmfPlusRecordType.EmfMaskBlt:
				this.PlayMaskBlt(data);
				break;
			case EmfPlusRecordType.EmfSetLayout:
				this.PlaySetLayout(data);
				break;
			case EmfPlusRecordType.EmfScaleViewportExtEx:
				this.PlayScaleViewportExt(data);
				break;
			case EmfPlusRecordType.EmfScaleWindowExtEx:
				this.PlayScaleWindowExt(data);
				break;
			case EmfPlusRecordType.EmfSetPixelV:
				this.DrawOutline(data);
				break;
			}
		}
		catch
		{
		}
		// Always returns true, so enumeration goes on even after a handler throws. The empty catch
		// above swallows the exception and drops only that one record.
		return true;
	}

	/// <summary>
	/// Reads the EMF file header and sets the map mode.
	/// Needs to be the first method called in enumeration of entries.
	/// </summary>
	[SecuritySafeCritical]
	private void PlayHeader(byte[] data)
	{
		// A null copy throws, but PlayRecord catches the exception, so the header is skipped and
		// enumeration continues.
		if (data == null)
		{
			throw new Exception(StringResolver.Decode(-75905274));
		}
		// ReadViewport moves num forward past each rectangle, so the two calls read the header's
		// two rectangles one after the other.
		int num = 0;
		RectangleF rectangleF = (RectangleF)this.ReadViewport(data, ref num);
		RectangleF rectangleF2 = (RectangleF)this.ReadViewport(data, ref num);
		// The native map mode is reset before any window or viewport record plays, so those
		// records always apply to the same starting mode.
		GdiNative.SetMapMode(this.GetDeviceContext().Hdc(), 8);
		this.GetSource().__n61665d99c286af4736bb5146();
	}

	/// <summary>
	/// End page EMF record enumerator.
	/// </summary>
	private void FlushPendingState()
	{
		this.GetSource().__n3a4aff18388b19ffd8215360();
	}

	/// <summary>
	/// Save GDI context EMF record enumerator.
	/// </summary>
	/// <param name="data">EMF record data.</param>
	[SecuritySafeCritical]
	private void PlaySaveDc(byte[] data)
	{
		byte[] array = data;
		if (array == null)
		{
			throw new Exception(StringResolver.Decode(-75905248));
		}
		// Native SaveDC runs first. Then the device context stores the value taken from the source
		// and pushes its own snapshot. One push on each side per record keeps the native and
		// managed stacks at the same depth for RestoreDC.
		IntPtr value = GdiNative.SaveDC(this.GetDeviceContext().Hdc());
		this.GetDeviceContext().kkr(this.GetSource().__ndc1a8148433dd749252914eb());
		this.GetDeviceContext().Save();
	}

	/// <summary>
	/// Restore GDI context EMF record enumerator.
	/// </summary>
	/// <param name="data">EMF record data.</param>
	[SecuritySafeCritical]
	private void PlayRestoreDc(byte[] data)
	{
		if (data == null)
		{
			throw new Exception(StringResolver.Decode(-75905853));
		}
		// The first 32-bit value is the restore index that GDI's RestoreDC accepts. A negative
		// value counts back from the newest save, so -1 restores the most recent SaveDC.
		int num = BitConverter.ToInt32(data, 0);
		GdiNative.RestoreDC(this.GetDeviceContext().Hdc(), num);
		// The saved state is handed to the source before Restore(num) pops the managed stack; with
		// the opposite order the source would get the state that comes after the pop.
		this.GetSource().__nafe1a1088dec31100418974f(this.GetDeviceContext().SavedState());
		this.GetSource().__nc551998a1c4e9467ca961b05();
		this.GetDeviceContext().Restore(num);
	}

	/// <summary>
	/// End set miter limit EMF record enumerator.
	/// </summary>
	/// <param name="data">EMF record data.</param>
	[SecuritySafeCritical]
	private void PlaySetMiterLimit(IntPtr data)
	{
		Type typeFromHandle = typeof(MiterLimitInfo);
		MiterLimitInfo miterLimitInfo = (MiterLimitInfo)this.ReadStructure(data, typeFromHandle);
		float num;
		// Only the currently selected pen is updated, with the unitless ratio as it is. Pens
		// created later pick up the limit because PlayCreatePen reads it back from the native
		// context.
		MetafileRenderer.HandleLastError(GdiNative.SetMiterLimit(this.GetDeviceContext().Hdc(), miterLimitInfo.eMiterLimit, out num));
		if (this.GetDeviceContext().Pen() != null)
		{
			this.GetDeviceContext().Pen().MiterLimit = (float)miterLimitInfo.eMiterLimit;
		}
	}

	/// <summary>
	/// End modify world transform EMF record enumerator.
	/// </summary>
	/// <param name="data">EMF record data.</param>
	[SecuritySafeCritical]
	private void PlayModifyWorldTransform(IntPtr data)
	{
		Type typeFromHandle = typeof(WorldTransformRecord);
		WorldTransformRecord transformRecord = (WorldTransformRecord)this.ReadStructure(data, typeFromHandle);
		// Both shear terms are zeroed only when both are under 0.001 in magnitude. For example,
		// eM12 = 0.0004 and eM21 = -0.0002 become 0, so the transform is a pure scale and
		// translate. If only one term is small, both are kept as they are.
		if (Math.Abs(transformRecord.xform.eM12) < 0.001 && Math.Abs(transformRecord.xform.eM21) < 0.001)
		{
			transformRecord.xform.eM12 = 0f;
			transformRecord.xform.eM21 = 0f;
		}
		this.defaultAngle = this.GetRotation(transformRecord);
		// GDI applies world-transform calls only in advanced graphics mode, so the mode is ensured
		// before the native ModifyWorldTransform.
		this.EnsureAdvancedGraphicsMode();
		MetafileRenderer.HandleLastError(GdiNative.ModifyWorldTransform(this.GetDeviceContext().Hdc(), ref transformRecord.xform, (int)transformRecord.iMode));
	}

	/// <summary>
	/// End create pen EMF record enumerator.
	/// </summary>
	/// <param name="data">EMF record data.</param>
	[SecuritySafeCritical]
	private void PlayCreatePen(IntPtr data)
	{
		ExtPenRecord penRecord = default(ExtPenRecord);
		// Only the fields up to the named field are read from the record, so the style entries
		// that follow it are read into elpStyleEntry as part of the same structure.
		penRecord = (ExtPenRecord)this.ReadStructureFieldsUntil(data, penRecord, StringResolver.Decode(-75905823));
		// Bits 16 to 19 of the style form a type field. When that field equals 0x10000, the width
		// goes through DeviceWidth; any other value keeps the raw record width.
		int num = penRecord.elpPenStyle & 983040;
		float width = (float)penRecord.elpWidth;
		if (num == 65536)
		{
			width = this.DeviceWidth((float)penRecord.elpWidth);
		}
		Pen pen = new Pen(this.ColorFromRgb(penRecord.elpColor), width);
		float miterLimit;
		// Copies the miter limit held by the native context, so an earlier SetMiterLimit record
		// also applies to pens created after it.
		if (GdiNative.GetMiterLimit(this.GetDeviceContext().Hdc(), out miterLimit))
		{
			pen.MiterLimit = miterLimit;
		}
		PenStyle penStyle = (PenStyle)(penRecord.elpPenStyle & 15);
		// Styles numbered below PS_NULL are cast straight to DashStyle. The cast relies on solid,
		// dash, dot, dash-dot and dash-dot-dot having the same numbers in both enums.
		if (penStyle < PenStyle.PS_NULL)
		{
			pen.DashStyle = (DashStyle)penStyle;
		}
		else if (penStyle == PenStyle.PS_USERSTYLE)
		{
			// A user style needs at least two entries, and its count must fit inside the entry
			// array. Otherwise the pen is disposed and nothing is cached under ihPen.
			if (penRecord.elpStyleEntry == null || penRecord.elpNumEntries < 2 || penRecord.elpNumEntries > penRecord.elpStyleEntry.Length)
			{
				pen.Dispose();
				return;
			}
			pen.DashStyle = DashStyle.Custom;
			// Entries from index 2 onward become the dash pattern, each divided by 100. Entry 1,
			// times the width and divided by 100, becomes the offset. Example: entries {0, 50,
			// 300, 100} with width 2 give DashPattern {3, 1} and DashOffset 1.
			float num2 = 100f;
			float[] array = new float[penRecord.elpNumEntries - 2];
			for (int i = 2; i < penRecord.elpNumEntries; i++)
			{
				array[i - 2] = (float)penRecord.elpStyleEntry[i] / num2;
			}
			if (array.Length > 0)
			{
				pen.DashPattern = array;
			}
			pen.DashOffset = (float)penRecord.elpStyleEntry[1] * width / num2;
		}
		// Bits 8 to 11 select the end cap. A value that matches none of the three caps leaves the
		// GDI+ default cap on the pen.
		PenEndCap endCap = (PenEndCap)(penRecord.elpPenStyle & 3840);
		if (endCap != PenEndCap.PS_ENDCAP_ROUND)
		{
			if (endCap != PenEndCap.PS_ENDCAP_SQUARE)
			{
				if (endCap == PenEndCap.PS_ENDCAP_FLAT)
				{
					pen.EndCap = LineCap.Flat;
				}
			}
			else
			{
				pen.EndCap = LineCap.Square;
			}
		}
		else
		{
			pen.EndCap = LineCap.Round;
		}
		// Bits 12 to 15 select the join. Unmatched values leave the default join.
		PenJoin penJoin = (PenJoin)(penRecord.elpPenStyle & 61440);
		switch (penJoin)
		{
		case PenJoin.PS_JOIN_BEVEL:
			pen.LineJoin = LineJoin.Bevel;
			break;
		case PenJoin.PS_JOIN_MITER:
			pen.LineJoin = LineJoin.Miter;
			break;
		case PenJoin.PS_JOIN_ROUND:
			pen.LineJoin = LineJoin.Round;
			break;
		}
		int ihPen = penRecord.ihPen;
		// The pen is cached under the record's handle index, where a later select record finds it
		// by the same number.
		this.GetDeviceContext().ObjectCache().annc(pen, ihPen);
	}

	/// <summary>
	/// End select object EMF record enumerator.
	/// </summary>
	/// <param name="data">EMF record data.</param>
	private void PlaySelectObject(byte[] data)
	{
		if (data == null)
		{
			throw new Exception(StringResolver.Decode(-75905803));
		}
		int num = BitConverter.ToInt32(data, 0);
		object current = this.GetDeviceContext().ObjectCache().annc(num);
		this.GetDeviceContext().Select(current);
	}

	/// <summary>
	/// End delete object EMF record enumerator.
	/// </summary>
	/// <param name="data">EMF record data.</param>
	private void PlayDeleteObject(byte[] data)
	{
		if (data == null)
		{
			throw new Exception(StringResolver.Decode(-75905874));
		}
		int index = BitConverter.ToInt32(data, 0);
		object name = this.GetDeviceContext().ObjectCache().anna(index);
		this.GetDeviceContext().Delete(name);
	}

	/// <summary>
	/// End create brush indirect EMF record enumerator.
	/// </summary>
	/// <param name="data">EMF record data.</param>
	[SecuritySafeCritical]
	private void PlayCreateBrush(IntPtr data)
	{
		Type typeFromHandle = typeof(BrushRecord);
		BrushRecord brushRecord = (BrushRecord)this.ReadStructure(data, typeFromHandle);
		Brush brush = null;
		// The color is converted once and shared by every brush style.
		Color color = this.ColorFromRgb(brushRecord.lb.lbColor);
		switch (brushRecord.lb.lbStyle)
		{
		case BrushStyle.BS_SOLID:
			brush = new SolidBrush(color);
			break;
		case BrushStyle.BS_NULL:
			brush = new SolidBrush(Color.Empty);
			break;
		case BrushStyle.BS_HATCHED:
		{
			uint lbHatch = brushRecord.lb.lbHatch;
			// A hatched brush takes the native background color as it is when the brush is
			// created. A later SetBkColor record does not change brushes that already exist. The
			// hatch cast relies on GDI and GDI+ numbering the basic hatch styles the same way.
			Color backColor = this.ColorFromRgb(GdiNative.GetBkColor(this.GetDeviceContext().Hdc()));
			brush = new System.Drawing.Drawing2D.HatchBrush((System.Drawing.Drawing2D.HatchStyle)lbHatch, color, backColor);
			break;
		}
		}
		// Styles not handled above create no brush, so nothing is cached under that handle index.
		if (brush != null)
		{
			int ihBrush = brushRecord.ihBrush;
			this.GetDeviceContext().ObjectCache().annc(brush, ihBrush);
		}
	}

	/// <summary>
	/// End set polygon fill mode EMF record enumerator.
	/// </summary>
	/// <param name="data">EMF record data.</param>
	private void PlaySetPolyFillMode(IntPtr data)
	{
		Type typeFromHandle = typeof(ModeInfo);
		// GDI numbers the fill modes from 1 and GDI+ from 0. For example, a record value of 2
		// becomes FillMode.Winding (1). The stored mode is used when BeginPath or a poly-polygon
		// creates a new GraphicsPath.
		System.Drawing.Drawing2D.FillMode fillMode = (System.Drawing.Drawing2D.FillMode)(((ModeInfo)this.ReadStructure(data, typeFromHandle)).iMode - 1);
		this.GetDeviceContext().kkr(fillMode);
	}

	/// <summary>
	/// Poly-polygon EMF record enumerator.
	/// </summary>
	/// <param name="data">EMF record data.</param>
	/// <param name="isLong">If the points are stored as 32-bit (true) or 16-bit (false) values.</param>
	private void PlayPolyPolygon(byte[] data, bool isLong)
	{
		if (data == null)
		{
			throw new Exception(StringResolver.Decode(-75905981));
		}
		int num = 0;
		int num2 = MetafileRenderer.IntSize;
		// The bounds rectangle at the start of the record is skipped; only the read position
		// matters.
		this.ReadViewport(data, ref num);
		// Next come the polygon count and then the total point count, each a 32-bit value.
		int num3 = BitConverter.ToInt32(data, num);
		num += num2;
		int num4 = BitConverter.ToInt32(data, num);
		num += num2;
		// The size check is done in long arithmetic so large counts cannot overflow. Each point
		// takes 8 bytes when isLong and 4 bytes otherwise. Example: 2 polygons with 10 16-bit
		// points need 2*4 + 10*4 = 48 bytes after the header.
		if (num3 < 0 || num4 < 0 || (long)num3 * num2 + (long)num4 * (isLong ? 8L : 4L) > (long)(data.Length - num))
		{
			return;
		}
		int[] array = this.ReadInt32Array(data, num3, ref num);
		PointF[] array2 = this.ReadPointArray(data, num4, ref num, isLong);
		long totalPoints = 0L;
		// Every per-polygon count must be non-negative, and the running total may never exceed the
		// points that were read. Any failure drops the whole record without drawing anything.
		for (int j = 0; j < num3; j++)
		{
			if (array[j] < 0)
			{
				return;
			}
			totalPoints += array[j];
			if (totalPoints > array2.Length)
			{
				return;
			}
		}
		int num5 = 0;
		System.Drawing.Drawing2D.GraphicsPath graphicsPath = new System.Drawing.Drawing2D.GraphicsPath(this.GetDeviceContext().FillMode());
		for (int i = 0; i < num3; i++)
		{
			int num6 = array[i];
			PointF[] array3 = new PointF[num6];
			int num7 = 0;
			bool flag = false;
			int num8 = num5;
			while (num8 < num5 + num6)
			{
				PointF pointF = array2[num8];
				array3[num7] = pointF;
				// A polygon is added only if two consecutive points differ, so one-point polygons
				// and polygons whose points are all the same are left out. num5 still moves past
				// their points.
				if (num7 > 0 && array3[num7 - 1] != pointF)
				{
					flag = true;
				}
				num7++;
				num8++;
			}
			num5 += num7;
			if (flag)
			{
				graphicsPath.AddPolygon(array3);
				graphicsPath.CloseFigure();
			}
		}
		// Inside a path bracket, the figures are appended to the path being built and nothing is
		// drawn yet.
		if (this.GetDeviceContext().HasPath())
		{
			this.GetDeviceContext().Path().AddPath(graphicsPath, false);
		}
		else
		{
			RectangleF bounds = graphicsPath.GetBounds(this.GetGraphics().Transform);
			bool flag2 = false;
			// When kam reports entries and kal returns true for the bounds (with Y shifted by the
			// render context offset), the shape is not drawn at all.
			if (this.renderContext.__n846a445fc3a7e322428d606d().kam() > 0)
			{
				flag2 = this.renderContext.__n846a445fc3a7e322428d606d().kal((double)bounds.X, (double)(this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y), (double)bounds.Width, (double)bounds.Height);
			}
			if (!flag2)
			{
				if (this.clipEnabled)
				{
					RectangleF bounds2 = graphicsPath.GetBounds(this.GetGraphics().Transform);
					LayoutNode[] array4 = this.renderContext.__n74fadf1ec4fb19aafb73b504().ovz((double)(this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds2.Y), this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi, (double)bounds2.Height);
					this.ReleaseSegments(array4);
				}
				if (this.renderContext.__n7b32447f1fc0fcc88c5ff95b().anti() > 0)
				{
					ViewportCell[] array5 = this.renderContext.__n7b32447f1fc0fcc88c5ff95b().antg(this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi, (double)bounds.X, (double)(this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y), (double)bounds.Width, (double)bounds.Height);
					this.ReleaseBlocks(array5);
				}
				// The fill is drawn before the stroke so the outline stays on top. Either step is
				// skipped when no brush or no pen is selected.
				if (this.GetDeviceContext().Brush() != null)
				{
					this.GetSource().__nafe1a1088dec31100418974f(this.GetDeviceContext().Brush(), graphicsPath);
				}
				if (this.GetDeviceContext().Pen() != null)
				{
					this.GetSource().__nafe1a1088dec31100418974f(this.GetDeviceContext().Pen(), graphicsPath);
				}
				// The null calls end the ReleaseSegments and ReleaseBlocks brackets opened before
				// drawing.
				if (this.clipEnabled)
				{
					this.ReleaseSegments(null);
				}
				this.ReleaseBlocks(null);
			}
		}
		graphicsPath.Dispose();
	}

	/// <summary>
	/// End set map mode EMF record enumerator.
	/// </summary>
	/// <param name="data">EMF record data.</param>
	[SecuritySafeCritical]
	private void PlaySetMapMode(IntPtr data)
	{
		Type typeFromHandle = typeof(ModeInfo);
		ModeInfo modeInfo = (ModeInfo)this.ReadStructure(data, typeFromHandle);
		// Only the native context changes. GDI then applies the mode to the window and viewport
		// records that follow.
		GdiNative.SetMapMode(this.GetDeviceContext().Hdc(), modeInfo.iMode);
	}

	/// <summary>
	/// End continue set window org(origin) EMF record enumerator.
	/// </summary>
	/// <param name="data">EMF record data.</param>
	[SecuritySafeCritical]
	private void PlaySetWindowOrg(IntPtr data)
	{
		Type typeFromHandle = typeof(SizeHolder2);
		SizeHolder2 sizeHolder = (SizeHolder2)this.ReadStructure(data, typeFromHandle);
		IntegerSize szlExtent = sizeHolder.szlExtent;
		PackedPoint2 oldOrigin;
		oldOrigin = default(PackedPoint2);
		// The record's two 32-bit values are read through SizeHolder2 and passed as the x and y of
		// the new window origin. The old origin GDI returns is not used.
		GdiNative.SetWindowOrgEx(this.GetDeviceContext().Hdc(), szlExtent.Width, szlExtent.Height, ref oldOrigin);
	}

	/// <summary>
	/// End set window ext(size) EMF record enumerator.
	/// </summary>
	/// <param name="data">EMF record data.</param>
	[SecuritySafeCritical]
	private void PlaySetWindowExt(IntPtr data)
	{
		Type typeFromHandle = typeof(SizeHolder2);
		SizeHolder2 sizeHolder = (SizeHolder2)this.ReadStructure(data, typeFromHandle);
		IntegerSize szlExtent = sizeHolder.szlExtent;
		IntegerSize oldExtent;
		oldExtent = default(IntegerSize);
		GdiNative.SetWindowExtEx(this.GetDeviceContext().Hdc(), szlExtent.Width, szlExtent.Height, ref oldExtent);
	}

	/// <summary>
	/// End set viewport origin EMF record enumerator.
	/// </summary>
	/// <param name="data">EMF record data.</param>
	[SecuritySafeCritical]
	private void PlaySetViewportOrg(IntPtr data)
	{
		Type typeFromHandle = typeof(OriginHolder);
		OriginHolder originHolder = (OriginHolder)this.ReadStructure(data, typeFromHandle);
		PackedPoint2 ptlOrigin = originHolder.ptlOrigin;
		PackedPoint2 oldOrigin;
		oldOrigin = default(PackedPoint2);
		GdiNative.SetViewportOrgEx(this.GetDeviceContext().Hdc(), ptlOrigin.x, ptlOrigin.y, ref oldOrigin);
	}

	/// <summary>
	/// End set viewport ext(size) EMF record enumerator.
	/// </summary>
	/// <param name="data">EMF record data.</param>
	[SecuritySafeCritical]
	private void PlaySetViewportExt(IntPtr data)
	{
		Type typeFromHandle = typeof(SizeHolder2);
		SizeHolder2 sizeHolder = (SizeHolder2)this.ReadStructure(data, typeFromHandle);
		IntegerSize szlExtent = sizeHolder.szlExtent;
		IntegerSize oldExtent;
		oldExtent = default(IntegerSize);
		// The extent goes only to the native context, which combines it with the window extent to
		// map coordinates.
		GdiNative.SetViewportExtEx(this.GetDeviceContext().Hdc(), szlExtent.Width, szlExtent.Height, ref oldExtent);
	}

	/// <summary>
	/// End scale viewport EMF record enumerator.
	/// </summary>
	/// <param name="data">EMF record data.</param>
	[SecuritySafeCritical]
	private void PlayScaleViewportExt(IntPtr data)
	{
		Type typeFromHandle = typeof(FractionalScale);
		FractionalScale scale = (FractionalScale)this.ReadStructure(data, typeFromHandle);
		IntegerSize oldExtent;
		oldExtent = default(IntegerSize);
		// GDI computes each new extent as old extent times the numerator divided by the
		// denominator. For example, 1000 with 1/2 becomes 500. A failure goes to HandleLastError.
		MetafileRenderer.HandleLastError(GdiNative.ScaleViewportExtEx(this.GetDeviceContext().Hdc(), scale.xNum, scale.xDenom, scale.yNum, scale.yDenom, ref oldExtent));
	}

	/// <summary>
	/// End scale window EMF record enumerator.
	/// </summary>
	/// <param name="data">EMF record data.</param>
	[SecuritySafeCritical]
	private void PlayScaleWindowExt(IntPtr data)
	{
		Type typeFromHandle = typeof(FractionalScale);
		FractionalScale scale = (FractionalScale)this.ReadStructure(data, typeFromHandle);
		IntegerSize oldExtent;
		oldExtent = default(IntegerSize);
		MetafileRenderer.HandleLastError(GdiNative.ScaleWindowExtEx(this.GetDeviceContext().Hdc(), scale.xNum, scale.xDenom, scale.yNum, scale.yDenom, ref oldExtent));
	}

	/// <summary>
	/// End start path EMF record enumerator.
	/// </summary>
	/// <param name="data">EMF record data.</param>
	[SecuritySafeCritical]
	private void PlayBeginPath(IntPtr data)
	{
		// The native path opens first. Then a new managed path with the current fill mode and a
		// true flag are passed to kkr; EndPath and AbortPath later pass false.
		MetafileRenderer.HandleLastError(GdiNative.BeginPath(this.GetDeviceContext().Hdc()));
		System.Drawing.Drawing2D.FillMode fillMode = this.GetDeviceContext().FillMode();
		this.GetDeviceContext().kkr(new System.Drawing.Drawing2D.GraphicsPath(fillMode));
		this.GetDeviceContext().kkr(true);
	}

	/// <summary>
	/// End move to EMF record enumerator.
	/// </summary>
	/// <param name="data">EMF record data.</param>
	private void PlayMoveTo(IntPtr data)
	{
		Type typeFromHandle = typeof(PointRecord);
		PackedPoint2 ptl = ((PointRecord)this.ReadStructure(data, typeFromHandle)).ptl;
		// The position is stored in logical units. LineTo converts it to device units only when it
		// draws.
		this.GetDeviceContext().kkr((PointF)ptl);
	}

	/// <summary>
	/// End line to EMF record enumerator.
	/// </summary>
	/// <param name="data">EMF record data.</param>
	[SecuritySafeCritical]
	private void PlayLineTo(IntPtr data)
	{
		Type typeFromHandle = typeof(PointRecord);
		PackedPoint2 ptl = ((PointRecord)this.ReadStructure(data, typeFromHandle)).ptl;
		PointF pointF = this.GetDeviceContext().CurrentPosition();
		PointF pointF2 = new PointF((float)ptl.x, (float)ptl.y);
		// An axis-aligned line is shortened by one unit toward its start, matching GDI, which
		// leaves the end point unpainted. Example: (10,5) to (10,20) ends at (10,19), and (10,5)
		// to (10,0) ends at (10,1). Diagonal lines are not changed.
		if (pointF.X == pointF2.X)
		{
			pointF2.Y = ((pointF2.Y > pointF.Y) ? (pointF2.Y - 1f) : (pointF2.Y + 1f));
		}
		else if (pointF.Y == pointF2.Y)
		{
			pointF2.X = ((pointF2.X > pointF.X) ? (pointF2.X - 1f) : (pointF2.X + 1f));
		}
		// Both points are converted to device units only after the shortening, so the shortening
		// is one logical unit.
		pointF = this.ToDevicePoint(pointF);
		pointF2 = this.ToDevicePoint(pointF2);
		// The native context gets the record's original end point, not the shortened one.
		MetafileRenderer.HandleLastError(GdiNative.LineTo(this.GetDeviceContext().Hdc(), ptl.x, ptl.y));
		if (this.GetDeviceContext().HasPath())
		{
			this.GetDeviceContext().Path().AddLine(pointF, pointF2);
			return;
		}
		// Without a selected pen an immediate line draws nothing.
		if (this.GetDeviceContext().Pen() != null)
		{
			PointF[] points = new PointF[] { pointF, pointF2 };
			RectangleF bounds = new RectangleF(Math.Min(pointF.X, pointF2.X), Math.Min(pointF.Y, pointF2.Y), Math.Abs(pointF.X - pointF2.X), Math.Abs(pointF.Y - pointF2.Y));
			bool flag = false;
			if (this.renderContext.__n846a445fc3a7e322428d606d().kam() > 0)
			{
				flag = this.renderContext.__n846a445fc3a7e322428d606d().kal((double)bounds.X, (double)(this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y), (double)bounds.Width, (double)bounds.Height);
			}
			if (!flag)
			{
				if (this.clipEnabled)
				{
					// For a line, the vertical span passed to ReleaseSegments is the smaller Y of
					// the two points and the difference between them.
					float num = Math.Min(pointF.Y, pointF2.Y);
					float num2 = Math.Abs(pointF.Y - pointF2.Y);
					LayoutNode[] segments = this.renderContext.__n74fadf1ec4fb19aafb73b504().ovz((double)(this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + num), this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi, (double)num2);
					this.ReleaseSegments(segments);
				}
				if (this.renderContext.__n7b32447f1fc0fcc88c5ff95b().anti() > 0)
				{
					ViewportCell[] blocks = this.renderContext.__n7b32447f1fc0fcc88c5ff95b().antg(this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi, (double)bounds.X, (double)(this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y), (double)bounds.Width, (double)bounds.Height);
					this.ReleaseBlocks(blocks);
				}
				this.GetSource().__n7533e28c7c5cd53355822e52(this.GetDeviceContext().Pen(), points);
				if (this.clipEnabled)
				{
					this.ReleaseSegments(null);
				}
				this.ReleaseBlocks(null);
			}
		}
	}

	/// <summary>
	/// End end path EMF record enumerator.
	/// </summary>
	/// <param name="data">EMF record data.</param>
	[SecuritySafeCritical]
	private void PlayEndPath(IntPtr data)
	{
		MetafileRenderer.HandleLastError(GdiNative.EndPath(this.GetDeviceContext().Hdc()));
		// Only the flag is cleared. The managed path stays on the device context for the fill,
		// stroke or clip records that follow.
		this.GetDeviceContext().kkr(false);
	}

	/// <summary>
	/// End abort path EMF record enumerator.
	/// </summary>
	/// <param name="data">EMF record data.</param>
	[SecuritySafeCritical]
	private void PlayAbortPath(IntPtr data)
	{
		MetafileRenderer.HandleLastError(GdiNative.AbortPath(this.GetDeviceContext().Hdc()));
		// Aborting throws the managed path away as well as the native one, so a later fill or
		// stroke finds no path.
		if (this.GetDeviceContext().Path() != null)
		{
			this.GetDeviceContext().kkr((GraphicsPath)null);
		}
		this.GetDeviceContext().kkr(false);
	}

	/// <summary>
	/// End select clip path EMF record enumerator.
	/// </summary>
	/// <param name="data">EMF record data.</param>
	[SecuritySafeCritical]
	private void PlaySelectClipPath(IntPtr data)
	{
		Type typeFromHandle = typeof(ModeInfo);
		ModeInfo modeInfo = (ModeInfo)this.ReadStructure(data, typeFromHandle);
		int iMode = modeInfo.iMode;
		MetafileRenderer.HandleLastError(GdiNative.SelectClipPath(this.GetDeviceContext().Hdc(), iMode));
		System.Drawing.Drawing2D.GraphicsPath graphicsPath = this.GetDeviceContext().Path();
		if (graphicsPath != null)
		{
			ClipMode clipMode = (ClipMode)iMode;
			// RGN_COPY becomes Replace. The other modes are cast directly, relying on AND, OR, XOR
			// and DIFF having the same numbers as Intersect, Union, Xor and Exclude. Without this
			// special case, COPY (5) would cast to Complement.
			System.Drawing.Drawing2D.CombineMode value = (clipMode == ClipMode.RGN_COPY) ? System.Drawing.Drawing2D.CombineMode.Replace : (System.Drawing.Drawing2D.CombineMode)clipMode;
			this.GetSource().__nafe1a1088dec31100418974f(graphicsPath, value);
		}
	}
}
