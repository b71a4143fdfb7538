/// <summary>
/// A tree node over a run of positions starting at offset, whose length is a NumberValue also
/// stored under aeoz; children sit under aexv and the parent's set under afds. The second
/// constructor adopts an existing set, adding length 1 when none is present or lowering the length
/// to end. IncrementLength and ResetLength change the length and repeat on every ancestor.
/// TryWriteChild accepts pos from offset to offset + length inclusive, while TryAdvance excludes
/// the end. With offset 10 and length 5, CompareToRange gives 1 for 9, 0 for 12 and −1 for 15.
/// </summary>
sealed class ChunkNode : NodeBase3<AttributeSet>
{
	private int offset;
	private NumberValue length;
	private readonly NodeList children;
	private readonly ChunkNode parent;
	public ChunkNode(
		int start,
		Context srcDoc,
		ChunkNode parent)
		: base(new AttributeSet())
	{

		if(srcDoc.hvw() != null)
		{
			lqq().idk(srcDoc);
		}
		ujp();
		this.offset = start;
		this.length = new NumberValue(0);
		this.children = new NodeList();
		this.parent = parent;
		lqq().aagt(AttributeKey.afmm, AttributeKey.afdm);
		lqq().aagt(AttributeKey.aexv, children);
		lqq().aagt(AttributeKey.aeoz, length);
		if (parent != null)
		{
			lqq().aagt(AttributeKey.afds, this.parent.lqq());
		}
	}
	public ChunkNode(
		int start,
		int end,
		AttributeSet pd,
		ChunkNode parent)
		: base(pd)
	{
		ujp();
		this.offset = start;
		this.length = (NumberValue)pd.aagw(AttributeKey.aeoz);
		this.parent = parent;

		if (length == null)
		{
			length = new NumberValue(1);
			pd.aagt(AttributeKey.aeoz, length);
		}
		else if (end < length.idc())
		{
			length.idd((int)end);
		}
		children = (NodeList)pd.aags(AttributeKey.aexv);
		pd.aagt(AttributeKey.afmm, AttributeKey.afdm);
	}
	public void AttachChild(AttributeSet child)
	{
		children.piq(child);
		this.ResetLength();
		child.aagt(AttributeKey.afds, lqq());
		child.adqm();
	}
	public bool TryWriteChild(int pos, Section section)
	{
		if(pos < this.offset || pos > this.offset + this.GetLength())
		{
			return false;
		}
		children.piq(pos - this.offset, section.lqq());
		section.lqq().aagt(AttributeKey.afds, lqq());
		section.ujm();
		ResetLength();
		return true;
	}
	public bool TryAdvance(int pos)
	{
		if (pos < this.offset || pos >= this.offset + GetLength())
		{
			return false;
		}
		IncrementLength();
		children.wld(pos - this.offset);
		return true;
	}
	public void Absorb(ChunkNode other)
	{
		this.children.piq(other.lqq());
		this.length.idd(this.length.idc() + other.GetLength());
		other.lqq().aagt(AttributeKey.afds, lqq());
		other.ujm();
		ujm();
	}
	public void UpdateParentLength()
	{
		if (this.parent != null)
		{
			this.parent.children.wld(lqq().adqh());
			if (this.parent.GetLength() == 0)
			{
				this.parent.UpdateParentLength();
			}
		}
	}
	public int GetOffset()
	{
		return this.offset;
	}
	public int GetLength()
	{
		return this.length.idc();
	}
	public void Shift(int delta)
	{
		offset += delta;
	}
	public NodeList GetChildren()
	{
		return lqq().aags(AttributeKey.aexv);
	}
	public ChunkNode GetParent()
	{
		return this.parent;
	}
	public void ResetLength()
	{
		this.length.idd();
		ujm();
		if (this.parent != null)
		{
			this.parent.ResetLength();
		}
	}
	public void IncrementLength()
	{
		this.length.ide();
		ujm();
		if (parent != null)
		{
			parent.IncrementLength();
		}
	}
	public int CompareToRange(int index)
	{
		if (index < this.offset)
		{
			return 1;
		}
		if (index >= this.offset + this.GetLength())
		{
			return -1;
		}
		return 0;
	}
	protected internal override bool IsComposite()
	{
		return true;
	}
}
