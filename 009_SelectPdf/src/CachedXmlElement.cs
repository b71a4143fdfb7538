/*
 * Supplies four helpers. CachedXmlElement wraps a metadata XML element that either already exists
 * in the document or is newly created, hands out child value items cached by name, and in
 * BuildContent resolves its prefix and appends a child carrying a namespace attribute. SortKey
 * orders objects by an integer Order value. TiledView splits a single-tile image source into a
 * grid, recomputes per-level bounds whenever the current tile changes, and shifts coordinates when
 * it delegates to the source. BitPackWriter turns packed one-bit rows into a Group 4 bit stream,
 * coding each row against the previous one and ending with an end-of-block marker.
 */
using System;
using System.Collections;
using System.Diagnostics;

/// <summary>
/// Subclasses supply the element name, the namespace and a callback that runs after BuildContent.
/// The flag `that`, set from the constructor's existing argument, chooses between reusing a node
/// already in the document and creating a new one.
/// </summary>
public abstract class CachedXmlElement : XmlElementWrapper2
{
	/// <summary>
	/// Child items keyed by name, holding XmlValueElement2 and XmlValueField objects side by side.
	/// It stays null until the constructor body runs, so BuildContent does nothing before then.
	/// </summary>
	private Hashtable dict;

	private bool that;

	/// <summary>
	/// Set only at the end of BuildContent, so ExistsInDocument reports false until a build has
	/// completed.
	/// </summary>
	private bool built;

	protected abstract string ElementName();

	protected abstract string ElementNamespace();

	protected abstract void OnCommitted();

	/// <summary>
	/// Field initializers run before the base constructor, so IsSkipped returns true for any call
	/// made during base construction. The constructor body then sets it to false.
	/// </summary>
	private bool inited = true;

	internal CachedXmlElement(PdfaMetadataWriter writer, System.Xml.XmlNode parentNode, string prefix, string localName, string namespaceUri, bool existing)
		: base(writer, parentNode, prefix, localName, namespaceUri)
	{
		// These fields are assigned before ApplyChanges so that it runs with the existing flag
		// known and the cache in place.
		that = existing;
		inited = false;
		dict = new Hashtable();
		ApplyChanges();
	}

	/// <summary>
	/// An existing element comes from GetElement, and a new one is searched for under the host node
	/// with FindElement. A null result throws ArgumentNullException rather than being returned.
	/// </summary>
	protected internal System.Xml.XmlElement ResolveElement()
	{
		System.Xml.XmlElement element = null;
		if (that)
			element = GetElement();
		else
			element = FindElement();
		if (element == null)
			throw new System.ArgumentNullException(StringResolver.Decode(-75942838));
		return element;
	}

	protected override void BuildContent()
	{
		// The dict check makes this a no-op when it is reached before the constructor body has
		// created the cache.
		if (dict != null)
		{
			GetDefinition().ResolvePrefix(ElementName(), ElementNamespace());
			// For an existing element the base content is not rebuilt; only the attribute child is
			// appended.
			if (!that)
				base.BuildContent();
			AppendAttribute();
			OnCommitted();
			// Set last, so if OnCommitted throws, ExistsInDocument keeps reporting false.
			built = true;
		}
	}

	/// <summary>
	/// The branching is the reverse of ResolveElement: a new element is made by the base class,
	/// while an existing one is located with FindElement.
	/// </summary>
	protected override System.Xml.XmlElement CreateElement()
	{
		System.Xml.XmlElement element = null;
		if (!that)
			element = base.CreateElement();
		else
			element = FindElement();
		if (element == null)
			throw new System.ArgumentNullException(StringResolver.Decode(-75942838));
		return element;
	}

	protected override bool IsSkipped()
	{
		return this.inited;
	}

	protected override bool ExistsInDocument()
	{
		bool exists = false;
		if (built)
			exists = base.ExistsInDocument();
		return exists;
	}

