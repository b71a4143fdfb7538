/*
 * Renders a small HTML-like markup string into this rich-text control by walking an XML parse tree
 * and applying character and paragraph formats through window messages. SetStyledText fixes the
 * base font and colours. LoadMarkup then wraps and parses the markup and hands each top-level node
 * to RenderNode, which recurses. One CharacterFormat and one paragraph format are passed by ref
 * through the whole walk, so formatting set by a tag carries into later nodes until a text node
 * clears it. The openTags string records which markers are waiting for that cleanup, and
 * BeginUpdate and EndUpdate nest through a counter around the work.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Drawing;
using System.Xml;
using System.ComponentModel;


[ToolboxItem(false)]
internal sealed class FormattedRichTextBox : RichTextBox
{
	/// <summary>
	/// Nesting depth of BeginUpdate calls; only the step from 0 to 1 and the step back to 0 send
	/// anything to the control.
	/// </summary>
	private int updateDepth;
	/// <summary>
	/// Value returned by message 1073 at the outermost BeginUpdate, sent back by the matching
	/// outermost EndUpdate.
	/// </summary>
	private int savedEventMask;
	/// <summary>
	/// Markers appended by each recognised tag ("1" to "9", or "span") and by child node names; a
	/// text node scans it for digits to undo effects, then empties it.
	/// </summary>
	private string openTags = String.Empty;
	private bool insideChild;
	/// <summary>
	/// Maps a lower-case tag name to a switch case in RenderNode and is built on first render; no
	/// tag maps to case 5.
	/// </summary>
	private Dictionary<string, int> tagMap;
	private Font baseFont;
	/// <summary>
	/// Colour used by the next font reset after a text node; colour attributes change it, while
	/// defaultColor keeps the value from SetStyledText.
	/// </summary>
	private DeviceColor currentColor;
	private DeviceColor defaultColor;
	/// <summary>
	/// Computed by the first LoadMarkup that finds it at 0 and reused afterwards, even if the base
	/// font changes later.
	/// </summary>
	private int defaultFontHeight;
	/// <summary>
	/// Height set by a size attribute; reset to the default height at paragraph, span and div
	/// boundaries.
	/// </summary>
	private int currentFontHeight;

	public FormattedRichTextBox()
	{
	}

	/// <summary>
	/// When bit 8 of the returned mask is clear, wAlignment is ignored and Left is returned.
	/// </summary>
	public ParagraphAlignment GetAlignment()
	{
		PrinterSettingsData result = default(PrinterSettingsData);
		result.cbSize = Marshal.SizeOf<PrinterSettingsData>(result);
		NativeMethods.SendMessage(new HandleRef(this, this.Handle), 1085, 1, ref result);
		if ((result.dwMask & 8U) == 0U)
		{
			return ParagraphAlignment.Left;
		}
		return (ParagraphAlignment)result.wAlignment;
	}

	/// <summary>
	/// Only mask bit 8 is set, the same bit GetAlignment checks before trusting wAlignment.
	/// </summary>
	public void SetAlignment(ParagraphAlignment alignment)
	{
		PrinterSettingsData paraFormat = default(PrinterSettingsData);
		paraFormat.cbSize = Marshal.SizeOf<PrinterSettingsData>(paraFormat);
		paraFormat.dwMask = 8U;
		paraFormat.wAlignment = (short)((ushort)alignment);
		NativeMethods.SendMessage(new HandleRef(this, this.Handle), 1095, 1, ref paraFormat);
	}

	/// <summary>
	/// Each Get/Set pair fills cbSize before sending, because the control reads the struct size
	/// from that field; the All variants differ only by passing 4 instead of 1.
	/// </summary>
	public PrinterSettingsData GetParagraphFormat()
	{
		PrinterSettingsData result = default(PrinterSettingsData);
		result.cbSize = Marshal.SizeOf<PrinterSettingsData>(result);
		NativeMethods.SendMessage(new HandleRef(this, this.Handle), 1085, 1, ref result);
		return result;
	}

	/// <summary>
	/// Works on a copy, so the caller's struct keeps its own cbSize.
	/// </summary>
	public void SetParagraphFormat(PrinterSettingsData paraFormat)
	{
		PrinterSettingsData field = paraFormat;
		field.cbSize = Marshal.SizeOf<PrinterSettingsData>(field);
		NativeMethods.SendMessage(new HandleRef(this, this.Handle), 1095, 1, ref field);
	}

	public PrinterSettingsData GetParagraphFormatAll()
	{
		PrinterSettingsData result = default(PrinterSettingsData);
		result.cbSize = Marshal.SizeOf<PrinterSettingsData>(result);
		NativeMethods.SendMessage(new HandleRef(this, this.Handle), 1085, 4, ref result);
		return result;
	}

	public void SetParagraphFormatAll(PrinterSettingsData paraFormat)
	{
		PrinterSettingsData field = paraFormat;
		field.cbSize = Marshal.SizeOf<PrinterSettingsData>(field);
		NativeMethods.SendMessage(new HandleRef(this, this.Handle), 1095, 4, ref field);
	}

	public CharacterFormat GetCharFormat()
	{
		CharacterFormat result = default(CharacterFormat);
		result.cbSize = Marshal.SizeOf<CharacterFormat>(result);
		NativeMethods.SendMessage(new HandleRef(this, this.Handle), 1082, 1, ref result);
		return result;
	}

	public void SetCharFormat(CharacterFormat charFormat)
	{
		CharacterFormat field = charFormat;
		field.cbSize = Marshal.SizeOf<CharacterFormat>(field);
		NativeMethods.SendMessage(new HandleRef(this, this.Handle), 1092, 1, ref field);
	}

	public CharacterFormat GetCharFormatAll()
	{
		CharacterFormat result = default(CharacterFormat);
		result.cbSize = Marshal.SizeOf<CharacterFormat>(result);
		NativeMethods.SendMessage(new HandleRef(this, this.Handle), 1082, 4, ref result);
		return result;
	}

	public void SetCharFormatAll(CharacterFormat charFormat)
	{
		CharacterFormat field = charFormat;
		field.cbSize = Marshal.SizeOf<CharacterFormat>(field);
		NativeMethods.SendMessage(new HandleRef(this, this.Handle), 1092, 4, ref field);
	}

	/// <summary>
	/// Only the outermost call saves the value from message 1073 and sends message 11 with 0;
	/// nested calls only count. Every call must be matched by exactly one EndUpdate.
	/// </summary>
	public void BeginUpdate()
	{
		this.updateDepth++;
		if (this.updateDepth > 1)
		{
			return;
		}
		this.savedEventMask = NativeMethods.SendMessage(new HandleRef(this, this.Handle), 1073, 0, 0);
		NativeMethods.SendMessage(new HandleRef(this, this.Handle), 11, 0, 0);
	}

	/// <summary>
	/// Acts only when the depth is back at 0, sending message 11 with 1 and then restoring the
	/// saved value through message 1073.
	/// </summary>
	public void EndUpdate()
	{
		this.updateDepth--;
		if (this.updateDepth > 0)
		{
			return;
		}
		NativeMethods.SendMessage(new HandleRef(this, this.Handle), 11, 1, 0);
		NativeMethods.SendMessage(new HandleRef(this, this.Handle), 1073, 0, this.savedEventMask);
	}

	public bool IsUpdating()
	{
		return this.updateDepth != 0;
	}

	/// <summary>
	/// Message 1226 is sent here because it needs a native handle; if the handle is recreated, this
	/// runs again.
	/// </summary>
	protected override void OnHandleCreated(EventArgs e)
	{
		base.OnHandleCreated(e);
		NativeMethods.SendMessage(new HandleRef(this, this.Handle), 1226, 1, 1);
	}

	/// <summary>
	/// Tags not listed here still have their children walked, but they add no formatting of their
	/// own.
	/// </summary>
	private void InitTagMap()
	{
		this.tagMap = new Dictionary<string, int>(10);
		this.tagMap.Add("b", 0);
		this.tagMap.Add("strong", 1);
		this.tagMap.Add("i", 2);
		this.tagMap.Add("em", 3);
		this.tagMap.Add("u", 4);
		this.tagMap.Add("s", 6);
		this.tagMap.Add("strike", 7);
		this.tagMap.Add("span", 8);
		this.tagMap.Add("br", 9);
	}

	/// <summary>
	/// Packs the components into one int: red in bits 0-7, green in 8-15 and blue in 16-23. For
	/// example, (255, 128, 0) gives 255 + 32768 = 33023. Nothing is masked, so a component above
	/// 255 spills into the next byte.
	/// </summary>
	private int ToRgb(int red, int green, int blue)
	{
		return red | green << 8 | blue << 16;
	}

	/// <summary>
	/// Alpha is dropped.
	/// </summary>
	private int ToRgb(Color color)
	{
		int r = (int)color.R;
		int g = (int)color.G;
		int b = (int)color.B;
		return this.ToRgb(r, g, b);
	}

	/// <summary>
	/// Must run before LoadMarkup, which reads baseFont. The two PDF standard font names are
	/// swapped for installed Windows faces, and style is read as a ColorStyle that seeds both the
	/// current and the default colour.
	/// </summary>
	public void SetStyledText(string markup, MeasuredText measuredText, CloneableNode style)
	{
		string text = measuredText.GetText();
		if (measuredText is StandardFontMetrics)
		{
			if (measuredText.GetText() == "SYMBOL")
			{
				text = "Symbol";
			}
			else if (measuredText.GetText() == "ZAPFDINGBATS")
			{
				text = "Wingdings";
			}
		}
		this.baseFont = new Font(text, measuredText.GetBaseSize(), (FontStyle)measuredText.GetFont());
		ColorStyle colorStyle = style as ColorStyle;
		this.currentColor = colorStyle.GetColor();
		this.defaultColor = colorStyle.GetColor();
		this.LoadMarkup(markup);
	}

	/// <summary>
	/// Resets the formatting to base values before rendering: the default height is derived once,
	/// and face, colour and height are set from the base font and currentColor. The markup is then
	/// parsed, and every top-level node is rendered with the same two format structs.
	/// </summary>
	public void LoadMarkup(string markup)
	{
		CharacterFormat charFormat = this.GetCharFormatAll();
		PrinterSettingsData paraFormat = this.GetParagraphFormatAll();
		if (this.defaultFontHeight == 0)
		{
			// Scales the control's current height by the base font size over 8; for example,
			// yHeight 200 and size 10 give 250.
			this.defaultFontHeight = (int)(charFormat.yHeight * this.baseFont.Size / 8f);
		}
		string text = new string(charFormat.szFaceName);
		int num = charFormat.crTextColor;
		int num2 = this.defaultFontHeight;
		text = this.baseFont.Name;
		// The current colour is converted and packed like the other colours.
		num = this.ToRgb((Color)this.currentColor);
		num2 = this.defaultFontHeight;
		charFormat.szFaceName = new char[32];
		// At most 31 characters go into the 32-char buffer, so the last slot stays '\0' and longer
		// names are cut off.
		text.CopyTo(0, charFormat.szFaceName, 0, Math.Min(31, text.Length));
		charFormat.crTextColor = num;
		charFormat.yHeight = num2;
		charFormat.dwMask |= 3758096384U;
		charFormat.dwEffects &= 3221225471U;
		this.HideSelection = true;
		// Paired with the EndUpdate at the end; each RenderNode call nests its own pair inside
		// this one.
		int depth = this.updateDepth;
		this.BeginUpdate();
		try
		{
			markup = markup.Replace("<ins>", "<u>");
			markup = markup.Replace("<del>", "<u>");
			markup = markup.Replace("</ins>", "</u>");
			markup = markup.Replace("</del>", "</u>");
			// Wrapping everything in one span gives the parser a single root, so bare text or several
			// top-level nodes still load; malformed markup makes LoadXml throw.
			string text2 = "<span>" + markup + "</span>";
			XmlDocument xmlDocument = new XmlDocument();
			// With no resolver, external references are not fetched. Whitespace is preserved so that
			// spaces between tags become text nodes and are rendered.
			xmlDocument.XmlResolver = null;
			xmlDocument.PreserveWhitespace = true;
			xmlDocument.LoadXml(text2);
			foreach (XmlNode node in xmlDocument.ChildNodes[0].ChildNodes)
			{
				this.RenderNode(node, ref charFormat, ref paraFormat);
				this.insideChild = false;
				num = this.ToRgb((Color)this.defaultColor);
				charFormat.crTextColor = num;
			}
			// Leaves the caret after all the text with nothing selected.
			this.SelectionStart = this.TextLength + 1;
			this.SelectionLength = 0;
		}
		finally
		{
			this.updateDepth = depth + 1;
			this.EndUpdate();
			this.HideSelection = false;
		}
	}

	/// <summary>
	/// Applies one node's tag to the shared format structs, inserts text nodes at the caret, then
	/// recurses into the children in order. Example: for &lt;strong&gt;Hi&lt;/strong&gt;, case 1
	/// sets the effect bit, sets weight 700 and adds "2". The child loop then adds "#text", and the
	/// text node inserts Hi with that format. It finds "2", clears the bit, sets weight 400 and
	/// empties openTags.
	/// </summary>
	internal void RenderNode(XmlNode node, ref CharacterFormat charFormat, ref PrinterSettingsData paraFormat)
	{
		if (this.tagMap == null)
		{
			this.InitTagMap();
		}
		// A node that follows a p element, or the first child of a span or div, starts again at
		// the default height.
		if (node.PreviousSibling != null)
		{
			if (node.PreviousSibling.Name == "p")
			{
				this.currentFontHeight = this.defaultFontHeight;
				charFormat.yHeight = this.currentFontHeight;
			}
		}
		else if (node.ParentNode != null)
		{
			if (node.ParentNode.Name == "span")
			{
				this.currentFontHeight = this.defaultFontHeight;
				charFormat.yHeight = this.currentFontHeight;
			}
			else if (node.ParentNode.Name == "div")
			{
				this.currentFontHeight = this.defaultFontHeight;
				charFormat.yHeight = this.currentFontHeight;
			}
		}
		// The tag lookup ignores case; the #text and #comment checks below use the unchanged name.
		string name = node.Name.ToLower();
		char[] trimChars = new char[]
		{
			' ',
			'\0'
		};
		this.HideSelection = true;
		this.BeginUpdate();
		int num2;
		if (name != null && this.tagMap.TryGetValue(name, out num2))
		{
			switch (num2)
			{
			// Case 0 (tag b) reads the color, size and face attributes into local copies and
			// writes them back together; it sets no weight or effect bit.
			case 0:
			{
				if (node.Attributes != null)
				{
					string text = new string(charFormat.szFaceName);
					int num3 = charFormat.crTextColor;
					int num4 = charFormat.yHeight;
					foreach (XmlAttribute xmlAttribute in node.Attributes)
					{
						string text2 = xmlAttribute.Name.ToLower();
						text = text.Trim(trimChars);
						if (text2 != null)
						{
							if (!(text2 == "color"))
							{
								if (!(text2 == "size"))
								{
									if (text2 == "face")
									{
										text = xmlAttribute.Value;
									}
								}
								else
								{
									// Multiplies the attribute value by 100, so size="12" gives
									// 1200. The value also becomes currentFontHeight, so later
									// nodes keep it until a boundary reset.
									num4 = (int)(float.Parse(xmlAttribute.Value) * 20f * 5f);
									this.currentFontHeight = num4;
								}
							}
							else if (xmlAttribute.Value[0] != '#')
							{
								Color color = Color.FromName(xmlAttribute.Value);
								num3 = this.ToRgb(color);
								this.currentColor = (DeviceColor)color;
							}
							else
							{
								try
								{
									// A #RRGGBB value is read as three two-digit hex pairs. A
									// short or non-hex value throws, the catch ignores it, and the
									// previous colour is kept.
									Color color2 = Color.FromArgb((int)byte.Parse(xmlAttribute.Value.Substring(1, 2), System.Globalization.NumberStyles.HexNumber), (int)byte.Parse(xmlAttribute.Value.Substring(3, 2), System.Globalization.NumberStyles.HexNumber), (int)byte.Parse(xmlAttribute.Value.Substring(5, 2), System.Globalization.NumberStyles.HexNumber));
									num3 = this.ToRgb(color2);
									this.currentColor = (DeviceColor)color2;
								}
								catch
								{
								}
							}
						}
					}
					charFormat.szFaceName = new char[32];
					text.CopyTo(0, charFormat.szFaceName, 0, Math.Min(31, text.Length));
					charFormat.crTextColor = num3;
					// If no size attribute has set currentFontHeight, num4 still holds the height
					// read from charFormat.
					if (this.currentFontHeight == 0)
					{
						charFormat.yHeight = num4;
					}
					else
					{
						charFormat.yHeight = this.currentFontHeight;
					}
					charFormat.dwMask |= 3758096384U;
					charFormat.dwEffects &= 3221225471U;
				}
				// Marker "1" makes the next text node restore the base face and currentColor.
				this.openTags += "1";
				break;
			}
			// Each effect case sets its mask and effect bits and adds a marker digit; the cleanup
			// after the next text node matches these digits one for one.
			case 1:
				charFormat.dwMask |= 4194305U;
				charFormat.dwEffects |= 1U;
				charFormat.wWeight = 700;
				this.openTags += "2";
				break;
			case 2:
				charFormat.dwMask |= 2U;
				charFormat.dwEffects |= 2U;
				this.openTags += "3";
				break;
			case 3:
				charFormat.dwMask |= 8388612U;
				charFormat.dwEffects |= 4U;
				charFormat.bUnderlineType = 1;
				this.openTags += "4";
				break;
			case 4:
				charFormat.dwMask |= 8U;
				charFormat.dwEffects |= 8U;
				this.openTags += "5";
				break;
			// Cases 6 and 7 share mask bits but set different effect bits, so s and strike each
			// clear only their own bit later.
			case 6:
				charFormat.dwMask |= 196608U;
				charFormat.dwEffects |= 131072U;
				this.openTags += "7";
				break;
			case 7:
				charFormat.dwMask |= 196608U;
				charFormat.dwEffects |= 65536U;
				this.openTags += "8";
				break;
			// A span's style text selects the paragraph alignment: underline gives 1, line-through
			// gives 2 and overline gives 3. They are tested in that order and only the first match
			// applies; the value then stays in paraFormat for every later text node.
			case 8:
				if (node.Attributes != null)
				{
					foreach (XmlAttribute xmlAttribute2 in node.Attributes)
					{
						string text3 = xmlAttribute2.Name.ToLower();
						if (text3 != null && text3 == "style")
						{
							if (xmlAttribute2.Value.IndexOf("underline") > 0)
							{
								paraFormat.dwMask |= 8U;
								paraFormat.wAlignment = 1;
							}
							else if (xmlAttribute2.Value.IndexOf("line-through") > 0)
							{
								paraFormat.dwMask |= 8U;
								paraFormat.wAlignment = 2;
							}
							else if (xmlAttribute2.Value.IndexOf("overline") > 0)
							{
								paraFormat.dwMask |= 8U;
								paraFormat.wAlignment = 3;
							}
						}
					}
				}
				this.openTags += "span";
				break;
			// br sets paragraph numbering to 1 in the shared paraFormat, and nothing in this walk
			// resets it.
			case 9:
				if (paraFormat.wNumbering != 1)
				{
					paraFormat.dwMask |= 32U;
					paraFormat.wNumbering = 1;
				}
				this.openTags += "9";
				break;
			}
		}
		// Inserts the text at the caret, selects it, applies both formats, then moves the caret to
		// the end so the next insert appends.
		if (node.Name == "#text")
		{
			int selectionStart = this.SelectionStart;
			this.SelectedText = this.UnescapeXml(node.OuterXml);
			this.SelectionStart = selectionStart;
			this.SelectionLength = node.OuterXml.Length;
			this.SetParagraphFormat(paraFormat);
			this.SetCharFormat(charFormat);
			this.SelectionStart = this.TextLength + 1;
			this.SelectionLength = 0;
			// Clears every effect bit whose marker is pending, so later siblings render plain
			// unless their own tags set the bit again.
			if (this.openTags.IndexOf("2") >= 0)
			{
				charFormat.dwEffects &= 4294967294U;
				charFormat.wWeight = 400;
			}
			if (this.openTags.IndexOf("3") >= 0)
			{
				charFormat.dwEffects &= 4294967293U;
			}
			if (this.openTags.IndexOf("4") >= 0)
			{
				charFormat.dwEffects &= 4294967291U;
			}
			if (this.openTags.IndexOf("5") >= 0)
			{
				charFormat.dwEffects &= 4294967287U;
			}
			if (this.openTags.IndexOf("7") >= 0)
			{
				charFormat.dwEffects &= 4294836223U;
			}
			if (this.openTags.IndexOf("8") >= 0)
			{
				charFormat.dwEffects &= 4294901759U;
			}
			// Resets the face to the base font, but the colour to currentColor, which may still
			// hold the last colour attribute.
			if (this.openTags.IndexOf("1") >= 0)
			{
				string fontFamilyName = this.baseFont.Name;
				charFormat.szFaceName = new char[32];
				fontFamilyName.CopyTo(0, charFormat.szFaceName, 0, Math.Min(31, fontFamilyName.Length));
				charFormat.crTextColor = this.ToRgb((Color)this.currentColor);
				charFormat.dwMask |= 3758096384U;
				charFormat.dwEffects &= 3221225471U;
			}
			// Emptied after every text node, so each marker affects only the first text that
			// follows it.
			this.openTags = string.Empty;
		}
		else if (node.Name == "#comment")
		{
			int selectionStart2 = this.SelectionStart;
			this.SelectedText = node.OuterXml;
			this.SelectionStart = selectionStart2;
			this.SelectionLength = node.OuterXml.Length;
			this.SelectionStart = this.TextLength + 1;
			this.SelectionLength = 0;
		}
		// Before each child of a span, strong, i or em element, the face and colour go back to the
		// base font and default colour, but only if no markers are pending.
		if (node.HasChildNodes)
		{
			foreach (XmlNode child in node.ChildNodes)
			{
				if (child.ParentNode.Name == "span" && this.openTags == string.Empty)
				{
					string fontFamilyName2 = this.baseFont.Name;
					charFormat.szFaceName = new char[32];
					fontFamilyName2.CopyTo(0, charFormat.szFaceName, 0, Math.Min(31, fontFamilyName2.Length));
					charFormat.crTextColor = this.ToRgb((Color)this.defaultColor);
					charFormat.dwMask |= 3758096384U;
					charFormat.dwEffects &= 3221225471U;
				}
				else if (child.ParentNode.Name == "strong" && this.openTags == string.Empty)
				{
					string fontFamilyName3 = this.baseFont.Name;
					charFormat.szFaceName = new char[32];
					fontFamilyName3.CopyTo(0, charFormat.szFaceName, 0, Math.Min(31, fontFamilyName3.Length));
					charFormat.crTextColor = this.ToRgb((Color)this.defaultColor);
					charFormat.dwMask |= 3758096384U;
					charFormat.dwEffects &= 3221225471U;
				}
				else if (child.ParentNode.Name == "i" && this.openTags == string.Empty)
				{
					string fontFamilyName4 = this.baseFont.Name;
					charFormat.szFaceName = new char[32];
					fontFamilyName4.CopyTo(0, charFormat.szFaceName, 0, Math.Min(31, fontFamilyName4.Length));
					charFormat.crTextColor = this.ToRgb((Color)this.defaultColor);
					charFormat.dwMask |= 3758096384U;
					charFormat.dwEffects &= 3221225471U;
				}
				else if (child.ParentNode.Name == "em" && this.openTags == string.Empty)
				{
					string fontFamilyName5 = this.baseFont.Name;
					charFormat.szFaceName = new char[32];
					fontFamilyName5.CopyTo(0, charFormat.szFaceName, 0, Math.Min(31, fontFamilyName5.Length));
					charFormat.crTextColor = this.ToRgb((Color)this.defaultColor);
					charFormat.dwMask |= 3758096384U;
					charFormat.dwEffects &= 3221225471U;
				}
				this.insideChild = true;
				// Appending the child's name keeps openTags non-empty until a text node empties
				// it, which decides whether the next sibling gets the reset above.
				this.openTags += child.Name;
				this.RenderNode(child, ref charFormat, ref paraFormat);
			}
		}
		this.EndUpdate();
	}

	/// <summary>
	/// Only these three entities are converted back. &amp;amp; is handled last, so "&amp;amp;lt;"
	/// becomes "&amp;lt;" rather than "&lt;".
	/// </summary>
	private string UnescapeXml(string text)
	{
		text = text.Replace("&lt;", "<");
		text = text.Replace("&gt;", ">");
		text = text.Replace("&amp;", "&");
		return text;
	}
}
