/*
 * Plays back EMF records for bitmap transfers, font creation, text output, pattern brushes and two
 * device-context modes onto a layered drawing target. Each Play method reads its record struct
 * from a raw record pointer with ReadStructure. Where a record embeds bitmap info, bits, strings
 * or advances, the method locates them by adding a stored offset to that pointer. Text output and
 * the StretchDIBits and plain blits temporarily prepend the device context's world transform to
 * the target. Page drawing is skipped inside exclusion areas and is bracketed by ReleaseSegments
 * and ReleaseBlocks, which set extra and post layers before a draw and clear them with null after
 * it.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Runtime.InteropServices;
using System.Security;
using System.Text;

internal sealed partial class EmfRecordPlayer : MetafileRenderer
{
	/// <summary>
	/// Record offsets are reduced by 2 * IntSize before being added to recordPtr. With IntSize 4,
	/// an offBmiSrc of 76 gives an info pointer 68 bytes past recordPtr. The same adjustment is
	/// used for every embedded offset in this class. Both rectangles are mapped to device
	/// coordinates and truncated to whole pixels before DrawBitmap combines them with the raster
	/// operation.
	/// </summary>
	private void PlayBitBlt(IntPtr recordPtr)
	{
		StretchBltParams record = (StretchBltParams)this.ReadStructure(recordPtr, typeof(StretchBltParams));
		int infoOffset = record.offBmiSrc;
		infoOffset -= 2 * MetafileRenderer.IntSize;
		IntPtr infoPtr = new IntPtr(recordPtr.ToInt64() + infoOffset);
		int bitsOffset = record.offBitsSrc;
		uint bitsSize = record.cbBitsSrc;
		Rectangle source = new Rectangle(record.xSrc, record.ySrc, record.cxSrc, record.cySrc);
		Rectangle destination = new Rectangle(record.xDest, record.yDest, record.cxDest, record.cyDest);
		destination = Rectangle.Truncate(this.ToDeviceRectangle(destination));
		source = Rectangle.Truncate(this.ToDeviceRectangle(source));
		this.DrawBitmap(bitsOffset, bitsSize, recordPtr, infoPtr, destination, source, (RasterOperation2)record.dwRop, record.iUsageSrc);
	}

	private void PlayStretchDibBlt(IntPtr recordPtr)
	{
		StretchDibBltRecord record = (StretchDibBltRecord)this.ReadStructure(recordPtr, typeof(StretchDibBltRecord));
		// A record whose bounds have negative width and height and a top-left at the origin is
		// treated as having nothing to draw, and is skipped before any state changes.
		if (record.rclBounds.Width < 0 && record.rclBounds.Height < 0 && record.rclBounds.TopLeft.X == 0 && record.rclBounds.TopLeft.Y == 0)
		{
			return;
		}
		GraphicsState savedState = null;
		bool transformed = false;
		Matrix2 worldTransform = default(Matrix2);
		// The world transform is read from the native HDC. It is prepended only when it differs
		// from identity in any of its six terms. If saving state or multiplying throws, the error
		// is swallowed and the bitmap is drawn untransformed. The transformed flag then stays
		// false, so no restore is attempted.
		if (GdiNative.GetWorldTransform(this.GetDeviceContext().GetHdc(), ref worldTransform) && (worldTransform.M11 != 1f || worldTransform.M12 != 0f || worldTransform.M21 != 0f || worldTransform.M22 != 1f || worldTransform.Dx != 0f || worldTransform.Dy != 0f))
		{
			try
			{
				savedState = this.GetSource().SaveState();
				Matrix matrix = new Matrix(worldTransform.M11, worldTransform.M12, worldTransform.M21, worldTransform.M22, worldTransform.Dx, worldTransform.Dy);
				this.GetSource().MultiplyTransform(matrix, MatrixOrder.Prepend);
				transformed = true;
			}
			catch
			{
			}
		}
		int infoOffset = record.offBmiSrc;
		infoOffset -= 2 * MetafileRenderer.IntSize;
		IntPtr infoPtr = new IntPtr(recordPtr.ToInt64() + infoOffset);
		int bitsOffset = record.offBitsSrc;
		uint bitsSize = record.cbBitsSrc;
		// Unlike PlayBitBlt, these rectangles stay in record coordinates and are not truncated.
		// Any world transform reaches them only through the prepended target transform.
		Rectangle source = new Rectangle(record.xSrc, record.ySrc, record.cxSrc, record.cySrc);
		Rectangle destination = new Rectangle(record.xDest, record.yDest, record.cxDest, record.cyDest);
		this.DrawBitmap(bitsOffset, bitsSize, recordPtr, infoPtr, destination, source, record.dwRop, record.iUsageSrc);
		// The target state is restored only when the prepend succeeded, so a failed transform
		// attempt leaves the target unchanged.
		if (transformed && savedState != null)
		{
			this.GetSource().Restore(savedState);
		}
	}

	/// <summary>
	/// Follows the same steps as PlayStretchDibBlt: transform prepend, offset adjustment,
	/// DrawBitmap, then restore. It does not make the empty-bounds check first.
	/// </summary>
	private void PlayPlainBlt(IntPtr recordPtr)
	{
		BitBltParams record = (BitBltParams)this.ReadStructure(recordPtr, typeof(BitBltParams));
		GraphicsState savedState = null;
		bool transformed = false;
		Matrix2 worldTransform = default(Matrix2);
		if (GdiNative.GetWorldTransform(this.GetDeviceContext().GetHdc(), ref worldTransform) && (worldTransform.M11 != 1f || worldTransform.M12 != 0f || worldTransform.M21 != 0f || worldTransform.M22 != 1f || worldTransform.Dx != 0f || worldTransform.Dy != 0f))
		{
			try
			{
				savedState = this.GetSource().SaveState();
				Matrix matrix = new Matrix(worldTransform.M11, worldTransform.M12, worldTransform.M21, worldTransform.M22, worldTransform.Dx, worldTransform.Dy);
				this.GetSource().MultiplyTransform(matrix, MatrixOrder.Prepend);
				transformed = true;
			}
			catch
			{
			}
		}
		int infoOffset = record.offBmiSrc;
		infoOffset -= 2 * MetafileRenderer.IntSize;
		IntPtr infoPtr = new IntPtr(recordPtr.ToInt64() + infoOffset);
		int bitsOffset = record.offBitsSrc;
		uint bitsSize = record.cbBitsSrc;
		Rectangle source = new Rectangle(record.xSrc, record.ySrc, record.cxSrc, record.cySrc);
		Rectangle destination = new Rectangle(record.xDest, record.yDest, record.cxDest, record.cyDest);
		this.DrawBitmap(bitsOffset, bitsSize, recordPtr, infoPtr, destination, source, record.dwRop, record.iUsageSrc);
		if (transformed && savedState != null)
		{
			this.GetSource().Restore(savedState);
		}
	}

	private void PlayMaskBlt(IntPtr recordPtr)
	{
		MaskBltRecord record = (MaskBltRecord)this.ReadStructure(recordPtr, typeof(MaskBltRecord));
		int infoOffset = record.offBmiSrc;
		infoOffset -= 2 * MetafileRenderer.IntSize;
		IntPtr infoPtr = new IntPtr(recordPtr.ToInt64() + infoOffset);
		int bitsOffset = record.offBitsSrc;
		uint bitsSize = record.cbBitsSrc;
		// The source bitmap is built only when the record carries both a positive bits offset and
		// a nonzero size. Without it, nothing is drawn.
		Bitmap source = null;
		if (bitsOffset > 0 && bitsSize > 0u)
		{
			source = this.CreateBitmapFromDib(bitsOffset, bitsSize, recordPtr, infoPtr, record.iUsageSrc);
		}
		// The mask has its own info and bits offsets, so the info pointer is recomputed from
		// offBmiMask with the same 2 * IntSize reduction.
		infoOffset = record.offBmiMask;
		infoOffset -= 2 * MetafileRenderer.IntSize;
		infoPtr = new IntPtr(recordPtr.ToInt64() + infoOffset);
		this.ReadStructure(infoPtr, typeof(BitmapInfoHeader));
		this.ReadStructure(infoPtr, typeof(MaskBitmapInfo));
		bitsOffset = record.offBitsMask;
		bitsSize = record.cbBitsMask;
		Bitmap mask = null;
		// A mask is used only when its origin is (0,0) and a source exists. A mask whose size
		// differs from the source is disposed and dropped, so the source is then drawn unmasked.
		if (bitsOffset > 0 && bitsSize > 0u && record.xMask == 0 && record.yMask == 0 && source != null)
		{
			mask = this.CreateBitmapFromBits(bitsOffset, bitsSize, recordPtr, infoPtr, record.iUsageMask);
			if (mask.Width != source.Width || mask.Height != source.Height)
			{
				mask.Dispose();
				mask = null;
			}
		}
		Rectangle destination = new Rectangle(record.xDest, record.yDest, record.cxDest, record.cyDest);
		// The source rectangle takes its width and height from the destination, cxDest and cyDest,
		// with xSrc and ySrc as its origin.
		Rectangle sourceRect = new Rectangle(record.xSrc, record.ySrc, record.cxDest, record.cyDest);
		destination = Rectangle.Truncate(this.ToDeviceRectangle(destination));
		sourceRect = Rectangle.Truncate(this.ToDeviceRectangle(sourceRect));
		// This return comes after the rectangle conversion. Because a mask needs a source, no mask
		// bitmap can be left undisposed here.
		if (source == null)
		{
			return;
		}
		RectangleF bounds = destination;
		bool excluded = false;
		if (this.renderContext.GetExclusionAreas().GetCount() > 0)
		{
			// Exclusion areas are tested in whole-document coordinates, so the pagination offset
			// is added to Y. A destination at Y 40 with offset 1000 is tested at 1040.
			excluded = this.renderContext.GetExclusionAreas().Intersects((double)bounds.X, (double)(this.renderContext.GetPaginationOffset() + bounds.Y), (double)bounds.Width, (double)bounds.Height);
		}
		if (!excluded)
		{
			if (this.clipEnabled)
			{
				LayoutNode[] nodes = this.renderContext.GetLayoutIndex().GetNodes((double)(this.renderContext.GetPaginationOffset() + destination.Y), this.renderContext.GetPageInfo().PageHeight, (double)destination.Height);
				this.ReleaseSegments(nodes);
			}
			if (this.renderContext.GetViewportGrid().GetCount() > 0)
			{
				ViewportCell[] cells = this.renderContext.GetViewportGrid().GetCells(this.renderContext.GetPageInfo().PageHeight, (double)bounds.X, (double)(this.renderContext.GetPaginationOffset() + bounds.Y), (double)bounds.Width, (double)bounds.Height);
				this.ReleaseBlocks(cells);
			}
			// The layers set just above apply only to this draw. They are cleared right after it,
			// with ReleaseSegments cleared only when clipping is enabled.
			this.GetSource().DrawImage(source, this.GetDeviceContext().GetTransform(), destination, sourceRect, (uint)record.dwRop, false, mask, true);
			if (this.clipEnabled)
			{
				this.ReleaseSegments(null);
			}
			this.ReleaseBlocks(null);
		}
		// Both bitmaps are disposed whether or not the draw was excluded.
		source.Dispose();
		if (mask != null)
		{
			mask.Dispose();
		}
	}

	/// <summary>
	/// The font is stored in the device context's object table at ihFont, so later selection
	/// records can find it by that index. A non-positive point size returns early and leaves that
	/// slot untouched.
	/// </summary>
	private void PlayCreateFontIndirect(IntPtr recordPtr)
	{
		LogFontRecord record = (LogFontRecord)this.ReadStructure(recordPtr, typeof(LogFontRecord));
		string faceName = record.elfw.lfFaceName;
		float size = record.elfw.lfHeight;
		size = this.ToPointSize(size);
		if (size <= 0f)
		{
			return;
		}
		FontStyle fontStyle = FontStyle.Regular;
		if (record.elfw.lfItalic)
		{
			fontStyle |= FontStyle.Italic;
		}
		if (record.elfw.lfUnderline)
		{
			fontStyle |= FontStyle.Underline;
		}
		if (record.elfw.lfStrikeOut)
		{
			fontStyle |= FontStyle.Strikeout;
		}
		// Only weights above 600 map to bold. A weight of 700 becomes bold, while 600 stays
		// regular.
		if ((int)record.elfw.lfWeight > 600)
		{
			fontStyle |= FontStyle.Bold;
		}
		FontHandle fontHandle = null;
		int index = 0;
		// A face name found in the render context's font collection is built from that in-memory
		// font file rather than a system font. The result is stored as a FontHandle with settings,
		// and the load is logged.
		if (this.renderContext.GetFonts().ContainsKey(faceName))
		{
			MemoryFileHandle fontFile = this.renderContext.GetFonts()[faceName] as MemoryFileHandle;
			FontSettings settings = new FontSettings(fontFile.GetFileName(), fontFile.ToByteArray(), fontFile.GetMetadata(), size, fontStyle, fontFile.IsPersistent(), fontFile.DeletesOnClose());
			fontHandle = new FontHandle(settings, record.elfw);
			index = record.ihFont;
			this.GetDeviceContext().GetObjectTable().SetObject(fontHandle, index);
			DiagnosticLog.Write(StringResolver.Decode(-75906004) + settings.GetName() + StringResolver.Decode(-75905987) + settings.GetSize().ToString() + StringResolver.Decode(-75905598));
			return;
		}
		Font font = null;
		try
		{
			font = new Font(faceName, size, fontStyle);
		}
		catch
		{
			// Construction can fail when a family lacks the requested style. For a regular or bold
			// request, if that style is missing but italic exists, italic is added and
			// construction is retried. Any other failure is rethrown to the caller.
			bool recovered = false;
			FontFamily fontFamily = new FontFamily(faceName);
			if (fontStyle == FontStyle.Regular || (fontStyle & FontStyle.Bold) == FontStyle.Bold)
			{
				if (!fontFamily.IsStyleAvailable(fontStyle) && fontFamily.IsStyleAvailable(FontStyle.Italic))
				{
					fontStyle |= FontStyle.Italic;
					font = new Font(faceName, size, fontStyle);
					recovered = true;
				}
			}
			if (!recovered)
			{
				throw;
			}
		}
		// If GDI+ resolved the face to a different family and the requested name equals one fixed
		// name, the font is rebuilt with another fixed face at the same size and style.
		faceName = faceName.ToLower();
		if (font.Name.ToLower() != faceName && faceName == StringResolver.Decode(-75905573))
		{
			font = new Font(StringResolver.Decode(-75626585), size, fontStyle);
		}
		bool italic = false;
		bool bold = false;
		// Italic and bold flags are read from the font only when it has either style. Each flag is
		// kept only where the Font itself also has that style.
		if (font.Italic || font.Bold)
		{
			EmbeddedFont.ReadFontStyleFlags(font, record.elfw, ref italic, ref bold);
			italic = (italic && font.Italic);
			bold = (bold && font.Bold);
		}
		fontHandle = new FontHandle(font, record.elfw, italic, bold);
		index = record.ihFont;
		this.GetDeviceContext().GetObjectTable().SetObject(fontHandle, index);
	}

	[SecuritySafeCritical]
	private void PlayExtTextOut(IntPtr recordPtr, bool wideChars)
	{
		// Font, font settings and the simulated-style flags are captured from the device context
		// once, at the start of this record.
		ExtTextOutRecord record = (ExtTextOutRecord)this.ReadStructure(recordPtr, typeof(ExtTextOutRecord));
		ExtTextOptions textOptions = (ExtTextOptions)record.emrtext.fOptions;
		Font font = this.GetDeviceContext().GetFont();
		FontSettings fontSettings = this.GetDeviceContext().GetFontSettings();
		bool simulateItalic = this.GetDeviceContext().GetSimulateItalic();
		bool simulateBold = this.GetDeviceContext().GetSimulateBold();
		bool transformed = false;
		GraphicsState savedState = null;
		try
		{
			Matrix2 worldTransform = default(Matrix2);
			// Unlike the blit methods, this check ignores Dx and Dy. A translation-only transform
			// is therefore not prepended, and the origin is mapped with ToDevicePointRaw instead.
			if (GdiNative.GetWorldTransform(this.GetDeviceContext().GetHdc(), ref worldTransform) && (worldTransform.M11 != 1f || worldTransform.M12 != 0f || worldTransform.M21 != 0f || worldTransform.M22 != 1f))
			{
				try
				{
					savedState = this.GetSource().SaveState();
					Matrix matrix = new Matrix(worldTransform.M11, worldTransform.M12, worldTransform.M21, worldTransform.M22, worldTransform.Dx, worldTransform.Dy);
					this.GetSource().MultiplyTransform(matrix, MatrixOrder.Prepend);
					transformed = true;
				}
				catch
				{
				}
			}
			RectangleF bounds = (RectangleF)record.rclBounds;
			// The layout rectangle starts at the bounds' top-left with a huge size, so layout
			// bounds never wrap or cut the text.
			RectangleF layoutRect = new RectangleF((float)record.rclBounds.left, (float)record.rclBounds.top, 2.1474836E+09f, 2.1474836E+09f);
			PointF reference = (PointF)record.emrtext.ptlReference;
			// For right-to-left reading, the bounds' top-left replaces ptlReference as the text
			// origin.
			if ((textOptions & ExtTextOptions.RTLREADING) != 0)
			{
				reference = new PointF((float)record.rclBounds.left, (float)record.rclBounds.top);
			}
			PointF origin = transformed ? reference : this.ToDevicePointRaw(reference);
			int charCount = record.emrtext.nChars;
			int offset = record.emrtext.offString - 2 * MetafileRenderer.IntSize;
			IntPtr stringPtr = new IntPtr(recordPtr.ToInt64() + offset);
			// Wide strings take two bytes per character, so 5 characters copy 10 bytes, while
			// single-byte strings copy 5.
			int byteCount = wideChars ? (charCount * 2) : charCount;
			byte[] bytes = new byte[byteCount];
			Marshal.Copy(stringPtr, bytes, 0, byteCount);
			int[] advances = null;
			float totalAdvance = 0f;
			if (record.emrtext.offDx > 0)
			{
				advances = new int[charCount];
				offset = record.emrtext.offDx - 2 * MetafileRenderer.IntSize;
				IntPtr advancesPtr = new IntPtr(recordPtr.ToInt64() + offset);
				// With PDY set, the array holds x,y pairs and only the x values are kept. For 3
				// characters, 6 ints are read and indices 0, 2 and 4 are used.
				if ((textOptions & ExtTextOptions.PDY) != 0)
				{
					int pairCount = charCount * 2;
					int[] pairs = new int[pairCount];
					Marshal.Copy(advancesPtr, pairs, 0, pairCount);
					for (int i = 0; i < charCount; i++)
					{
						advances[i] = pairs[i * 2];
					}
				}
				else
				{
					Marshal.Copy(advancesPtr, advances, 0, charCount);
				}
				// Right-to-left glyph runs reverse their advances here. The glyph array is
				// reversed later to match.
				if ((textOptions & ExtTextOptions.RTLREADING) != 0 && (textOptions & ExtTextOptions.GLYPH_INDEX) != 0 && advances != null)
				{
					for (int j = 0; j < advances.Length / 2; j++)
					{
						int swap = advances[j];
						advances[j] = advances[advances.Length - j - 1];
						advances[advances.Length - j - 1] = swap;
					}
				}
				// The advances are summed into the expected run width, with the sign dropped.
				// Advances 10, 12 and 11 give 33.
				for (int k = 0; k < advances.Length; k++)
				{
					totalAdvance += (float)advances[k];
				}
				if (totalAdvance < 0f)
				{
					totalAdvance = -totalAdvance;
				}
			}
			bool useGlyphs = false;
			ushort[] glyphs = null;
			string text = string.Empty;
			if (this.GetDeviceContext().GetLogFont() != null)
			{
				string lowerFaceName = this.GetDeviceContext().GetLogFont().lfFaceName.ToLower();
				// For a fixed set of face names, the glyph-index option is cleared, so the bytes
				// are decoded as characters instead.
				if (lowerFaceName == StringResolver.Decode(-75905573) || lowerFaceName == StringResolver.Decode(-75905579) || lowerFaceName == StringResolver.Decode(-75905543) || lowerFaceName == StringResolver.Decode(-75905656) || lowerFaceName == StringResolver.Decode(-75905660) || lowerFaceName == StringResolver.Decode(-75905622) || lowerFaceName == StringResolver.Decode(-75905625))
				{
					textOptions &= ~ExtTextOptions.GLYPH_INDEX;
				}
			}
			// Glyph output needs a Font or font settings. An empty glyph list ends the record with
			// nothing drawn.
			if ((textOptions & ExtTextOptions.GLYPH_INDEX) != 0 && (font != null || fontSettings != null))
			{
				useGlyphs = true;
				glyphs = this.ConvertBytesToUshorts(bytes);
				if (glyphs == null || glyphs.Length == 0)
				{
					return;
				}
				EmbeddedFont embeddedFont;
				if (fontSettings != null)
				{
					embeddedFont = ((LayeredGraphics)this.GetSource()).CreateStyledDescriptor(fontSettings);
				}
				else
				{
					embeddedFont = ((LayeredGraphics)this.GetSource()).CreateStyledText(font, simulateItalic, simulateBold);
				}
				if (embeddedFont != null)
				{
					int glyphLimit = -1;
					if (embeddedFont.GetFontFileInfo() != null)
					{
						glyphLimit = embeddedFont.GetFontFileInfo().GetGlyphCount();
					}
					bool outOfRange = false;
					// The glyphs are checked against the embedded font's glyph count. If any index
					// is out of range, the Font is replaced by a fixed face with the same size,
					// style and unit.
					if (glyphLimit > 0)
					{
						foreach (ushort glyph in glyphs)
						{
							if ((int)glyph >= glyphLimit)
							{
								outOfRange = true;
								break;
							}
						}
					}
					if (outOfRange && font != null)
					{
						font = new Font(StringResolver.Decode(-75948012), font.Size, font.Style, font.Unit);
					}
				}
			}
			else
			{
				useGlyphs = false;
				if (wideChars)
				{
					text = Encoding.Unicode.GetString(bytes);
				}
				else
				{
					text = Encoding.ASCII.GetString(bytes);
				}
				// A string that is empty or all whitespace ends the record. The finally block
				// still restores any prepended transform.
				if (text == null || text.Trim().Length == 0)
				{
					return;
				}
			}
			FontFamily2 fontFamily;
			if (fontSettings != null)
			{
				fontFamily = fontSettings.GetFamily();
			}
			else
			{
				// GetOutlineMetrics receives the font by reference and may replace it with the one
				// used for drawing.
				fontFamily = this.GetOutlineMetrics(ref font);
			}
			// When the bounds hold the empty sentinel, the current clip bounds are used for both
			// the fill and the layout. An empty clip means nothing is drawn.
			if (record.rclBounds.Width < 0 && record.rclBounds.Height < 0 && record.rclBounds.TopLeft.X == 0 && record.rclBounds.TopLeft.Y == 0)
			{
				if (this.ClipBounds.IsEmpty)
				{
					return;
				}
				bounds = this.ClipBounds;
				layoutRect = this.ClipBounds;
			}
			PointF location = origin;
			bool locationChanged = true;
			// CreateStringFormat may move the origin and reports whether it did. The layout
			// rectangle follows the new origin when the origin moved or a transform is active.
			StringFormat stringFormat = this.CreateStringFormat(text, fontFamily, ref location, useGlyphs, ref locationChanged);
			if (locationChanged || transformed)
			{
				layoutRect.Location = location;
			}
			if ((textOptions & (ExtTextOptions.CLIPPED | ExtTextOptions.OPAQUE)) != 0)
			{
				stringFormat.FormatFlags &= ~StringFormatFlags.NoClip;
				// With OPAQUE set, the bounds are first filled with the background color. The fill
				// is subject to the same exclusion test and layer bracketing as the text.
				if ((textOptions & ExtTextOptions.OPAQUE) != 0)
				{
					using (SolidBrush solidBrush = new SolidBrush(this.GetDeviceContext().GetBackgroundColor()))
					{
						RectangleF fillBounds = bounds;
						bool excluded = false;
						if (this.renderContext.GetExclusionAreas().GetCount() > 0)
						{
							excluded = this.renderContext.GetExclusionAreas().Intersects((double)fillBounds.X, (double)(this.renderContext.GetPaginationOffset() + fillBounds.Y), (double)fillBounds.Width, (double)fillBounds.Height);
						}
						if (!excluded)
						{
							if (this.clipEnabled)
							{
								LayoutNode[] nodes = this.renderContext.GetLayoutIndex().GetNodes((double)(this.renderContext.GetPaginationOffset() + bounds.Y), this.renderContext.GetPageInfo().PageHeight, (double)bounds.Height);
								this.ReleaseSegments(nodes);
							}
							if (this.renderContext.GetViewportGrid().GetCount() > 0)
							{
								ViewportCell[] cells = this.renderContext.GetViewportGrid().GetCells(this.renderContext.GetPageInfo().PageHeight, (double)fillBounds.X, (double)(this.renderContext.GetPaginationOffset() + fillBounds.Y), (double)fillBounds.Width, (double)fillBounds.Height);
								this.ReleaseBlocks(cells);
							}
							this.GetSource().FillRectangles(solidBrush, new RectangleF[]
							{
								bounds
							});
							if (this.clipEnabled)
							{
								this.ReleaseSegments(null);
							}
							this.ReleaseBlocks(null);
						}
					}
				}
			}
			else
			{
				// Unclipped text gets no clipping, no wrapping and no trimming.
				stringFormat.FormatFlags |= StringFormatFlags.NoClip;
				stringFormat.FormatFlags |= StringFormatFlags.NoWrap;
				stringFormat.Trimming = StringTrimming.None;
			}
			if ((textOptions & ExtTextOptions.RTLREADING) != 0)
			{
				stringFormat.FormatFlags |= StringFormatFlags.DirectionRightToLeft;
			}
			// Glyph runs never keep the right-to-left flag. Their order is handled instead by
			// reversing the glyph array below.
			if ((textOptions & ExtTextOptions.GLYPH_INDEX) != 0 && (stringFormat.FormatFlags & StringFormatFlags.DirectionRightToLeft) != 0)
			{
				stringFormat.FormatFlags &= ~StringFormatFlags.DirectionRightToLeft;
			}
			if ((textOptions & ExtTextOptions.RTLREADING) != 0 && (textOptions & ExtTextOptions.GLYPH_INDEX) != 0 && glyphs != null)
			{
				for (int l = 0; l < glyphs.Length / 2; l++)
				{
					ushort swap = glyphs[l];
					glyphs[l] = glyphs[glyphs.Length - l - 1];
					glyphs[glyphs.Length - l - 1] = swap;
				}
			}
			// When clipping is off, the text bounds, offset by the pagination offset, are reported
			// to the text marker. If the text contains a fixed marker string, an extra mark is
			// added and that string is removed from the drawn text.
			if (!this.clipEnabled)
			{
				if (useGlyphs || (!useGlyphs && text.Trim() != string.Empty))
				{
					if (this.renderContext != null && this.renderContext.GetTextMarker() != null)
					{
						RectangleF markBounds = bounds;
						markBounds.Y += this.renderContext.GetPaginationOffset();
						this.renderContext.GetTextMarker().Mark(markBounds, null);
						if (!useGlyphs && text.Contains(StringResolver.Decode(-75905610)))
						{
							this.renderContext.GetTextMarker().Mark(markBounds.Y, Alignment4.Before, markBounds, false);
							text = text.Replace(StringResolver.Decode(-75905610), string.Empty);
						}
					}
				}
			}
			// Character spacing spreads the gap between the recorded and measured widths over the
			// gaps between characters. With expected 120, measured 100 and 5 characters, the
			// spacing is 20 / 4 = 5. With no advances, or on any failure, the spacing stays 0.
			float expectedWidth = totalAdvance;
			this.GetDeviceContext().GetTextExtra();
			float spacing = 0f;
			try
			{
				int count = useGlyphs ? glyphs.Length : text.Length;
				Font2 textFont;
				if (fontSettings != null)
				{
					textFont = ((LayeredGraphics)this.GetSource()).CreateTextLayoutFromDescriptor(fontSettings);
				}
				else
				{
					textFont = (useGlyphs ? ((LayeredGraphics)this.GetSource()).CreateGlyphLayout(glyphs, font) : ((LayeredGraphics)this.GetSource()).CreateTextLayout(text, font));
				}
				SizeF measured = SizeF.Empty;
				if (this.clipEnabled)
				{
					// Under clipping, the text is measured on the host of the first layout node
					// rather than on the primary target.
					measured = this.renderContext.GetLayoutIndex().GetNodes()[0].GetHost().MeasureString(text, glyphs, useGlyphs, textFont, null);
				}
				else
				{
					measured = ((LayeredGraphics)this.GetSource()).GetPrimary().MeasureString(text, glyphs, useGlyphs, textFont, null);
				}
				// The measurement is in points, so it is converted to pixels before being compared
				// with the advances.
				float measuredWidth = DrawingHelpers.ConvertUnits(measured.Width, MeasureUnit.Point, MeasureUnit.Pixel);
				float difference = 0f;
				if (expectedWidth > 0f)
				{
					difference = expectedWidth - measuredWidth;
				}
				if (difference != 0f)
				{
					if (count > 1)
					{
						spacing = difference / (float)(count - 1);
					}
					else if (count == 1)
					{
						spacing = 0f;
					}
				}
			}
			catch
			{
				spacing = 0f;
			}
			try
			{
				RectangleF textBounds = bounds;
				bool excluded = false;
				if (this.renderContext.GetExclusionAreas().GetCount() > 0)
				{
					excluded = this.renderContext.GetExclusionAreas().Intersects((double)textBounds.X, (double)(this.renderContext.GetPaginationOffset() + textBounds.Y), (double)textBounds.Width, (double)textBounds.Height);
				}
				if (!excluded)
				{
					if (this.clipEnabled)
					{
						LayoutNode[] nodes = this.renderContext.GetLayoutIndex().GetNodes((double)(this.renderContext.GetPaginationOffset() + textBounds.Y), this.renderContext.GetPageInfo().PageHeight, (double)textBounds.Height);
						this.ReleaseSegments(nodes);
					}
					if (this.renderContext.GetViewportGrid().GetCount() > 0)
					{
						ViewportCell[] cells = this.renderContext.GetViewportGrid().GetCells(this.renderContext.GetPageInfo().PageHeight, (double)textBounds.X, (double)(this.renderContext.GetPaginationOffset() + textBounds.Y), (double)textBounds.Width, (double)textBounds.Height);
						this.ReleaseBlocks(cells);
					}
					RectangleF markerBounds = RectangleF.Empty;
					RectangleF recordBounds = GlyphBounds.ConvertF(record.rclBounds);
					bool markTextBounds = true;
					if (this.renderContext != null && this.renderContext.GetPageInfo() != null)
					{
						markTextBounds = this.renderContext.GetPageInfo().MarkTextBounds;
					}
					// Marker bounds are produced only when MarkTextBounds is on, the page info is
					// absent, or both hold, and only with zero text extra and no transform. They
					// are the record bounds grown by 1 and 5.
					if (markTextBounds && this.GetDeviceContext().GetTextExtra() == 0f && !transformed)
					{
						bool widthDiffers = expectedWidth > 0f && Math.Abs(expectedWidth - recordBounds.Width) > 15f;
						bool belowBounds = layoutRect.Y > recordBounds.Bottom;
						if (widthDiffers || belowBounds)
						{
							markerBounds = recordBounds;
							// When only the width differs by more than 15, the width grows by 1
							// and the height by 5. When only the layout starts below the bounds,
							// the width grows by 5 and the height by 1. When both hold, each grows
							// by 1.
							markerBounds.Width += (widthDiffers ? 1f : 5f);
							markerBounds.Height += (belowBounds ? 1f : 5f);
						}
					}
					this.DrawText(text, font, fontSettings, glyphs, useGlyphs, stringFormat, layoutRect, fontFamily, spacing, locationChanged, markerBounds, simulateItalic, simulateBold);
					if (this.clipEnabled)
					{
						this.ReleaseSegments(null);
					}
					this.ReleaseBlocks(null);
				}
			}
			catch (Exception)
			{
				// A failed draw still clears both layer sets before the exception is swallowed, so
				// the failure cannot leave layers behind for the next record.
				if (this.clipEnabled)
				{
					this.ReleaseSegments(null);
				}
				this.ReleaseBlocks(null);
			}
			// When bit 1 of the playback flags is set, the record is also replayed on the native
			// HDC. Glyph indices are cast to chars one for one, and the call's result goes to
			// HandleLastError.
			if (((int)this.GetDeviceContext().GetPlaybackFlags() & 1) > 0)
			{
				offset = record.emrtext.offDx - 2 * MetafileRenderer.IntSize;
				IntPtr advancesPtr = new IntPtr(recordPtr.ToInt64() + offset);
				PackedPoint2 referencePoint = record.emrtext.ptlReference;
				string cpText = useGlyphs ? new string(Array.ConvertAll(glyphs, g => (char)g)) : text;
				MetafileRenderer.HandleLastError(GdiNative.ExtTextOut(this.GetDeviceContext().GetHdc(), referencePoint.x, referencePoint.y, record.emrtext.fOptions, ref record.emrtext.rcl, cpText, cpText.Length, advancesPtr));
			}
			stringFormat.Dispose();
		}
		finally
		{
			// This restore runs on every exit after the prepend, including the early returns
			// above.
			if (transformed && savedState != null)
			{
				this.GetSource().Restore(savedState);
			}
		}
	}

	/// <summary>
	/// Passing null clears the extra layers. Every set call in this class is followed by such a
	/// clear once its draw is done.
	/// </summary>
	private void ReleaseSegments(LayoutNode[] segments)
	{
		LayeredGraphics graphics = (LayeredGraphics)this.GetSource();
		graphics.SetExtraLayers(segments);
	}

	/// <summary>
	/// Post layers work like the extra layers: they are set from viewport cells before a draw and
	/// cleared with null after it.
	/// </summary>
	private void ReleaseBlocks(ViewportCell[] blocks)
	{
		LayeredGraphics graphics = (LayeredGraphics)this.GetSource();
		graphics.SetPostLayers(blocks);
	}

	private Graphics GetGraphics()
	{
		return ((LayeredGraphics)this.GetSource()).GetGraphics();
	}

	/// <summary>
	/// Decodes a poly-text record with the same record layout as ExtTextOut but does no drawing. It
	/// only reports the text bounds to the text marker.
	/// </summary>
	[SecuritySafeCritical]
	private void PlayPolyTextOut(IntPtr recordPtr, bool wideChars)
	{
		ExtTextOutRecord record = (ExtTextOutRecord)this.ReadStructure(recordPtr, typeof(ExtTextOutRecord));
		RectangleF bounds = (RectangleF)record.rclBounds;
		int charCount = record.emrtext.nChars;
		int offset = record.emrtext.offString - 2 * MetafileRenderer.IntSize;
		IntPtr stringPtr = new IntPtr(recordPtr.ToInt64() + offset);
		int byteCount = wideChars ? (charCount * 2) : charCount;
		byte[] bytes = new byte[byteCount];
		Marshal.Copy(stringPtr, bytes, 0, byteCount);
		bool useGlyphs = false;
		ushort[] glyphs = null;
		string text = string.Empty;
		// Option bit 16 is read as glyph-index output, so the bytes are paired into indices rather
		// than decoded as text.
		if ((record.emrtext.fOptions & 16) != 0)
		{
			useGlyphs = true;
			glyphs = this.ConvertBytesToUshorts(bytes);
			if (glyphs == null || glyphs.Length == 0)
			{
				return;
			}
		}
		else
		{
			useGlyphs = false;
			if (wideChars)
			{
				text = Encoding.Unicode.GetString(bytes);
			}
			else
			{
				text = Encoding.ASCII.GetString(bytes);
			}
			if (text == null || text.Length == 0)
			{
				return;
			}
		}
		// Unlike ExtTextOut, sentinel bounds end the record here, with no fallback to the clip
		// bounds.
		if (record.rclBounds.Width < 0 && record.rclBounds.Height < 0 && record.rclBounds.TopLeft.X == 0 && record.rclBounds.TopLeft.Y == 0)
		{
			return;
		}
		if (useGlyphs || (!useGlyphs && text.Trim() != string.Empty))
		{
			if (this.renderContext != null && this.renderContext.GetTextMarker() != null)
			{
				RectangleF markBounds = bounds;
				markBounds.Y += this.renderContext.GetPaginationOffset();
				this.renderContext.GetTextMarker().Mark(markBounds, null);
				if (!useGlyphs && text.Contains(StringResolver.Decode(-75905610)))
				{
					this.renderContext.GetTextMarker().Mark(markBounds.Y, Alignment4.Before, markBounds, false);
					text = text.Replace(StringResolver.Decode(-75905610), string.Empty);
				}
			}
		}
	}

	/// <summary>
	/// Pairs bytes little-endian into 16-bit values. Bytes 0x34 then 0x12 give 0x1234, and 6 bytes
	/// give 3 values.
	/// </summary>
	private ushort[] ConvertBytesToUshorts(byte[] bytes)
	{
		ushort[] values = new ushort[bytes.Length / 2];
		int byteIndex = 0;
		int valueIndex = 0;
		while (byteIndex < bytes.Length)
		{
			ushort value = (ushort)((int)bytes[byteIndex++] + ((int)bytes[byteIndex++] << 8));
			values[valueIndex++] = value;
		}
		return values;
	}

	/// <summary>
	/// Builds the pattern from the record's embedded DIB and stores it at ihBrush as a
	/// TextureBrush. If no bitmap results, the slot is left unchanged.
	/// </summary>
	private void PlayCreateDibPatternBrush(IntPtr recordPtr)
	{
		DibRecord record = (DibRecord)this.ReadStructure(recordPtr, typeof(DibRecord));
		int infoOffset = record.offBmi;
		infoOffset -= 2 * MetafileRenderer.IntSize;
		IntPtr infoPtr = new IntPtr(recordPtr.ToInt64() + infoOffset);
		this.ReadStructure(infoPtr, typeof(BitmapInfoHeader));
		int bitsOffset = record.offBits;
		uint bitsSize = record.cbBits;
		Bitmap image = this.CreateBitmapFromDib(bitsOffset, bitsSize, recordPtr, infoPtr, record.iUsage);
		if (image != null)
		{
			TextureBrush brush = new TextureBrush(image);
			int index = record.ihBrush;
			this.GetDeviceContext().GetObjectTable().SetObject(brush, index);
		}
	}

	/// <summary>
	/// The mode is applied to the native HDC, so later native calls on that handle use it.
	/// </summary>
	[SecuritySafeCritical]
	private void PlaySetStretchBltMode(IntPtr recordPtr)
	{
		ModeInfo record = (ModeInfo)this.ReadStructure(recordPtr, typeof(ModeInfo));
		GdiNative.SetStretchBltMode(this.GetDeviceContext().GetHdc(), record.iMode);
	}

	/// <summary>
	/// The layout value is applied to the native HDC, as with the stretch mode above.
	/// </summary>
	[SecuritySafeCritical]
	private void PlaySetLayout(IntPtr recordPtr)
	{
		ModeInfo record = (ModeInfo)this.ReadStructure(recordPtr, typeof(ModeInfo));
		GdiNative.SetLayout(this.GetDeviceContext().GetHdc(), record.iMode);
	}
}
