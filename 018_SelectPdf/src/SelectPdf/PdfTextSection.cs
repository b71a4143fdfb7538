/*
 * Describes one block of text to be drawn at a position on a PDF page, holding its font, colors,
 * alignment, spacing and transparency until rendering. The properties only store values; nothing
 * is checked or applied until Render. Render builds a text style and render properties from the
 * engine and draws the text through the page resources. Because Render may fill in a missing
 * width, a section's Width can change after it is drawn.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Text;

namespace SelectPdf
{
	public class PdfTextSection : PdfSectionElement
	{
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string text;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private float x;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private float y;

		/// <summary>
		/// Width and height use -1 to mean not set. A negative width is filled in at render time,
		/// and a negative height selects the drawing call without a height.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private float width = -1f;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private float height = -1f;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private Font font;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool embedFont;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool allowMultiLine;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool wrapText;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private PdfTextHorizontalAlign horizontalAlign;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private PdfTextVerticalAlign verticalAlign;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool rightToLeft;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private float characterSpacing;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private float wordSpacing;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private Color backColor = Color.Empty;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private Color foreColor = Color.Empty;

		/// <summary>
		/// Leading and TextRise also start at -1 and are passed to the render properties unchanged.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private float leading = -1f;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private float direction;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private float textRise = -1f;

		/// <summary>
		/// Transparency starts at 100 and is handed to the resources as is; no range is enforced
		/// here.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int transparency = 100;

		public PdfTextSection(float x, float y, float width, float height, string text, Font font, Color color)
		{
			this.x = x;
			this.y = y;
			// Goes through the Text setter, so the stored text already has its substitutions
			// applied.
			this.Text = text;
			this.font = font;
			this.ForeColor = color;
			this.allowMultiLine = true;
			this.width = width;
			this.height = height;
			// Embedding is switched on when any character needs more than one UTF-8 byte. For
			// example, "abc" gives 3 bytes for 3 chars and leaves it off, while "é" gives 2 bytes
			// for 1 char and turns it on. The test uses the raw argument, and null or empty text
			// leaves embedding off.
			if (text != null && text.Length > 0)
			{
				this.embedFont = (Encoding.UTF8.GetByteCount(text) != text.Length);
			}
		}

		public PdfTextHorizontalAlign HorizontalAlign
		{
			get
			{
				return this.horizontalAlign;
			}
			set
			{
				this.horizontalAlign = value;
			}
		}

		public PdfTextVerticalAlign VerticalAlign
		{
			get
			{
				return this.verticalAlign;
			}
			set
			{
				this.verticalAlign = value;
			}
		}

		public bool RightToLeft
		{
			get
			{
				return this.rightToLeft;
			}
			set
			{
				this.rightToLeft = value;
			}
		}

		public float CharacterSpacing
		{
			get
			{
				return this.characterSpacing;
			}
			set
			{
				this.characterSpacing = value;
			}
		}

		public float WordSpacing
		{
			get
			{
				return this.wordSpacing;
			}
			set
			{
				this.wordSpacing = value;
			}
		}

		public float Leading
		{
			get
			{
				return this.leading;
			}
			set
			{
				this.leading = value;
			}
		}

		public float Direction
		{
			get
			{
				return this.direction;
			}
			set
			{
				this.direction = value;
			}
		}

		public float TextRise
		{
			get
			{
				return this.textRise;
			}
			set
			{
				this.textRise = value;
			}
		}

		public Color BackColor
		{
			get
			{
				return this.backColor;
			}
			set
			{
				this.backColor = value;
			}
		}

		public Color ForeColor
		{
			get
			{
				return this.foreColor;
			}
			set
			{
				this.foreColor = value;
			}
		}

		/// <summary>
		/// The setter swaps two substrings for their stored forms, and the getter swaps them back,
		/// so the field always holds the stored form. A null value makes Replace throw, and the
		/// catch then keeps or returns null unchanged.
		/// </summary>
		public string Text
		{
			get
			{
				string result;
				try
				{
					result = this.text.Replace(ErrorMessages.msu(-1997778334), ErrorMessages.msu(-1997796703)).Replace(ErrorMessages.msu(-1997778308), ErrorMessages.msu(-1997796683));
				}
				catch
				{
					result = this.text;
				}
				return result;
			}
			set
			{
				try
				{
					this.text = value.Replace(ErrorMessages.msu(-1997796703), ErrorMessages.msu(-1997778334)).Replace(ErrorMessages.msu(-1997796683), ErrorMessages.msu(-1997778308));
				}
				catch
				{
					this.text = value;
				}
			}
		}

		public float X
		{
			get
			{
				return this.x;
			}
			set
			{
				this.x = value;
			}
		}

		public float Y
		{
			get
			{
				return this.y;
			}
			set
			{
				this.y = value;
			}
		}

		public float Width
		{
			get
			{
				return this.width;
			}
			set
			{
				this.width = value;
			}
		}

		public float Height
		{
			get
			{
				return this.height;
			}
			set
			{
				this.height = value;
			}
		}

		public Font Font
		{
			get
			{
				return this.font;
			}
			set
			{
				this.font = value;
			}
		}

		public bool EmbedFont
		{
			get
			{
				return this.embedFont;
			}
			set
			{
				this.embedFont = value;
			}
		}

		public int Transparency
		{
			get
			{
				return this.transparency;
			}
			set
			{
				this.transparency = value;
			}
		}

		/// <summary>
		/// Returns without drawing when element is not NativeResources or page is not a
		/// DocumentEngine, so a wrong argument type produces no output and no error.
		/// </summary>
		internal override void Render(object element, object page)
		{
			NativeResources resources = element as NativeResources;
			if (resources == null)
			{
				return;
			}
			DocumentEngine engine = page as DocumentEngine;
			if (engine == null)
			{
				return;
			}
			// The font is embedded if this section asks for it or if engine.oxu() returns true.
			bool embed = this.embedFont || engine.oxu();
			ITextStyle textStyle = null;
			try
			{
				textStyle = engine.oxf().__n0bf88416b87c1c7edbc6b545(this.font, embed);
			}
			catch (Exception ex)
			{
				throw new HtmlToPdfException(String.Format(ErrorMessages.msu(-1997796711), ex.Message));
			}
			IRenderProperties properties;
			try
			{
				properties = resources.__n838acbffa2b5b1f9fe97948d();
			}
			catch (Exception ex2)
			{
				throw new HtmlToPdfException(String.Format(ErrorMessages.msu(-1997796489), ex2.Message));
			}
			properties.__n2fe9f7cbf4e8bcb113ecd264((NativeColor)this.BackColor);
			properties.__nd5fb2dc76dadd97905f72845((NativeColor)this.ForeColor);
			properties.__n2fe9f7cbf4e8bcb113ecd264(resources.__n71592853261032bf2417619d(this.Transparency));
			// Multi-line breaking needs both wrapText and allowMultiLine; otherwise, text that
			// does not fit is cropped.
			if (this.wrapText && this.allowMultiLine)
			{
				properties.__n2fe9f7cbf4e8bcb113ecd264(TextBreakMode.MultiLineTextBreak);
			}
			else
			{
				properties.__n2fe9f7cbf4e8bcb113ecd264(TextBreakMode.Cropping);
			}
			properties.__n2fe9f7cbf4e8bcb113ecd264(EnumMapper.FromLibraryHorizontalAlign(this.HorizontalAlign));
			properties.__n2fe9f7cbf4e8bcb113ecd264(EnumMapper.FromLibraryVerticalAlign(this.VerticalAlign));
			properties.__na528b2e32741e993f758ffda(this.RightToLeft);
			properties.__n7a21075339dd02c9826cee62(this.CharacterSpacing);
			properties.__n7b3077fa41f11ea65c5ea499(this.WordSpacing);
			properties.__nd5fb2dc76dadd97905f72845(this.Leading);
			properties.__n6cbc237876b2f8d8e4c4a358(this.Direction);
			properties.__n7b1d1f4ff4486ce4059418f7(this.TextRise);
			// Sets width to the resources' width less x, for example 595 - 50 = 545, and stores it
			// in the field. Later renders then reuse 545 even if the resources differ.
			if (this.width < 0f)
			{
				this.width = resources.__n7345105b0ed53b25316b846b().Width - this.x;
			}
			try
			{
				// A negative height calls the overload without a height; otherwise the height is
				// passed along with the width.
				if (this.height < 0f)
				{
					resources.__n71592853261032bf2417619d(this.x, this.y, this.width, this.text, textStyle, properties, RectangleF.Empty);
				}
				else
				{
					resources.__n71592853261032bf2417619d(this.x, this.y, this.width, this.height, this.text, textStyle, properties, RectangleF.Empty);
				}
			}
			catch (Exception ex3)
			{
				throw new HtmlToPdfException(String.Format(ErrorMessages.msu(-1997796593), ex3.Message));
			}
		}
	}
}
