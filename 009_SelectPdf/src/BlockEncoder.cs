/*
 * Decodes one bitmap region from a segment and then either draws it onto its page image or stores
 * it for later use. Initialize reads a flag word, optional template values and the data length. It
 * then builds a BitImage from the base indexes and decoding helpers and lets that image decode
 * itself. The immediate flag given to the constructor chooses between composing onto the page and
 * adding the image to EntropySource.
 */
#pragma warning disable


	internal sealed class BlockEncoder : CompressedTableBase
	{
		private bool immediate;

		private bool unknownLength;

		private FlagsRecord flags = new FlagsRecord();

		public BlockEncoder(DocumentLoader2 P_0, bool P_1) : base(P_0)
		{
			this.immediate = P_1;
		}

		public override void Initialize()
		{
			base.Initialize();
			this.ReadFlags();
			bool mmr = this.flags.GetValue(StringResolver.Decode(-75608890)) != 0;
			int num = this.flags.GetValue(StringResolver.Decode(-75608868));
			short[] array = new short[4];
			short[] array2 = new short[4];
			if (!mmr)
			{
				// When num is zero, four value pairs are read, otherwise only one. Slots that are
				// not read stay zero.
				if (num == 0)
				{
					array[0] = this.ReadTemplateValue();
					array2[0] = this.ReadTemplateValue();
					array[1] = this.ReadTemplateValue();
					array2[1] = this.ReadTemplateValue();
					array[2] = this.ReadTemplateValue();
					array2[2] = this.ReadTemplateValue();
					array[3] = this.ReadTemplateValue();
					array2[3] = this.ReadTemplateValue();
				}
				else
				{
					array[0] = this.ReadTemplateValue();
					array2[0] = this.ReadTemplateValue();
				}
				this.Coder.Reset(num, null);
				this.Coder.Reset();
			}
			bool flag = this.flags.GetValue(StringResolver.Decode(-75608862)) != 0;
			BitImage image = new BitImage(this.FirstIndex, this.SecondIndex, this.Coder, this.Decoder, this.Stream2);
			image.FillAll(0);
			int num2 = this.ChannelInfo.GetDataLength();
			// A length of -1 means the segment does not state its size. Shorts are then read until
			// num3 is followed by num4, and num5 counts every read. If that pair ends at the tenth
			// read, num2 becomes 8, which leaves out the two marker reads.
			if (num2 == -1)
			{
				this.unknownLength = true;
				short num3;
				short num4;
				if (mmr)
				{
					num3 = 0;
					num4 = 0;
				}
				else
				{
					num3 = 255;
					num4 = 172;
				}
				int num5 = 0;
				while (true)
				{
					short num6 = this.EntropySource.ReadShort();
					num5++;
					if (num6 == num3)
					{
						short num7 = this.EntropySource.ReadShort();
						num5++;
						if (num7 == num4)
						{
							break;
						}
					}
				}
				num2 = num5 - 2;
				this.EntropySource.WriteInt(-num5);
			}
			image.DecodeBitmap(mmr, num, flag, false, null, array, array2, mmr ? 0 : num2 - 18);
			if (this.immediate)
			{
				CipherSession session = this.EntropySource.FindTypedItem(this.ChannelInfo.GetPageAssociation());
				BitImage pageImage = session.GetCipher();
				int num8 = this.Config.GetValue(StringResolver.Decode(-75608833));
				// The page grows only when GetPrimaryHash() is -1 and the region reaches past the
				// current height. With FourthIndex 100, SecondIndex 50 and a height of 120, it is
				// resized to 150.
				if (session.GetPrimaryHash() == -1 && this.FourthIndex + this.SecondIndex > pageImage.GetHeight())
				{
					pageImage.Resize(this.FourthIndex + this.SecondIndex, session.GetSequence().GetValue(StringResolver.Decode(-75608941)));
				}
				pageImage.Compose(image, this.ThirdIndex, this.FourthIndex, num8);
			}
			else
			{
				image.Marker = this.ChannelInfo.GetSegmentNumber();
				this.EntropySource.AddObject(image);
			}
			if (this.unknownLength)
			{
				this.EntropySource.WriteInt(4);
			}
		}

		private void ReadFlags()
		{
			short num = this.EntropySource.ReadShort();
			this.flags.SetFlags(num);
		}
	}
