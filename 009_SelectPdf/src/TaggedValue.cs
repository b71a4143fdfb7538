/*
 * Pairs an integer tag with encodable content and builds it from an existing TaggedValue, a tagged
 * ResourceKey or raw encoded bytes. ToString renders the tag and the content, and GetMetadata
 * turns the pair back into an encoder.
 */
using System;
using System.Runtime.CompilerServices;
using System.Text;

internal sealed class TaggedValue : DerEncodableBase
{

	private DerEncodableBase content;

	private int tag;

	internal TaggedValue(int tag, DerEncodableBase content)
	{
		this.content = content;
		this.tag = tag;
	}

	/// <summary>
	/// Null and TaggedValue inputs come back unchanged. A ResourceKey is parsed by its kind: 0 and
	/// 5 as sequences, 1, 2 and 6 as ASCII names, 4 as a distinguished name read explicitly, 7 as
	/// an octet string and 8 as an object identifier; kind 3 is rejected. Other kinds fall through
	/// to the byte check, and anything else throws ArgumentException naming the type.
	/// </summary>
	internal static TaggedValue FromObject(object obj)
	{
		TaggedValue result;
		checked
		{
			if (obj == null || obj is TaggedValue)
			{
				result = (TaggedValue)obj;
			}
			else
			{
				if (obj is ResourceKey)
				{
					ResourceKey key = (ResourceKey)obj;
					int kind = key.GetKind();
					switch (kind)
					{
					case 0:
						return new TaggedValue(kind, EncodableSequence.ParseEncodable(key, false));
					case 1:
						return new TaggedValue(kind, AsciiName.FromSource(key, false));
					case 2:
						return new TaggedValue(kind, AsciiName.FromSource(key, false));
					case 3:
						throw new ArgumentException(StringResolver.Decode(-75586074) + kind.ToString());
					case 4:
						return new TaggedValue(kind, DistinguishedName.FromTypedName(key, true));
					case 5:
						return new TaggedValue(kind, EncodableSequence.ParseEncodable(key, false));
					case 6:
						return new TaggedValue(kind, AsciiName.FromSource(key, false));
					case 7:
						return new TaggedValue(kind, OctetStringValue.GetOctetStringOptional(key, false));
					case 8:
						return new TaggedValue(kind, ObjectIdentifier.FromReference(key, false));
					default:
						break;
					}
				}
				// Bytes are decoded and fed back through FromObject; any failure is rethrown as
				// ArgumentException carrying only the message.
				if (obj is byte[])
				{
					try
					{
						return TaggedValue.FromObject(EncodedValue.FromBytes((byte[])obj));
					}
					catch (Exception ex)
					{
						throw new ArgumentException(ex.Message);
					}
				}
				throw new ArgumentException(StringResolver.Decode(-75586860) + obj.GetType().FullName, StringResolver.Decode(-75618577));
			}
			return result;
		}
	}

	internal static TaggedValue FromSource(ResourceKey key, bool isExplicit)
	{
		return TaggedValue.FromObject(ResourceKey.Unwrap(key, true));
	}

	public override string ToString()
	{
		StringBuilder stringBuilder = new StringBuilder();
		stringBuilder.Append(this.tag);
		stringBuilder.Append(StringResolver.Decode(-75687369));
		checked
		{
			switch (this.tag)
			{
			case 1:
			case 2:
			case 6:
				stringBuilder.Append(AsciiName.FromObject(this.content).GetDescription());
				break;
			case 4:
				stringBuilder.Append(DistinguishedName.FromObject(this.content).ToString());
				break;
			default:
				stringBuilder.Append(this.content.ToString());
				break;
			}
			return stringBuilder.ToString();
		}
	}

	/// <summary>
	/// The explicit flag is set only for tag 4, matching the explicit parse used for kind 4 in
	/// FromObject.
	/// </summary>
	public override EncodedValue GetMetadata()
	{
		checked
		{
			return new TaggedEncoder(this.tag == 4, this.tag, this.content);
		}
	}
}
