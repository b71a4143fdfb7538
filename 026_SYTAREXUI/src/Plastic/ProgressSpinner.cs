/*
 * PictureBox locked to 48 by 48 that shows an animated resource image chosen by Style; each Style
 * assignment disposes the current image and loads the matching one.
 */
using System.Windows.Forms;
using SYTAREX.UI.Properties;

namespace SYTAREX.UI.Plastic
{
	public class ProgressSpinner : PictureBox
	{
		private ProgressSpinnerStyles _style;

		public enum ProgressSpinnerStyles
		{
			Circle,
			Bars,
			Ring
		}
		public ProgressSpinner()
		{
			this.MaximumSize = this.MinimumSize = this.Size = new System.Drawing.Size(48, 48);
			Init();
		}
		private void Init()
		{
			// Disposing first releases the previous animation before a new one replaces it.
			if (Image != null)
			{
				Image.Dispose();
				Image = null;
			}
			switch (_style)
			{
				case ProgressSpinnerStyles.Circle:
					{
						Image = Resources.animatedCircle;
						break;
					}

				case ProgressSpinnerStyles.Bars:
					{
						Image = Resources.animatedBars;
						break;
					}

				case ProgressSpinnerStyles.Ring:
					{
						Image = Resources.animatedRing;
						break;
					}
			}
		}

		public ProgressSpinnerStyles Style
		{
			get
			{
				return _style;
			}
			set
			{
				_style = value;
				Init();
			}
		}
	}
}
