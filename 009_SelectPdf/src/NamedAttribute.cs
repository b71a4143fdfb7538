/*
 * A PDF object table that carries a name, an owner string and an integer rank. The fields are set
 * directly or copied from another table. WriteTo stores them back as entries under fixed keys
 * before the base class writes the table, and a name or owner that is null at write time makes
 * WriteTo throw.
 */
using System;
using System.Diagnostics;

internal sealed class NamedAttribute : NamedObjectTable
{
	public NamedAttribute(string name, string owner, int rank)
	{
		if (name == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (owner == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		this.name = name;
		this.owner = owner;
		this.rank = rank;
	}

	public NamedAttribute(NamedObjectTable source) : base(source)
	{
		// Another NamedAttribute is copied field by field; any other table is read from its
		// entries.
		NamedAttribute other = source as NamedAttribute;
		if (other != null)
		{
			this.name = other.name;
			this.owner = other.owner;
			this.rank = other.rank;
			return;
		}
		// A missing entry, or one of the wrong type, leaves name and owner null and rank 0.
		this.name = this.ReadString(this.GetItem(StringResolver.Decode(-75518421)));
		this.owner = this.ReadString(this.GetItem(StringResolver.Decode(-75518406)));
		this.rank = this.ReadInt(this.GetItem(StringResolver.Decode(-75518411)));
	}

	public string Name()
	{
		return this.name;
	}

	public void Name(string value)
	{
		// Setters accept null; it is rejected only when WriteTo stores the value.
		if (this.name != value)
		{
			this.name = value;
		}
	}

	public string Owner2()
	{
		return this.owner;
	}

	public void Owner(string value)
	{
		if (this.owner != value)
		{
			this.owner = value;
		}
	}

	public int Rank()
	{
		return this.rank;
	}

	public void Rank(int value)
	{
		if (this.rank != value)
		{
			this.rank = value;
		}
	}

	public override void WriteTo(CompressingWriter writer)
	{
		if (writer == null)
		{
			throw new Exception(StringResolver.Decode(-75901133));
		}
		// Entries are refreshed from the fields on every write, so edits made through the setters
		// reach the output.
		this.StoreName(this.Name());
		this.StoreOwner(this.Owner2());
		this.StoreRank(this.Rank());
		base.WriteTo(writer);
	}

	private string ReadString(PdfObject item)
	{
		string result = null;
		if (item != null)
		{
			TextString text = item as TextString;
			if (text != null)
			{
				result = text.GetText();
			}
		}
		return result;
	}

	private int ReadInt(PdfObject item)
	{
		int result = 0;
		if (item != null)
		{
			FixedValue number = item as FixedValue;
			if (number != null)
			{
				result = (int)number.Value();
			}
		}
		return result;
	}

	private void StoreName(string value)
	{
		if (value == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		TextString text = new TextString(value);
		this.SetNamed(StringResolver.Decode(-75518421), text);
	}

	private void StoreOwner(string value)
	{
		if (value == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		TextString text = new TextString(value);
		this.SetNamed(StringResolver.Decode(-75518406), text);
	}

	private void StoreRank(int value)
	{
		// Rank is stored as a FixedValue built from a long.
		FixedValue number = new FixedValue((long)value);
		this.SetNamed(StringResolver.Decode(-75518411), number);
	}

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private string name;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private string owner;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int rank;
}
