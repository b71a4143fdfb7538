/*
 * Abstract base that wraps an IMatrix, forwards Row, Column and entry reads to it as an IGridCell,
 * and leaves comparing, linking and reading or writing entries to subclasses. ReadEntry passes
 * each entry it reads to StoreEntry before returning it, so a subclass sees every read. Create
 * always returns a SubbandDecoder.
 */
using System.Runtime.CompilerServices;

internal abstract class WrapperBase : PlaneSourceBase, IIndexedBuffer, IGridCell, IBounds
{

	/// <summary>
	/// Cast to IGridCell on every forwarded call, so a source that does not implement it fails with
	/// InvalidCastException.
	/// </summary>
	internal IMatrix source;

	/// <summary>
	/// Three rows of four strings resolved once when the type initializes; the first row ends with
	/// null, so readers of GetLabelTable must allow for it.
	/// </summary>
	private static readonly string[][] labelTable = new string[][]
	{
		new string[]
		{
			StringResolver.Decode(-75583309),
			StringResolver.Decode(-75509276),
			StringResolver.Decode(-75583409),
			null
		},
		new string[]
		{
			StringResolver.Decode(-75583179),
			StringResolver.Decode(-75583807),
			StringResolver.Decode(-75583842),
			StringResolver.Decode(-75583586)
		},
		new string[]
		{
			StringResolver.Decode(-75612591),
			StringResolver.Decode(-75583570),
			StringResolver.Decode(-75583645),
			StringResolver.Decode(-75684751)
		}
	};

	public abstract int CompareKeys(int first, int second);

	public abstract bool AreEqual(int first, int second);

	internal abstract void StoreEntry(QuadNode2 entry, int column);

	public abstract int GetKeyIndex(int index);

	public abstract DisplaySettings Write(int index, DisplaySettings settings);

	public abstract DisplaySettings Read(int index, DisplaySettings settings);

	public abstract bool AreLinked(int first, int second);

	internal WrapperBase(IMatrix source) : base(source)
	{
		this.source = source;
	}

	[SpecialName]
	public virtual int Row()
	{
		return ((IGridCell)this.source).Row();
	}

	[SpecialName]
	public virtual int Column()
	{
		return ((IGridCell)this.source).Column();
	}

	public static string[][] GetLabelTable()
	{
		return WrapperBase.labelTable;
	}

	public virtual QuadNode2 ReadEntry(int row, int column)
	{
		QuadNode2 entry = ((IGridCell)this.source).ReadEntry(row, column);
		this.StoreEntry(entry, column);
		return entry;
	}

	internal static WrapperBase Create(IMatrix source, ClientSettings settings)
	{
		return new SubbandDecoder(source, settings);
	}
}
