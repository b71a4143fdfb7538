/*
 * Toolbar drop-down button that shows a glyph beside a swatch of its color and opens a palette
 * inside a popup. The picker keeps two colors: _color, which is drawn and may hold a preview, and
 * _oldColor, the value kept once the popup closes. The public AlphaChanged, ColorChanged,
 * ColorPreview and ColorReset methods update these two colors for the palette, which is
 * constructed with this picker. On close, _color is set back to _oldColor, the image is rebuilt
 * and Changed is raised.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using SYTAREX.Services;
using SYTAREX.UI.Extensions;
using SYTAREX.UI.Popups;
using SYTAREX.UI.Style;
using static SYTAREX.UI.Style.StyleColor;
using SYTAREX.UI.Properties;
using SYTAREX.UI.Services;

namespace SYTAREX.UI.Toolstrip
{
	public class ToolStripColorPicker : ToolStripDropDownButton, IColorPicker, IObjectBinderColumn
	{
		private SYTAREX.UI.Popups.Popup _popup;
		private sytarexColorPickerPalette _Palette;
		private bool _blnShowNone;
		private Color _color = Color.BlueViolet;
		private ColorPreviewStyles _PreviewStyle;
		private bool _showAlpha;
		private Image _glyph = Resources.SMStyleColor;
		private Color _oldColor;
		public event SimpleEventHandler Changed;


		/// <summary>
		/// Rebuilds the button image as a 16-pixel-high bitmap, 32 pixels wider than the glyph. The
		/// swatch fills the space after the glyph, shrunk 2 pixels at left and right and 4 at top
		/// and bottom. When disabled it draws a greyed glyph and no swatch; Color.Empty draws a
		/// cross.
		/// </summary>
		private void ConstructImage()
		{
			var glyph = _glyph ?? Resources.SMStyleColor;
			var bmp = new Bitmap(32 + glyph.Width, 16);
			var rect = bmp.GetRectBounds().NudgeLeftSide(1);
			using (var g = Graphics.FromImage(bmp))
			{
				if (Enabled)
				{
					g.DrawImageCenterLeft(glyph, rect, 0);
				}
				else
				{
					g.DrawDisabledImageCenterLeft(glyph, rect);
				}
				rect = rect.NudgeLeftSide(glyph.Width);
				rect.Inflate(-2, -4);
				if (Enabled)
				{
					if (_color == Color.Empty)
					{
						g.SmoothingMode = SmoothingMode.AntiAlias;
						g.DrawLine(Pens.Black, rect.Left, rect.Top, rect.Right, rect.Bottom);
						g.DrawLine(Pens.Black, rect.Left, rect.Bottom, rect.Right, rect.Top);
					}
					else
					{
						using (var brushOpaco = new SolidBrush(Color.FromArgb(255, _color)))
						{
							// With ShowAlpha the swatch shows a checker pattern under the
							// translucent color, with its left half painted opaque for comparison.
							if (_showAlpha)
							{
								using (var pattern = Resources.TransPat)
								using (var brushTrans = new TextureBrush(pattern))
								{
									g.FillRectangle(brushTrans, rect);
									var newRect = rect;
									newRect.Width = newRect.Width / 2;
									using (var brushColor = new SolidBrush(_color))
									{
										g.FillRectangle(brushColor, rect);
									}
									g.FillRectangle(brushOpaco, newRect);
								}
							}
							else
							{
								g.FillRectangle(brushOpaco, rect);
							}
						}
					}
					g.DrawRectangle(Pens.SlateGray, rect);
				}
			}
			// The previous image is disposed only after the new one is assigned.
			var oldImage = base.Image;
			base.Image = bmp;
			if (oldImage != null)
			{
				oldImage.Dispose();
			}
		}

		private void popup_Closed(System.Object sender, System.Windows.Forms.ToolStripDropDownClosedEventArgs e)
		{
			_color = _oldColor;
			ConstructImage();
			if (Changed != null)
			{
				Changed(this);
			}
		}

		protected override void OnDropDownShow(System.EventArgs e)
		{
			// The palette's Alpha value is transparency, 255 minus A: an A of 200 sets 55, and
			// Color.Empty sets 0.
			if (_color == Color.Empty)
			{
				_Palette.Alpha.Value = 0;
			}
			else
			{
				_Palette.Alpha.Value = 255 - _color.A;
			}
			// Snapshot restored on close unless the palette commits a new color.
			_oldColor = _color;
			_Palette.PreviewColor = _color;
			_Palette.ShowAlpha = _showAlpha;
			_Palette.ShowNone = _blnShowNone;
			// Palette height is 103, plus 15 with the alpha control and 13 with the None option;
			// both together give 131.
			var height = 103;
			if (_showAlpha)
			{
				height += 15;
			}
			if (_blnShowNone)
			{
				height += 13;
			}
			_Palette.Size = _Palette.MinimumSize = _Palette.MaximumSize = new Size(_Palette.Width, height);
			_Palette.Size = _Palette.Size;
			_popup.ResizeContents();
			base.OnDropDownShow(e);
		}

		public void AlphaChanged()
		{
			var newColor = _Palette.PreviewColor;
			var alpha = newColor.A;
			// Keeps the committed RGB and takes only the preview's alpha: committed (255,10,20,30)
			// with preview alpha 128 becomes (128,10,20,30) for both colors.
			_color = _oldColor = Color.FromArgb(alpha, _oldColor);
			ConstructImage();
		}

		public void ColorChanged()
		{
			_oldColor = _Palette.PreviewColor;
		}

		public void ColorPreview()
		{
			// Changes only the stored color; the button image is not rebuilt here.
			_color = _Palette.PreviewColor;
		}

		public void ColorReset()
		{
			_color = _oldColor;
			ConstructImage();
		}

		public ToolStripColorPicker() : this(null)
		{
		}
		public ToolStripColorPicker(SimpleEventHandler ChangedDelegate)
		{
			Init();
			if (ChangedDelegate != null)
			{
				Changed += ChangedDelegate;
			}
		}

		private void Init()
		{
			DisplayStyle = ToolStripItemDisplayStyle.Image;
			_Palette = new sytarexColorPickerPalette(this);
			_popup = new SYTAREX.UI.Popups.Popup(_Palette);
			_popup.Closed += popup_Closed;
			DropDown = _popup;
			ConstructImage();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && _Palette != null)
			{
				// Clears the palette's reference to this picker before disposing it.
				_Palette._Parent = null;
				_Palette.Dispose();
			}
			if (disposing)
			{
				if (_popup != null)
				{
					_popup.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Image Image
		{
			get
			{
				return base.Image;
			}
			// Assignments are ignored, so only ConstructImage sets the button image.
			set
			{
			}
		}

		public Image Glyph
		{
			get
			{
				return _glyph;
			}
			set
			{
				if (_glyph == value)
				{
					return;
				}
				_glyph = value;
				ConstructImage();
			}
		}

		public Color Color
		{
			get
			{
				return _color;
			}
			set
			{
				if (_color == value)
				{
					return;
				}
				_color = value;
				ConstructImage();
			}
		}

		public bool ShowAlpha
		{
			get
			{
				return _showAlpha;
			}
			set
			{
				if (_showAlpha == value)
				{
					return;
				}
				_showAlpha = value;
				ConstructImage();
			}
		}

		public ColorPreviewStyles PreviewStyle
		{
			get
			{
				return _PreviewStyle;
			}
			set
			{
				if (_PreviewStyle == value)
				{
					return;
				}
				_PreviewStyle = value;
				Invalidate();
			}
		}

		public bool ShowNone
		{
			get
			{
				return _blnShowNone;
			}
			set
			{
				_blnShowNone = value;
			}
		}


		public object Value
		{
			get { return _color; }
			set { this.Color = SafeDataCaster.ToColor(value); }
		}

	}
}