	/// <summary>
	/// Builds an uncached item under the element from ResolveElement, so it throws when that
	/// element cannot be found.
	/// </summary>
	protected XmlValueElement2 CreateItem(string _textnode)
	{
		if (_textnode == null)
			throw new System.ArgumentNullException(StringResolver.Decode(-75942848));
		return CreateItem(_textnode, this.ResolveElement());
	}

	/// <summary>
	/// Returns the cached item for the name, or creates and stores one. Because the lookup uses
	/// `as`, a name already cached as an XmlValueField is overwritten with a new XmlValueElement2.
	/// </summary>
	protected XmlValueElement2 GetItem(string _textnode)
	{
		XmlValueElement2 item = null;
		if (_textnode == null)
			throw new System.ArgumentNullException(StringResolver.Decode(-75942817));
		item = dict[_textnode] as XmlValueElement2;
		if (item == null)
		{
			item = CreateItem(_textnode);
			dict[_textnode] = item;
		}
		return item;
	}

	protected XmlValueElement2 CreateItem(string _textnode, System.Xml.XmlNode _hostNode)
	{
		XmlValueElement2 item = null;
		if (_textnode == null)
			throw new System.ArgumentNullException(StringResolver.Decode(-75942806));
		if (_hostNode == null)
			throw new System.ArgumentNullException(StringResolver.Decode(-75942815));
		item = new XmlValueElement2(GetDefinition(), _hostNode, ElementName(), _textnode, ElementNamespace());
		return item;
	}

	/// <summary>
	/// Shares the cache with the one-argument overload. A name first requested under one host node
	/// returns that same item later, even when a different host node is passed.
	/// </summary>
	protected XmlValueElement2 GetItem(string _textnode, System.Xml.XmlNode _hostNode)
	{
		XmlValueElement2 item = null;
		if (_textnode == null)
			throw new System.ArgumentNullException(StringResolver.Decode(-75942788));
		if (_hostNode == null)
			throw new System.ArgumentNullException(StringResolver.Decode(-75942901));
		item = dict[_textnode] as XmlValueElement2;
		if (item == null)
		{
			item = CreateItem(_textnode, _hostNode);
			dict[_textnode] = item;
		}
		return item;
	}

	/// <summary>
	/// ArrayKind.NONE is rejected with ArgumentException. The field is always placed under the
	/// element from ResolveElement.
	/// </summary>
	protected XmlValueField CreateItem(string name, ArrayKind kind)
	{
		if (name == null)
			throw new System.ArgumentNullException(StringResolver.Decode(-75942906));
		if (kind == ArrayKind.NONE)
			throw new System.ArgumentException(StringResolver.Decode(-75942675), StringResolver.Decode(-75942883));
		return new XmlValueField(GetDefinition(), ResolveElement(), ElementName(), name, ElementNamespace(), kind);
	}

	/// <summary>
	/// The kind is used only when nothing is cached under the name, so a cached field is returned
	/// even if it was created with a different kind.
	/// </summary>
	protected XmlValueField GetItem(string name, ArrayKind kind)
	{
		XmlValueField field = null;
		if (name == null)
			throw new System.ArgumentNullException(StringResolver.Decode(-75942872));
		field = dict[name] as XmlValueField;
		if (field == null)
		{
			field = CreateItem(name, kind);
			dict[name] = field;
		}
		return field;
	}

	/// <summary>
	/// Appends a qualified child element to the host node and gives it an attribute named by a
	/// decoded prefix joined to ElementName(), in ElementNamespace(). Each call appends another
	/// child.
	/// </summary>
	protected void AppendAttribute()
	{
		System.Xml.XmlElement element = null;
		System.Xml.XmlNode host = GetHostNode();
		element = GetDefinition().CreateQualifiedElement(StringResolver.Decode(-75567277), StringResolver.Decode(-75567255), StringResolver.Decode(-75567233));
		host.AppendChild(element);
		System.Xml.XmlAttribute attribute = GetDefinition().CreateAttribute2(StringResolver.Decode(-75942133) + ElementName(), ElementNamespace());
		element.Attributes.Append(attribute);
	}

