/*
 * Holds six integers set positionally by the constructor and formats them into one descriptive
 * line whose fixed text pieces come from StringResolver.Decode.
 */
namespace Select.Pdf
{
	internal sealed class LayoutMetrics
	{
		public LayoutMetrics(int fflags, int italicangle, int ascender, int descender, int capHeight, int stemV)
		{
			this.Kind = fflags;
			this.Width = italicangle;
			this.Height = ascender;
			this.OffsetX = descender;
			this.OffsetY = capHeight;
			this.Advance = stemV;
		}

		public override string ToString()
		{
			string text = StringResolver.Decode(-75582741);
			int kind = this.Kind;
			// Adds a label chosen by Kind: a distinct one for each of 0, 1 and 2, one shared by 3
			// and 4, and nothing for any other value.
			if (kind != 0)
			{
				if (kind != 1)
				{
					if (kind != 2)
					{
						if (kind == 3 || kind == 4)
						{
							text += StringResolver.Decode(-75582830);
						}
					}
					else
					{
						text += StringResolver.Decode(-75582846);
					}
				}
				else
				{
					text += StringResolver.Decode(-75582730);
				}
			}
			else
			{
				text += StringResolver.Decode(-75582748);
			}
			// Width and Height, and then OffsetX and OffsetY, are each written as a pair using the
			// same separator and closing pieces.
			text = text + StringResolver.Decode(-75582813) + this.Width.ToString() + StringResolver.Decode(-75688555) + this.Height.ToString() + StringResolver.Decode(-75683172);
			text = text + StringResolver.Decode(-75582787) + this.OffsetX.ToString() + StringResolver.Decode(-75688555) + this.OffsetY.ToString() + StringResolver.Decode(-75683172);
			return text + StringResolver.Decode(-75582898) + this.Advance.ToString();
		}

		public int Kind;

		public int Width;

		public int Height;

		public int OffsetX;

		public int OffsetY;

		public int Advance;
	}
}
