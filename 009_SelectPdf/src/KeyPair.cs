/// <summary>
/// Holds a CharRangeSet and a FontKey2 as one hashable key. Equals needs another KeyPair whose two
/// items compare equal with ==. The hash is (391 + left hash) * 23 + right hash, with null counting
/// as 0, so hashes 10 and 5 give 9228.
/// </summary>
internal sealed class KeyPair
{
	private CharRangeSet leftItem;
	private FontKey2 rightItem;

	public KeyPair(CharRangeSet left, FontKey2 right)
	{
		this.LeftItem(left);
		this.RightItem(right);
	}

	public CharRangeSet LeftItem()
	{
		return this.leftItem;
	}

	public void LeftItem(CharRangeSet value)
	{
		this.leftItem = value;
	}

	public FontKey2 RightItem()
	{
		return this.rightItem;
	}

	public void RightItem(FontKey2 value)
	{
		this.rightItem = value;
	}

	public override int GetHashCode()
	{
		int num = 391;
		int num2 = (this.LeftItem() != null) ? this.LeftItem().GetHashCode() : 0;
		int num3 = (num + num2) * 23;
		int num4;
		if (this.RightItem() != null)
		{
			num4 = this.RightItem().GetHashCode();
		}
		else
		{
			num4 = 0;
		}
		return num3 + num4;
	}

	public override bool Equals(object obj)
	{
		KeyPair other = obj as KeyPair;
		return other != null && (this.LeftItem() == other.LeftItem() && this.RightItem() == other.RightItem());
	}
}
