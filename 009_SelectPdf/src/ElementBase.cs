/// <summary>
/// Base for font table records that read only a 16-bit offset and load the record it points to when
/// first needed. Create chooses the subclass from a numeric key.
/// </summary>
abstract class ElementBase : RecordFactory2
{

		ushort offset;

		TaggedRecord element;

		protected TaggedRecord GetElement()
		{

				// The record is read once at the stored offset and cached, so later calls and
				// WriteTo reuse it.
				if (this.element == null)
				{

						this.element = this.ReadBlockAt(this.GetSource(), this.offset);
				}

				return this.element;
		}

		internal static ElementBase Create(FontBase2 font, ushort key)
		{

				switch (key)
				{

						case 1:
						{
								return new GlyphMapOffset(font);
						}
						case 2: return new GlyphSubstitution2(font);
			}

			// Any key other than 1 or 2 yields null, so callers must check the result.
			return null;
		}

		public override void ReadFrom(BinaryPacketReader stream)
		{

				this.offset = stream.ReadUInt16();
		}

		internal override void WriteTo(BinarySerializer writer)
		{
			this.GetElement().WriteTo(writer);
		}

		internal override void ReadElements(BinaryPacketReader value)
		{

				this.element = TaggedRecord.ReadAndDecode(this.GetOwner(), value);
		}
}
