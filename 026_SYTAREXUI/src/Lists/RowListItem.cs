/*
 * An item for the row list: a GDIButton with text, key and image, with ImagePadding being the
 * image width plus 4, or 0 with no image.
 */
using System.Drawing;

namespace SYTAREX.UI.Lists
{
	public class RowListItem : GDIButton
	{
		public int FixedWidth { get; set; } = -1;

		public RowListItem(string text, string key, Image image = null) : base(null)
		{
			Text = text;
			Key = key;
			Image = image;
		}

		public int ImagePadding => Image == null ? 0 : Image.Width + 4;
	}
}
