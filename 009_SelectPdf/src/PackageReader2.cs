/// <summary>
/// Reads two name fields from extensions of a record. ReadExtension gets the encoded extension
/// bytes by object identifier, parses the outer BER element as an octet string, and parses that
/// string's contents as the inner value. ReadTitle walks the converted items and, for kind 0,
/// returns the description of the first entry tagged 6. ReadLabel scans two-element sequences for
/// one whose identifier matches a constant and returns the UTF-8 text of its second element, or an
/// empty string when that text is null. A missing extension, no match, or any exception yields
/// null.
/// </summary>
internal sealed class PackageReader2
{
	internal string ReadTitle(Record record)
	{
		try
		{
			EncodedValue value = ReadExtension(record, ExpressionTable.Key16.GetText());
			if (value == null)
			{
				return null;
			}
			ContentSet[] items = WrappedSequence.Wrap(value).ConvertItems();
			for (int i = 0; i < items.Length; i++)
			{
				TaggedValue2 tagged = items[i].Tree();
				if (tagged.GetKind() == 0)
				{
					foreach (TaggedObject entry in ((ValueList)tagged.GetInner()).Items())
					{
						if (entry.GetTagNumber() == 6)
						{
							return AsciiName.FromSource((ResourceKey)entry.GetMetadata(), false).GetDescription();
						}
					}
				}
			}
		}
		catch
		{
		}
		return null;
	}

	internal string ReadLabel(Record record)
	{
		try
		{
			EncodedValue value = ReadExtension(record, ExpressionTable.Key24.GetText());
			if (value == null)
			{
				return null;
			}
			EncodableSequence sequence = value as EncodableSequence;
			for (int i = 0; i < sequence.GetCount(); i++)
			{
				EncodableSequence entry = sequence[i] as EncodableSequence;
				if (entry.GetCount() == 2 && entry[0] is ObjectIdentifier && (entry[0] as ObjectIdentifier).GetText().Equals(StringResolver.Decode(-75587254)))
				{
					string text = DecodeText(entry[1] as EncodedValue);
					if (text != null)
					{
						return text;
					}
					return string.Empty;
				}
			}
		}
		catch
		{
		}
		return null;
	}

	private EncodedValue ReadExtension(Record record, string identifier)
	{
		byte[] buffer = record.ResolveFont(new ObjectIdentifier(identifier)).GetEncoded2();
		if (buffer == null)
		{
			return null;
		}
		BerParser parser = new BerParser(new System.IO.MemoryStream(buffer));
		BerParser innerParser = new BerParser(new System.IO.MemoryStream(((OctetStringValue)parser.ReadNextElement()).GetOctets()));
		return innerParser.ReadNextElement();
	}

	private string DecodeText(EncodedValue value)
	{
		byte[] bytes = OctetStringValue.GetOctetStringOptional(value as ResourceKey, false).GetOctets();
		return System.Text.Encoding.UTF8.GetString(bytes);
	}
}
