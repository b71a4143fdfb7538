/// <summary>
/// Holds a text style's family, size and fill colour, and renders them as one line of text. A new
/// instance has an empty family, size zero and black.
/// </summary>
sealed class TextStyle3
{
		float size;

		DeviceColor color = new DeviceColor((byte)0, (byte)0, (byte)0);

		string family = string.Empty;

		public string GetFamily()
		{
				var result = this.family;
				return result;
		}
		public void SetFamily(string value)
		{
				if (this.family != value)
				{
				this.family = value;
				}
		}

		public float GetSize()
		{
				var result = this.size;
				return result;
		}
		public void SetSize(float value)
		{
				if (this.size != value)
				{
				this.size = value;
				}
		}

		public DeviceColor GetColor()
		{
				var result = this.color;
				return result;
		}
		public void SetColor(DeviceColor value)
		{
				if (this.color != value)
				{
				this.color = value;
				}
		}

		/// <summary>
		/// Joins these parts with single spaces: a slash with the family, the size, a decoded
		/// operator token, and the colour formatted for the RGB space. For example, family "F1" at
		/// size 12 gives "/F1 12 " followed by the token and the colour text.
		/// </summary>
		public override string ToString()
		{
			var builder = new System.Text.StringBuilder();
			builder.Append('/');
			builder.Append(this.GetFamily());
			builder.Append(' ');
			builder.Append(this.size.ToString());
			builder.Append(' ');
			builder.Append(StringResolver.Decode(-75525749));
			builder.Append(' ');
			builder.Append(this.color.ToFormattedString(ColorSpace3.RGB, false));
			return builder.ToString();
		}
}
