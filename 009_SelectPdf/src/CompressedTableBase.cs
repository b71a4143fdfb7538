/// <summary>
/// Base for tables whose Initialize reads four blocks of four shorts from aght, registers each
/// through allocator.agdd and keeps the returned indexes in FirstIndex to FourthIndex. It then
/// reads one more short as the flag bits. The reads are sequential, so their order must match the
/// stored layout.
/// </summary>
internal abstract class CompressedTableBase : ArrangementBase
{
	protected internal int FirstIndex;
	protected internal int SecondIndex;
	protected internal int ThirdIndex;
	protected internal int FourthIndex;
	protected internal BitMaskSetter Flags = new BitMaskSetter();
	private ArrayAllocator allocator = new ArrayAllocator();

	public CompressedTableBase(DocumentLoader2 loader) : base(loader)
	{
	}

	public override void Initialize()
	{
		short[] array = new short[4];
		aght.ReadShortBlock(array);
		FirstIndex = allocator.agdd(array);

		array = new short[4];
		aght.ReadShortBlock(array);
		SecondIndex = allocator.agdd(array);

		array = new short[4];
		aght.ReadShortBlock(array);
		ThirdIndex = allocator.agdd(array);

		array = new short[4];
		aght.ReadShortBlock(array);
		FourthIndex = allocator.agdd(array);

		short num = aght.ReadShort();
		Flags.SetFlags(num);
	}
}