	private System.Xml.XmlElement FindElement()
	{
		// An XPath query using the definition's namespace manager; a match that is not an
		// XmlElement yields null.
		return GetHostNode().SelectSingleNode(StringResolver.Decode(-75942873), GetDefinition().GetNamespaceManager()) as System.Xml.XmlElement;
	}

	/// <summary>
	/// An existing element is hosted by GetNode, and a new one by GetElement.
	/// </summary>
	private System.Xml.XmlNode GetHostNode()
	{
		if (that)
			return GetNode();
		return GetElement();
	}
}

/// <summary>
/// Only Order takes part in comparison; Depth and Tag are carried along without affecting it.
/// </summary>
internal sealed class SortKey : IComparable
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int idx;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int idy;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int pcs;

	public int Depth()
	{
		return this.idy;
	}

	public void Depth(int value)
	{
		if (this.idy != value)
			this.idy = value;
	}

	public int Order()
	{
		return this.idx;
	}

	public void Order(int value)
	{
		if (this.idx != value)
			this.idx = value;
	}

	public int Tag()
	{
		return this.pcs;
	}

	public void Tag(int value)
	{
		this.pcs = value;
	}

	/// <summary>
	/// Any argument that is not a SortKey, including null, gives -1. Otherwise the sign of the
	/// Order difference decides; for example, Order 3 against 7 gives -4.
	/// </summary>
	public int CompareTo(object obj)
	{
		SortKey other = obj as SortKey;
		if (other == null)
			return -1;
		return this.Order() - other.Order();
	}
}

/// <summary>
/// The grid is anchored at tileOriginX/Y. The image starts at imageX/Y and extends by the source's
/// Right()/Bottom(). One tile at a time is current, and its bounds are exposed through the
/// overrides.
/// </summary>
internal sealed class TiledView : PlaneSourceBase, ITransform, IBounds
{
	private ITransform source;

	private int imageX;

	private int imageY;

	private int tileOriginX;

	private int tileOriginY;

	private int tileWidth;

	private int tileHeight;

	private int tilesAcross;

	private int tilesDown;

	/// <summary>
	/// Per-level sizes and start coordinates of the current tile. They are allocated on the first
	/// SetPrimaryOffsetAt using the source's LevelCount and reused afterwards.
	/// </summary>
	private int[] levelWidths;

	private int[] levelHeights;

	private int[] levelStartX;

	private int[] levelStartY;

	private int currentTileX;

	private int currentTileY;

	private int currentWidth;

	private int currentHeight;

	internal TiledView(ITransform _cross, int _ximage, int _yimage, int _xorig, int _yorig, int _xsize, int _ysize)
		: base(_cross)
	{
		this.source = _cross;
		this.imageX = _ximage;
		this.imageY = _yimage;
		this.tileOriginX = _xorig;
		this.tileOriginY = _yorig;
		this.tileWidth = _xsize;
		this.tileHeight = _ysize;
		// The source must be a single tile at tile index 0,0.
		if (_cross.Area() != 1)
			throw new System.ArgumentException(StringResolver.Decode(-75949704));
		if (_cross.Index() != 0 || _cross.Position() != 0)
			throw new System.ArgumentException(StringResolver.Decode(-75949822));
		if (this.imageX < 0 || this.imageY < 0 || this.tileOriginX < 0 || this.tileOriginY < 0 || this.tileWidth < 0 || this.tileHeight < 0 || this.tileOriginX > this.imageX || this.tileOriginY > this.imageY)
			throw new System.ArgumentException(StringResolver.Decode(-75949783));
		// A zero tile size means a single tile spanning from the origin to the image's far edge.
		if (0 == this.tileWidth)
			this.tileWidth = this.imageX + ((IBounds)_cross).Right() - this.tileOriginX;
		if (0 == this.tileHeight)
			this.tileHeight = this.imageY + ((IBounds)_cross).Bottom() - this.tileOriginY;
		// Moves the origin forward by whole tiles to the last boundary not past the image offset.
		// With imageX 100, origin 10 and width 32, it adds (90/32)*32 = 64, giving 74.
		if (this.imageX - this.tileOriginX >= this.tileWidth)
			this.tileOriginX += (this.imageX - this.tileOriginX) / this.tileWidth * this.tileWidth;
		if (this.imageY - this.tileOriginY >= this.tileHeight)
			this.tileOriginY += (this.imageY - this.tileOriginY) / this.tileHeight * this.tileHeight;
		// Counts tiles from the tile origin to the image's far edge, rounding up. With imageX 100,
		// origin 74, Right() 200 and width 32, ceil(226/32) = 8.
		this.tilesAcross = (int)System.Math.Ceiling((double)(this.imageX + ((IBounds)_cross).Right() - this.tileOriginX) / (double)this.tileWidth);
		this.tilesDown = (int)System.Math.Ceiling((double)(this.imageY + ((IBounds)_cross).Bottom() - this.tileOriginY) / (double)this.tileHeight);
	}

