/*
 * Wraps a parsed record held in m_info and gives typed access to its fields, its validity window
 * and its extension attributes. The constructor reads two attributes eagerly, a reference value
 * and a usage bit list, and fails with a wrapped exception if either cannot be decoded. Other
 * attributes, such as the listed items, are re-read on every call through ResolveFont. WriteTo
 * checks the record's signature: it first requires the two algorithm identifiers to agree, then
 * feeds the content bytes to a Cipher and checks the checksum.
 */
using System;
using System.Collections;
using System.Collections.Generic;

internal sealed class Record
	: BindingProvider
{
	/// <summary>
	/// Every accessor reads from this object, and Equals and GetHashCode rely on it alone.
	/// </summary>
	private readonly CacheRecord m_info;

	/// <summary>
	/// Stays null when the reference attribute is absent, which makes Limit return -1.
	/// </summary>
	private ValueReference2 m_reference;
	/// <summary>
	/// Null when the usage attribute is absent; otherwise it holds at least nine entries.
	/// </summary>
	private bool[] keyUsage;
	/// <summary>
	/// Guards the lazy cache of m_info's hash code in GetHashCode.
	/// </summary>
	private bool hashCodeValid;
	private int hashCode;

	internal Record(
		CacheRecord info)
	{
		m_info = info;

		try
		{
			OctetStringValue attrReference = ResolveFont(new ObjectIdentifier(StringResolver.Decode(-75927244)));
			if (attrReference != null)
				m_reference = ValueReference2.FromObject(
					EncodedValue.FromBytes(attrReference.GetOctets()));
		}
		catch (Exception e)
		{
			throw new Exception(
				StringResolver.Decode(-75927868) + e.ToString());
		}

		try
		{
			OctetStringValue attrUsage = ResolveFont(new ObjectIdentifier(StringResolver.Decode(-75927822)));
			if (attrUsage != null)
			{
				BitString usage = BitString.syp(EncodedValue.FromBytes(attrUsage.GetOctets()));
				byte[] bytes = usage.syq();

				// The bit count is the byte count times 8 minus the value syp() returns; for
				// example, 2 bytes with syp() of 7 give 9 bits.
				int length = bytes.Length * 8 - usage.syp();

				// The array is never shorter than nine, so with 1 byte and syp() of 1 it has 9
				// slots and slots 7 and 8 stay false.
				keyUsage = new bool[length < 9 ? 9 : length];

				for (int i = 0; i != length; i++)
				{
					// Bits are read high bit first: bit 0 is mask 0x80 of byte 0, and bit 8 is
					// mask 0x80 of byte 1.
					keyUsage[i] = (bytes[i / 8] & (0x80 >> (i % 8))) != 0;
				}
			}
			else
			{
				keyUsage = null;
			}
		}
		catch (Exception e)
		{
			throw new Exception(
				StringResolver.Decode(-75927934) + e.ToString());
		}
	}

	internal CacheRecord GetSource2()
	{
		return m_info;
	}

	public bool IsValidNow()
	{
		return IsValidAt(DateTime.UtcNow);
	}

	public bool IsValidAt(DateTime dateTime)
	{
		// Both ends of the window are inclusive, so a time exactly equal to NotBefore or NotAfter
		// counts as valid.
		if (dateTime.CompareTo(NotBefore()) < 0)
			return false;

		return dateTime.CompareTo(NotAfter()) <= 0;
	}

	public void Touch()
	{
		CheckTimestamp(DateTime.UtcNow);
	}

	public void CheckTimestamp(DateTime dateTime)
	{
		// The expiry check runs first, so a time outside the window always gets the message that
		// carries the matching boundary's text.
		if (dateTime.CompareTo(NotAfter()) > 0)
			throw new Exception(StringResolver.Decode(-75927904) + m_info.abib().asqa());

		if (dateTime.CompareTo(NotBefore()) < 0)
			throw new Exception(StringResolver.Decode(-75927998) + m_info.abia().asqa());
	}

	public int Version()
	{
		return m_info.abhx();
	}

	public BigInteger Format()
	{
		return m_info.abhy().adra();
	}

	public DistinguishedName Algorithm()
	{
		return m_info.abhz();
	}

	public DistinguishedName Scheme()
	{
		return m_info.abic();
	}

	public DateTime NotBefore()
	{
		return m_info.abia().asqb();
	}

	public DateTime NotAfter()
	{
		return m_info.abib().asqb();
	}

	public byte[] GetContentBytes()
	{
		return m_info.abhw().TryGetEncoded();
	}

	public byte[] Checksum()
	{
		return m_info.abif().syq();
	}

	public string DisplayName()
	{
		TypeRegistry registry = new TypeRegistry();
		return registry.GetAliasFor(m_info.abie().__n4437dcc82acca86a370050fe());
	}

	public string Identifier()
	{
		return m_info.abie().__n4437dcc82acca86a370050fe().GetText();
	}

	public byte[] Tag()
	{
		// Returns null when the identifier has no secondary part, instead of encoding a missing
		// value.
		if (m_info.abie().GetSecondary() == null)
			return null;

		return m_info.abie().GetSecondary().TryGetEncoded();
	}

	public BitString Descriptor()
	{
		return m_info.abhw().ambt();
	}

	public BitString Trailer()
	{
		return m_info.abhw().ambu();
	}

	public bool[] Bits()
	{
		// Returns a copy so callers cannot change the stored bits.
		return keyUsage == null
			? null
			: (bool[])keyUsage.Clone();
	}

	public IList ListItems()
	{
		// Returns null when the attribute is absent; otherwise it yields the text of each
		// identifier in the order the sequence lists them.
		OctetStringValue attrItems = ResolveFont(new ObjectIdentifier(StringResolver.Decode(-75927967)));
		if (attrItems == null)
			return null;

		try
		{
			EncodableSequence sequence = EncodableSequence.ParseObject(
				EncodedValue.FromBytes(attrItems.GetOctets()));

			IList l = new ArrayList();

			foreach (ObjectIdentifier id in sequence)
			{
				l.Add(id.GetText());
			}

			return l;
		}
		catch (Exception x)
		{
			throw new Exception(StringResolver.Decode(-75927951), x);
		}
	}

	internal List<string> CollectNames(bool flagged)
	{
		// Returns null when GetSource gives no table, which happens for any version other than 3;
		// otherwise it keeps the ids whose IsFlagged equals flagged.
		ExpressionTable table = GetSource();
		if (table != null)
		{
			List<string> names = new List<string>();
			foreach (ObjectIdentifier id in table.Items())
			{
				if (table.Find(id).IsFlagged() == flagged)
					names.Add(id.GetText());
			}
			return names;
		}

		return null;
	}

	public int Limit()
	{
		// The result is -1 when there is no reference or it has no primary, Int32.MaxValue when
		// the target is null, and otherwise the target's aqsu().
		if (m_reference != null && m_reference.HasPrimary())
		{
			if (m_reference.GetTarget() == null)
				return Int32.MaxValue;

			return m_reference.GetTarget().aqsu();
		}

		return -1;
	}

	public ICollection GetPrimaryItems()
	{
		return FindItems(StringResolver.Decode(-75928027));
	}

	public ICollection GetSecondaryItems()
	{
		return FindItems(StringResolver.Decode(-75928011));
	}

	protected ICollection FindItems(string oidstr)
	{
		// Only reports whether the attribute is present: an empty list if it is, null if it is
		// not.
		if (ResolveFont(new ObjectIdentifier(oidstr)) != null)
			return new ArrayList();

		return null;
	}

	protected override ExpressionTable GetSource()
	{
		// Only version 3 records expose an ExpressionTable to BindingProvider.
		if (m_info.abhx() != 3)
			return null;

		return m_info.abhw().ambv();
	}

	public FlaggedKey CreateHandler()
	{
		return ParseEntry(m_info.abid());
	}

	internal FlaggedKey ParseEntry(ObjectPair pair)
	{
		ObjectIdentifier id = pair.ypu().__n4437dcc82acca86a370050fe();
		// Only two key identifiers are accepted; any other identifier throws, with the identifier
		// added to the message.
		if (id.GetText().Equals(KeyRegistry.apue.GetText())
			|| id.GetText().Equals(ResourceKeys2.DuodecimalKey.GetText()))
		{
			PairedValues values = PairedValues.Cast(pair.ypw());
			return new DualKeyPair(false, values.First(), values.Second());
		}

		throw new Exception(StringResolver.Decode(-75927611) + id);
	}

	public byte[] GetRawBytes()
	{
		return m_info.TryGetEncoded();
	}

	public override bool Equals(
		object	obj)
	{
		if (object.ReferenceEquals(this, obj))
			return true;

		Record tmp = obj as Record;

		if (null == tmp)
			return false;

		return m_info.Equals(tmp.m_info);
	}

	public override int GetHashCode()
	{
		// The hash is computed once under the lock and then served from the cache.
		lock (this)
		{
			if (!hashCodeValid)
			{
				hashCode = m_info.GetHashCode();
				hashCodeValid = true;
			}
		}

		return hashCode;
	}

	public override string ToString()
	{
		System.Text.StringBuilder sb = new System.Text.StringBuilder();
		string newline = Environment.NewLine;

		sb.Append(StringResolver.Decode(-75927672)).Append(Version()).Append(newline);
		sb.Append(StringResolver.Decode(-75927638)).Append(Format()).Append(newline);
		sb.Append(StringResolver.Decode(-75927628)).Append(Algorithm()).Append(newline);
		sb.Append(StringResolver.Decode(-75927722)).Append(NotBefore()).Append(newline);
		sb.Append(StringResolver.Decode(-75927696)).Append(NotAfter()).Append(newline);
		sb.Append(StringResolver.Decode(-75927790)).Append(Scheme()).Append(newline);
		sb.Append(StringResolver.Decode(-75927748)).Append(CreateHandler()).Append(newline);
		sb.Append(StringResolver.Decode(-75928354)).Append(DisplayName()).Append(newline);

		Checksum();

		// Reads the table directly, so unlike GetSource it lists entries whatever the version is.
		ExpressionTable table = m_info.abhw().ambv();

		if (table != null)
		{
			IEnumerator it = table.Items().GetEnumerator();

			// The header is appended only when the table has at least one entry.
			if (it.MoveNext())
			{
				sb.Append(StringResolver.Decode(-75928328));

				do
				{
					ObjectIdentifier id = (ObjectIdentifier)it.Current;
					LookupKey entry = table.Find(id);

					// An entry without a payload adds only a newline.
					if (entry.GetPayload() != null)
					{
						EncodedValue encoded = EncodedValue.FromBytes(entry.GetPayload().GetOctets());

						sb.Append(StringResolver.Decode(-75928441)).Append(entry.IsFlagged()).Append(StringResolver.Decode(-75499264));

						try
						{
							// Only the Key07 entry is decoded; if decoding throws, the id text and
							// a fixed suffix are written instead.
							if (id.Equals(ExpressionTable.Key07))
								sb.Append(ValueReference2.FromObject(encoded));
						}
						catch (Exception)
						{
							sb.Append(id.GetText());
							sb.Append(StringResolver.Decode(-75928386)).Append(StringResolver.Decode(-75928498));
						}
					}

					sb.Append(newline);
				}
				while (it.MoveNext());
			}
		}

		return sb.ToString();
	}

	public void WriteTo(FlaggedKey key)
	{
		string identifier = m_info.abie().__n4437dcc82acca86a370050fe().GetText();
		TypeRegistry registry = new TypeRegistry();
		// The cipher is chosen by the identifier text of abie.
		Cipher cipher = registry.CreateHandler(identifier);
		WriteTo(key, cipher);
	}

	protected void WriteTo(FlaggedKey key, Cipher cipher)
	{
		// Verification is refused unless abie and abhw().ambn() name the same algorithm.
		if (!IdentifiersMatch(m_info.abie(), m_info.abhw().ambn()))
			throw new Exception(StringResolver.Decode(-75928486));

		// The calls must run in this order: set up with false and the key, then feed the whole
		// content, then check the checksum; a false result throws.
		cipher.__n6a187d3ced6414a522a3d1f7(false, (ByteSource2)key);

		byte[] content = GetContentBytes();
		cipher.__n6a187d3ced6414a522a3d1f7(content, 0, content.Length);

		byte[] checksum = Checksum();

		if (!cipher.__n6a187d3ced6414a522a3d1f7(checksum))
			throw new Exception(StringResolver.Decode(-75928569));
	}

	private static bool IdentifiersMatch(ValueNode a, ValueNode b)
	{
		if (!a.__n4437dcc82acca86a370050fe().Equals(b.__n4437dcc82acca86a370050fe()))
			return false;

		DerEncodableBase pa = a.GetSecondary();
		DerEncodableBase pb = b.GetSecondary();

		// If both parameters are missing, or both are present, they must be equal. If only one is
		// present, they match when its metadata is a BinaryPayload.
		if ((pa == null) == (pb == null))
			return object.Equals(pa, pb);

		if (pa != null)
			return pa.GetMetadata() is BinaryPayload;

		return pb.GetMetadata() is BinaryPayload;
	}
}
