/*
 * Writes a tagged value as a constructed, indefinite-length encoding when the target writer is a
 * DER encoder, and defers to the base class for any other writer. A shared source is written
 * whole. Otherwise its elements are written one by one from an octet string, sequence or set.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing.Drawing2D;

internal sealed class AnnotationWriter : TaggedEncoder
{
	internal void WriteObject(TlvWriter writer)
	{
		if (writer is DerEncoder)
		{
			writer.WriteTag(160, this.Kind);
			// The 128 length byte here and the two zero bytes written at the end enclose the
			// contents.
			writer.Output.WriteByte(128);
			if (!this.IsNull())
			{
				if (!this.Shared)
				{
					IEnumerable enumerable;
					if (this.Source is OctetStringValue)
					{
						if (this.Source is ChunkedBytes)
						{
							enumerable = (ChunkedBytes)this.Source;
						}
						else
						{
							// A plain octet string is wrapped in ChunkedBytes so it can be
							// enumerated like the other source kinds.
							enumerable = new ChunkedBytes(((OctetStringValue)this.Source).GetOctets());
						}
					}
					else if (this.Source is EncodableSequence)
					{
						enumerable = (EncodableSequence)this.Source;
					}
					else if (this.Source is ElementSet)
					{
						enumerable = (ElementSet)this.Source;
					}
					else
					{
						// Any other source type throws, with the type name as the message.
						throw new Exception(this.Source.GetType().Name);
					}
					foreach (DerEncodableBase item in enumerable)
					{
						writer.WriteValue(item);
					}
				}
				else
				{
					writer.WriteValue(this.Source);
				}
			}
			writer.Output.WriteByte(0);
			writer.Output.WriteByte(0);
		}
		else
		{
			base.WriteTo(writer);
		}
	}
}