	public override int MinX()
	{
		return this.currentWidth;
	}

	public override int MinY()
	{
		return this.currentHeight;
	}

	/// <summary>
	/// The current tile's row-major index; tile (3,2) with 10 tiles across gives 23.
	/// </summary>
	public override int Capacity()
	{
		return this.currentTileY * this.tilesAcross + this.currentTileX;
	}

	public override int Scale()
	{
		return this.tileOriginX;
	}

	public override int Offset()
	{
		return this.tileOriginY;
	}

	public override int Index()
	{
		return this.imageX;
	}

	public override int Position()
	{
		return this.imageY;
	}

	public override int Left()
	{
		return this.tileWidth;
	}

	public override int Top()
	{
		return this.tileHeight;
	}

	/// <summary>
	/// Valid only after SetPrimaryOffsetAt has filled the per-level arrays, and only for levels
	/// below the source's LevelCount.
	/// </summary>
	public override int GetFirstValueAt(int component, int level)
	{
		return levelWidths[level];
	}

	public override int GetSecondValueAt(int component, int level)
	{
		return levelHeights[level];
	}

	public int Rotate(int value)
	{
		return this.source.Rotate(value);
	}

	/// <summary>
	/// Rejects negative positions and any size larger than the current tile at that level. It then
	/// subtracts the image offset divided by the level's divisor, rounded up, delegates to the
	/// source, and adds the shift back. For example, imageX 100 and divisor 4 give a shift of 25.
	/// </summary>
	public PixelFormat2 CombineState(PixelFormat2 state, int level)
	{
		if (state.x < 0 || state.y < 0 || state.stride > levelWidths[level] || state.height > levelHeights[level])
			throw new System.ArgumentException(StringResolver.Decode(-75950360));
		int shiftX = (int)System.Math.Ceiling((double)this.imageX / (double)((IBounds)this.source).GetFirstValueFor(level));
		int shiftY = (int)System.Math.Ceiling((double)this.imageY / (double)((IBounds)this.source).GetSecondValueFor(level));
		state.x -= shiftX;
		state.y -= shiftY;
		state = this.source.CombineState(state, level);
		state.x += shiftX;
		state.y += shiftY;
		return state;
	}

	/// <summary>
	/// Same check and coordinate shift as CombineState, but delegating to the source's MergeState.
	/// </summary>
	public PixelFormat2 MergeState(PixelFormat2 state, int level)
	{
		if (state.x < 0 || state.y < 0 || state.stride > levelWidths[level] || state.height > levelHeights[level])
			throw new System.ArgumentException(StringResolver.Decode(-75950360));
		int shiftX = (int)System.Math.Ceiling((double)this.imageX / (double)((IBounds)this.source).GetFirstValueFor(level));
		int shiftY = (int)System.Math.Ceiling((double)this.imageY / (double)((IBounds)this.source).GetSecondValueFor(level));
		state.x -= shiftX;
		state.y -= shiftY;
		state = this.source.MergeState(state, level);
		state.x += shiftX;
		state.y += shiftY;
		return state;
	}

