/*
 * Pairs an algorithm identifier with key bytes in a two-item sequence. The public constructor
 * builds the items from an identifier string and content. FromObject reads a decoded sequence
 * back, filling the algorithm and keyBytes fields that the getters return.
 */
using System;

internal sealed class AlgorithmBlob : EncodableSequence
{
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	internal EncodableSequence innerValue;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private ValueNode algorithm;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private byte[] keyBytes;

	internal AlgorithmBlob(string contentType, byte[] content)
	{
		ObjectIdentifierValue oid = new ObjectIdentifierValue(contentType);
		this.algorithm = new ValueNode(oid, BinaryChunk.reg);
		this.GetItemList().Add(this.algorithm);
		this.GetItemList().Add(EncodedValue.FromBytes(content));
		this.keyBytes = content;
	}

	/// <summary>
	/// Requires exactly two items: the first is wrapped as the algorithm, and the second must be an
	/// octet string whose octets become keyBytes.
	/// </summary>
	private AlgorithmBlob(EncodableSequence seq)
	{
		if (seq.GetCount() != 2)
		{
			throw new ArgumentException(StringResolver.Decode(-75586472), StringResolver.Decode(-75934157));
		}
		this.algorithm = ValueNode.Wrap(seq[0]);
		this.keyBytes = OctetStringValue.GetInstance(seq[1]).GetOctets();
	}

	/// <summary>
	/// Null yields null, and any object that is neither an AlgorithmBlob nor an EncodableSequence
	/// throws.
	/// </summary>
	internal static AlgorithmBlob FromObject(object obj)
	{
		AlgorithmBlob result;
		if (obj != null)
		{
			if (obj is AlgorithmBlob)
			{
				return (AlgorithmBlob)obj;
			}
			else if (obj is EncodableSequence)
			{
				return new AlgorithmBlob((EncodableSequence)obj);
			}
			else
			{
				throw new ArgumentException(StringResolver.Decode(-75586860) + obj.GetType().FullName);
			}
		}
		else
		{
			result = default(AlgorithmBlob);
		}
		return result;
	}

	internal string GetAlgorithmName()
	{
		return this.algorithm.__n4437dcc82acca86a370050fe().GetText();
	}

	/// <summary>
	/// Returns the stored array itself, not a copy.
	/// </summary>
	internal byte[] GetKeyBytes()
	{
		return this.keyBytes;
	}
}