	/// <summary>
	/// Throws for indices outside the grid; otherwise makes the tile current and recomputes its
	/// full-resolution and per-level bounds.
	/// </summary>
	public override void SetPrimaryOffsetAt(int tileX, int tileY)
	{
		if (tileX < 0 || tileY < 0 || tileX >= tilesAcross || tileY >= tilesDown)
			throw new System.ArgumentException(StringResolver.Decode(-75950456));
		currentTileX = tileX;
		currentTileY = tileY;
		int level;
		int levels;
		// The first column and row start at the image offset, and the last ones end at the image
		// edge, so edge tiles are clipped. With imageX 100, origin 74 and width 32, tile 0 spans
		// 100 to 106, a width of 6.
		int startX = (tileX != 0) ? (tileOriginX + tileX * tileWidth) : imageX;
		int startY = (tileY != 0) ? (tileOriginY + tileY * tileHeight) : imageY;
		int endX = (tileX != this.tilesAcross - 1) ? (tileOriginX + (tileX + 1) * this.tileWidth) : imageX + ((IBounds)source).Right();
		int endY = (tileY != this.tilesDown - 1) ? (tileOriginY + (tileY + 1) * this.tileHeight) : imageY + ((IBounds)source).Bottom();
		currentWidth = endX - startX;
		currentHeight = endY - startY;
		levels = ((IBounds)source).LevelCount();
		if (this.levelWidths == null)
			this.levelWidths = new int[levels];
		if (this.levelHeights == null)
			this.levelHeights = new int[levels];
		if (levelStartX == null)
			levelStartX = new int[levels];
		if (levelStartY == null)
			levelStartY = new int[levels];
		// Each level's start and end are the full-resolution values divided by that level's
		// divisors and rounded up. With divisor 2, 100..106 becomes start 50 and width 53 - 50 =
		// 3.
		for (level = 0; level < levels; level++)
		{
			levelStartX[level] = (int)System.Math.Ceiling((double)startX / (double)((IBounds)source).GetFirstValueFor(level));
			levelStartY[level] = (int)System.Math.Ceiling((double)startY / (double)((IBounds)source).GetSecondValueFor(level));
			levelWidths[level] = (int)System.Math.Ceiling((double)endX / (double)((IBounds)source).GetFirstValueFor(level)) - levelStartX[level];
			levelHeights[level] = (int)System.Math.Ceiling((double)endY / (double)((IBounds)source).GetSecondValueFor(level)) - levelStartY[level];
		}
	}

	/// <summary>
	/// Steps to the next tile in row-major order, wrapping to the first column of the next row.
	/// Calling it on the last tile throws.
	/// </summary>
	public override void Normalize()
	{
		if (this.currentTileX == this.tilesAcross - 1 && this.currentTileY == this.tilesDown - 1)
			throw new System.Exception();
		if (this.currentTileX < this.tilesAcross - 1)
			this.SetPrimaryOffsetAt(this.currentTileX + 1, this.currentTileY);
		else
			this.SetPrimaryOffsetAt(0, this.currentTileY + 1);
	}

	/// <summary>
	/// Writes the current tile indices into the given point, or returns a new point when it is
	/// null. SetPoint and GetOrigin follow the same pattern.
	/// </summary>
	public override IntPoint ResetPoint(IntPoint point)
	{
		if (point != null)
		{
			point.X = this.currentTileX;
			point.Y = this.currentTileY;
			return point;
		}
		else
			return new IntPoint(this.currentTileX, this.currentTileY);
	}

	/// <summary>
	/// Returns the current tile's start X at the level, so it depends on SetPrimaryOffsetAt having
	/// run.
	/// </summary>
	public override int GetSecondaryLimitFor(int level)
	{
		return this.levelStartX[level];
	}

	public override int GetSecondaryStartFor(int level)
	{
		return this.levelStartY[level];
	}

	public override IntPoint SetPoint(IntPoint point)
	{
		if (point != null)
		{
			point.X = this.tilesAcross;
			point.Y = this.tilesDown;
			return point;
		}
		else
			return new IntPoint(this.tilesAcross, this.tilesDown);
	}

	public override int Area()
	{
		return this.tilesAcross * this.tilesDown;
	}

	public IntPoint GetOrigin(IntPoint point)
	{
		if (point != null)
		{
			point.X = this.tileOriginX;
			point.Y = this.tileOriginY;
			return point;
		}
		else
			return new IntPoint(this.tileOriginX, this.tileOriginY);
	}

	public override string ToString()
	{
		return StringResolver.Decode(-75950417) + this.source + StringResolver.Decode(-75673153) + this.Area().ToString() + StringResolver.Decode(-75950415) + this.tileWidth + StringResolver.Decode(-75950512) + this.tileHeight;
	}
}

/// <summary>
/// Pixels are packed one bit each, most significant bit first. Bit 0 is coded as white and 1 as
/// black, and every row is taken to start in white.
/// </summary>
internal sealed class BitPackWriter
{
	private byte[] data;

	private byte[] refLine;

	/// <summary>
	/// Each produced byte is stored boxed and copied into a byte array at the end of Encode.
	/// </summary>
	private System.Collections.ArrayList output = new System.Collections.ArrayList();

	/// <summary>
	/// The number of free bit positions in bitBuffer, filled from the top; 8 means the buffer is
	/// empty.
	/// </summary>
	private int bitsLeft = 8;

	private int bitBuffer;

	private int rowBytes;

	private int dataOffset;

	private int lineWidth;

	private static byte[] zeroRuns;

	private static byte[] oneRuns;

	/// <summary>
	/// Code table entries are read as [bit length, code]; run table entries also hold, at [2], the
	/// run amount they cover.
	/// </summary>
	private static int[][] whiteCodes;

	private static int[][] blackCodes;

	private static int[] horizontalCode;

	private static int[] passCode;

	private static int[] msbMask;

	private static int[][] verticalCodes;

	public BitPackWriter()
	{
	}

	/// <summary>
	/// Expects width pixels per row, packed into ceil(width/8) bytes. For example, width 10 gives 2
	/// bytes per row, and the input must hold at least that many bytes times height.
	/// </summary>
	public byte[] Encode(byte[] rawbinary, int width, int height)
	{
		if (rawbinary == null)
			throw new System.Exception(StringResolver.Decode(-75901179));
		this.lineWidth = width;
		this.rowBytes = (int)System.Math.Ceiling((double)this.lineWidth / 8.0);
		// The reference line starts all zero, so the first row is coded against an all-white line.
		this.refLine = new byte[this.rowBytes];
		this.data = rawbinary;
		this.dataOffset = 0;
		// The loop counts down bytes rather than rows; with a height of 0, only the end marker is
		// written.
		int remaining = this.rowBytes * height;
		while (remaining > 0)
		{
			this.EncodeRow();
			// The finished row becomes the reference line for the next row.
			System.Array.Copy(this.data, this.dataOffset, this.refLine, 0, this.rowBytes);
			this.dataOffset += this.rowBytes;
			remaining -= this.rowBytes;
		}
		this.EncodeEndOfBlock();
		byte[] result = new byte[this.output.Count];
		for (int i = 0, u = this.output.Count; i < u; i++)
			result[i] = (byte)this.output[i];
		return result;
	}

	private static void InitVerticalCodes()
	{
		verticalCodes = new int[][]{new int[]{7, 3, 0}, new int[]{6, 3, 0}, new int[]{3, 3, 0}, new int[]{1, 1, 0}, new int[]{3, 2, 0}, new int[]{6, 2, 0}, new int[]{7, 2, 0}};
	}

	private void PutCode(int[] newtable)
	{
		this.PutBits(newtable[1], newtable[0]);
	}

	/// <summary>
	/// Runs of 2624 or more repeatedly emit table[103]. A run of 64 or more then emits one entry
	/// chosen by run/64; for example, 200 picks table[66]. Each emitted entry's [2] value is
	/// subtracted, and the remainder is written from table[runLength].
	/// </summary>
	private void PutSpan(int runLength, int[][] table)
	{
		int code, length;
		while (runLength >= 2624)
		{
			int[] entry = table[103];
			code = entry[1];
			length = entry[0];
			PutBits(code, length);
			runLength -= entry[2];
		}
		if (runLength >= 64)
		{
			int[] entry = table[63 + (runLength >> 6)];
			code = entry[1];
			length = entry[0];
			PutBits(code, length);
			runLength -= entry[2];
		}
		code = table[runLength][1];
		length = table[runLength][0];
		PutBits(code, length);
	}

	/// <summary>
	/// Takes the top bits of the code while the code is longer than the space left, writing each
	/// filled byte. The rest, masked by msbMask[length], is shifted into place below the bits
	/// already buffered.
	/// </summary>
	private void PutBits(int code, int length)
	{
		while (length > this.bitsLeft)
		{
			this.bitBuffer |= code >> (length - this.bitsLeft);
			length -= this.bitsLeft;
			this.output.Add((byte)this.bitBuffer);
			this.bitBuffer = 0;
			this.bitsLeft = 8;
		}
		this.bitBuffer |= (code & msbMask[length]) << (this.bitsLeft - length);
		this.bitsLeft -= length;
		if (this.bitsLeft == 0)
		{
			this.output.Add((byte)this.bitBuffer);
			this.bitBuffer = 0;
			this.bitsLeft = 8;
		}
	}

	/// <summary>
	/// a0 is the current position, a1 the next colour change on this row, b1 the matching change on
	/// the reference line, and b2 the change after b1.
	/// </summary>
	private void EncodeRow()
	{
		int a0 = 0;
		int a1 = (this.Pixel(data, this.dataOffset, 0) != 0) ? 0 : this.FindDiff(data, this.dataOffset, 0, this.lineWidth, 0);
		int b1 = (this.Pixel(refLine, 0, 0) != 0) ? 0 : this.FindDiff(refLine, 0, 0, this.lineWidth, 0);
		while (true)
		{
			int a2;
			int b2 = this.FindDiff2(refLine, 0, b1, this.lineWidth, this.Pixel(refLine, 0, b1));
			// When b2 lies left of a1, pass mode is coded and a0 jumps to b2. Otherwise vertical
			// or horizontal mode follows.
			if (b2 >= a1)
			{
				int delta = b1 - a1;
				// Offsets of -3..3 use vertical codes indexed delta + 3, from 0 to 6. Larger
				// offsets code two runs, a0 to a1 and a1 to a2.
				if (-3 > delta || 3 < delta)
				{
					a2 = this.FindDiff2(data, this.dataOffset, a1, this.lineWidth, this.Pixel(data, this.dataOffset, a1));
					this.PutCode(horizontalCode);
					// On a row whose first pixel is black, a0 and a1 are both 0, so a white run of
					// length 0 is written before the black run.
					if (a0 + a1 == 0 || this.Pixel(data, this.dataOffset, a0) == 0)
					{
						this.PutSpan(a1 - a0, whiteCodes);
						this.PutSpan(a2 - a1, blackCodes);
					}
					else
					{
						this.PutSpan(a1 - a0, blackCodes);
						this.PutSpan(a2 - a1, whiteCodes);
					}
					a0 = a2;
				}
				else
				{
					this.PutCode(verticalCodes[delta + 3]);
					a0 = a1;
				}
			}
			else
			{
				this.PutCode(passCode);
				a0 = b2;
			}
			if (a0 >= this.lineWidth)
				break;
			// The next a1 is the first change after a0. b1 is found in two steps: first the spot
			// where the reference line takes a0's colour, then the change after it to the opposite
			// colour.
			a1 = this.FindDiff(data, this.dataOffset, a0, this.lineWidth, this.Pixel(data, this.dataOffset, a0));
			b1 = this.FindDiff(refLine, 0, a0, this.lineWidth, this.Pixel(data, this.dataOffset, a0) ^ 1);
			b1 = this.FindDiff(refLine, 0, b1, this.lineWidth, this.Pixel(data, this.dataOffset, a0));
		}
	}

	/// <summary>
	/// Writes two 12-bit words with value 1, then flushes any partial byte with its low bits left
	/// zero.
	/// </summary>
	private void EncodeEndOfBlock()
	{
		this.PutBits(1, 12);
		this.PutBits(1, 12);
		if (this.bitsLeft != 8)
		{
			this.output.Add((byte)this.bitBuffer);
			this.bitBuffer = 0;
			this.bitsLeft = 8;
		}
	}

	/// <summary>
	/// Positions at or beyond lineWidth read as 0.
	/// </summary>
	private int Pixel(byte[] linebuf, int linebuf_offset, int position)
	{
		int value = 0;
		if (position < this.lineWidth)
			value = (linebuf[linebuf_offset + (position >> 3)] & 0xFF) >> (7 - (position & 7)) & 1;
		return value;
	}

	/// <summary>
	/// Counts consecutive 1 bits from start, stopping at end. A leading partial byte is shifted so
	/// start becomes its top bit, and the span read from oneRuns is clamped to that byte and to the
	/// range. Whole 0xFF bytes add 8 each, and the first other byte ends the run.
	/// </summary>
	private int Find1Span(byte[] find, int cur_offset, int start, int end)
	{
		int span;
		int remaining = end - start;
		int bits = start & 7;
		int position = cur_offset + (start >> 3);
		if (remaining > 0 && bits != 0)
		{
			span = oneRuns[(find[position] << bits) & 0xFF];
			if (span > (8 - bits))
				span = (8 - bits);
			if (span > remaining)
				span = remaining;
			if ((bits + span) < 8)
				return span;
			remaining -= span;
			position++;
		}
		else
			span = 0;
		while (remaining >= 8)
		{
			if (find[position] != 255)
				return span + oneRuns[find[position] & 0xFF];
			span += 8;
			remaining -= 8;
			position++;
		}
		if (remaining > 0)
		{
			bits = oneRuns[find[position] & 0xFF];
			span += ((bits > remaining) ? remaining : bits);
		}
		return span;
	}

	/// <summary>
	/// Mirrors Find1Span using zeroRuns, with whole 0 bytes continuing the run.
	/// </summary>
	private int Find0Span(byte[] find, int cur_offset, int start, int end)
	{
		int span;
		int remaining = end - start;
		int bits = start & 7;
		int position = cur_offset + (start >> 3);
		if (remaining > 0 && bits != 0)
		{
			span = zeroRuns[(find[position] << bits) & 0xFF];
			if (span > (8 - bits))
				span = (8 - bits);
			if (span > remaining)
				span = remaining;
			if ((bits + span) < 8)
				return span;
			remaining -= span;
			position++;
		}
		else
			span = 0;
		while (remaining >= 8)
		{
			if (find[position] != 0)
				return span + zeroRuns[find[position] & 0xFF];
			span += 8;
			remaining -= 8;
			position++;
		}
		if (remaining > 0)
		{
			bits = zeroRuns[find[position] & 0xFF];
			span += bits > remaining ? remaining : bits;
		}
		return span;
	}

	/// <summary>
	/// Returns the first position at or after start whose colour differs from color, or end. For
	/// example, start 5 followed by three matching pixels gives 8.
	/// </summary>
	private int FindDiff(byte[] find, int cur_offset, int start, int end, int color)
	{
		return start + ((color != 0) ? this.Find1Span(find, cur_offset, start, end) : this.Find0Span(find, cur_offset, start, end));
	}

	/// <summary>
	/// Returns end directly when start has already reached it, so the span finders never read past
	/// the line.
	/// </summary>
	private int FindDiff2(byte[] find, int cur_offset, int start, int end, int color)
	{
		if (start < end)
			return this.FindDiff(find, cur_offset, start, end, color);
		return end;
	}
}
