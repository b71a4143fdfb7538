/*
 * Checks whether a page's parsed content operators use real colour, and also rebuilds the page's
 * text from those operators. HasMatchingRule walks colour and drawing operators and returns true
 * at the first colour whose name is not one of two decoded names. It calls MatchesColorSpec to
 * recurse into embedded forms and to inspect image properties. ApplyRules walks text operators and
 * appends to currentText, handing character runs to JoinWords or LayoutText. Those methods share
 * instance state (currentMatrix, bodyStyle, bounds, contentBounds, scaleY, frameInfo), so
 * characters must be processed in page order. Each AdvanceTransform moves currentMatrix past the
 * glyph just placed.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;

public abstract partial class DocumentCanvas : ISource
{
	/// <summary>
	/// Returns true as soon as one operator in the list sets a colour outside the two decoded
	/// names, or draws a form or image that does; an empty or null list yields false.
	/// </summary>
	private bool HasMatchingRule(ChildList2 operations, PropertyBag resources)
	{
		// The colour space chosen by an earlier operator stays in force for later colour operators
		// in the same list; it is null until one is seen.
		ColorParser colorParser = null;
		if (operations != null)
		{
			foreach (NamedValue operation in operations)
			{
				string name = operation.GetName();
				string[] operands = operation.GetValues();
				// Every delimiter character is stripped from the operator name before trimming, so
				// names match even with those characters attached.
				char[] separators = delimiters;
				for (int index = 0; index < separators.Length; index++)
				{
					char separator = separators[index];
					if (name.Contains(separator.ToString()))
					{
						name = name.Replace(separator.ToString(), string.Empty);
					}
				}
				string op = name.Trim();
				// The single-letter K and k operators are always read as four values and go
				// through the FromCmyk conversion.
				if (op.Length == 1 && (op[0] == 'K' || op[0] == 'k'))
				{
					Color color = ParseColor(operands, StringResolver.Decode(-75501238));
					if (!(color.Name == StringResolver.Decode(-75621842) || color.Name == StringResolver.Decode(-75621831)))
					{
						return true;
					}
				}
				else if (op == StringResolver.Decode(-75526122) || op == StringResolver.Decode(-75526119))
				{
					Color color = ParseColor(operands, StringResolver.Decode(-75501184));
					if (!(color.Name == StringResolver.Decode(-75621842) || color.Name == StringResolver.Decode(-75621831)))
					{
						return true;
					}
				}
				else if (op == StringResolver.Decode(-75525986) || op == StringResolver.Decode(-75526015))
				{
					// An unresolvable name leaves the previous parser in place rather than
					// clearing it.
					colorParser = ResolveReference(operands, resources, colorParser);
				}
				else if (op == StringResolver.Decode(-75526083) || op == StringResolver.Decode(-75526108) || op == StringResolver.Decode(-75525696) || op == StringResolver.Decode(-75525686))
				{
					Color color;
					// With no colour space resolved, the operand count picks the conversion: four
					// values go through FromCmyk, three are read directly, and any other count is
					// skipped.
					if (colorParser != null)
					{
						color = colorParser.Parse(operands);
					}
					else if (operands.Length == 4)
					{
						color = ParseColor(operands, StringResolver.Decode(-75501238));
					}
					else if (operands.Length == 3)
					{
						color = ParseColor(operands, StringResolver.Decode(-75501184));
					}
					else
					{
						continue;
					}
					if (!(color.Name == StringResolver.Decode(-75621842) || color.Name == StringResolver.Decode(-75621831)))
					{
						return true;
					}
				}
				else if (op == StringResolver.Decode(-75525979) && MatchesColorSpec(operands, resources))
				{
					return true;
				}
			}
		}
		return false;
	}

	/// <summary>
	/// The object name in operands[0], with a decoded prefix removed, is the resource key; a form
	/// is scanned recursively, while an image decoder is judged by its properties.
	/// </summary>
	private bool MatchesColorSpec(string[] operands, PropertyBag resources)
	{
		if (!(resources.GetEntries()[operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)] is FaxImageDecoder))
		{
			GraphicsRenderer renderer = resources[operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)] as GraphicsRenderer;
			PdfStream2 stream = renderer.Content() as PdfStream2;
			// Filters are applied before the stream bytes are parsed, so the parser sees decoded
			// operators.
			stream.ApplyFilterChain();
			PropertyBag3 dictionary = new PropertyBag3();
			PropertyBag nested = new PropertyBag();
			// The nested bag is only filled when the form carries its own entry under the decoded
			// key; otherwise the recursion runs with an empty bag.
			if (renderer.Content().ContainsKey2(StringResolver.Decode(-75517609)))
			{
				// The entry may be a key or a ValueReference, both resolved through
				// ValueReference.GetValue, or a dictionary stored inline.
				if (renderer.Content().GetValue(StringResolver.Decode(-75517609)) is IKey)
				{
					dictionary = ((renderer.Content().GetValue(StringResolver.Decode(-75517609)) as ValueReference).GetValue() as PropertyBag3);
				}
				else if (renderer.Content().GetValue(StringResolver.Decode(-75517609)) is ValueReference)
				{
					dictionary = ((renderer.Content().GetValue(StringResolver.Decode(-75517609)) as ValueReference).GetValue() as PropertyBag3);
				}
				else
				{
					dictionary = (renderer.Content().GetValue(StringResolver.Decode(-75517609)) as PropertyBag3);
				}
				Dictionary<string, FontMetricsReader> fonts = new Dictionary<string, FontMetricsReader>();
				// Each resource kind collected from the form's dictionary is merged into one bag,
				// which becomes the resources for the nested scan.
				nested = resourceMerger.MergeEntries(nested, resourceMerger.CollectFontResources(dictionary, null, ref fonts));
				nested = resourceMerger.MergeEntries(nested, resourceMerger.CollectWrappedEntries(dictionary));
				nested = resourceMerger.MergeEntries(nested, resourceMerger.CollectDirectEntries(dictionary));
				nested = resourceMerger.MergeEntries(nested, resourceMerger.CollectArrayEntries(dictionary));
				nested = resourceMerger.MergeEntries(nested, resourceMerger.CollectLinkedEntries(dictionary));
				nested = resourceMerger.MergeEntries(nested, resourceMerger.CollectMixedEntries(dictionary));
			}
			ContentParser parser = new ContentParser(stream.GetStream().ToArray());
			ChildList2 children = parser.Parse();
			// The recursion starts with a fresh null colour parser, so colour spaces set in the
			// outer list do not carry into the form.
			if (HasMatchingRule(children, nested))
			{
				return true;
			}
		}
		else if (resources.GetEntries()[operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)] is FaxImageDecoder)
		{
			FaxImageDecoder decoder = resources.GetEntries()[operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)] as FaxImageDecoder;
			// An image whose compression name is set and differs from the decoded name counts as
			// colour.
			if (decoder.GetCompressionName() != null && decoder.GetCompressionName() != StringResolver.Decode(-75501138))
			{
				return true;
			}
			// An image whose first owner name is set and matches neither decoded name also counts
			// as colour.
			if (decoder.GetOwnerNames() != null && decoder.GetOwnerNames()[0] != StringResolver.Decode(-75621404) && decoder.GetOwnerNames()[0] != StringResolver.Decode(-75621452))
			{
				return true;
			}
		}
		return false;
	}

	/// <summary>
	/// Three values are parsed with float.Parse, which throws on bad input; four values use
	/// TryParse, which leaves a failed component at 0. A space name with the wrong count falls
	/// through to opaque black (255, 0, 0, 0).
	/// </summary>
	private Color ParseColor(string[] values, string colorSpace)
	{
		float red = 0f;
		float green = 0f;
		float blue = 0f;
		float alpha = 1f;
		if (colorSpace == StringResolver.Decode(-75501184) && values.Length == 3)
		{
			red = float.Parse(values[0], CultureInfo.InvariantCulture);
			green = float.Parse(values[1], CultureInfo.InvariantCulture);
			blue = float.Parse(values[2], CultureInfo.InvariantCulture);
		}
		else if (colorSpace == StringResolver.Decode(-75501238) && values.Length == 4)
		{
			float.TryParse(values[0], NumberStyles.Float, CultureInfo.InvariantCulture, out float cyan);
			float.TryParse(values[1], NumberStyles.Float, CultureInfo.InvariantCulture, out float magenta);
			float.TryParse(values[2], NumberStyles.Float, CultureInfo.InvariantCulture, out float yellow);
			float.TryParse(values[3], NumberStyles.Float, CultureInfo.InvariantCulture, out float black);
			return FromCmyk(cyan, magenta, yellow, black);
		}
		// Components are scaled by 255 and cast to byte, for example 0.5 gives 127.5, which
		// becomes 127.
		return Color.FromArgb((int)(byte)(alpha * 255f), (int)(byte)(red * 255f), (int)(byte)(green * 255f), (int)(byte)(blue * 255f));
	}

	/// <summary>
	/// A name that ColorParser supports directly wins; otherwise a resource wrapping an array, a
	/// name or a dictionary builds the parser. If nothing resolves, current is returned unchanged.
	/// </summary>
	private ColorParser ResolveReference(string[] operands, PropertyBag resources, ColorParser current)
	{
		if (ColorParser.IsSupported(operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)))
		{
			current = ColorParser.CreateByName(operands[0].Replace(StringResolver.Decode(-75671065), string.Empty));
		}
		else if (resources.Contains(operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)) && resources[operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)] is ObjectWrapper2)
		{
			ObjectWrapper2 wrapper = resources[operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)] as ObjectWrapper2;
			ObjectArray2 array = wrapper.Context() as ObjectArray2;
			if (array != null)
			{
				// For an array, its first element names the family and the whole array is bound to
				// the parser.
				current = ColorParser.CreateBound((array[0] as PdfName).GetName(), array);
			}
			PdfName pdfName = wrapper.Context() as PdfName;
			if (pdfName != null)
			{
				current = ColorParser.CreateByName(pdfName.GetName());
			}
			PropertyBag3 dictionary = wrapper.Context() as PropertyBag3;
			if (dictionary != null)
			{
				current = ColorParser.CreateBound(StringResolver.Decode(-75622490), dictionary);
			}
		}
		return current;
	}

	/// <summary>
	/// Each channel is 255 × (1 − component) × (1 − black), clamped to 0..255; for example cyan 0,
	/// magenta 1, yellow 1, black 0 gives (255, 0, 0), and black 0.5 halves a full channel to 127.
	/// </summary>
	private Color FromCmyk(float cyan, float magenta, float yellow, float black)
	{
		float num = 255f * (1f - cyan) * (1f - black);
		float num2 = 255f * (1f - magenta) * (1f - black);
		float num3 = 255f * (1f - yellow) * (1f - black);
		return Color.FromArgb(255, (int)((!(num > 255f)) ? ((num < 0f) ? 0f : num) : 255f), (int)((!(num2 > 255f)) ? ((num2 < 0f) ? 0f : num2) : 255f), (int)((!(num3 > 255f)) ? ((num3 < 0f) ? 0f : num3) : 255f));
	}

	/// <summary>
	/// Walks text operators in order, updating font and spacing state and appending extracted text
	/// or a decoded separator to currentText.
	/// </summary>
	private void ApplyRules(ChildList2 operations, PropertyBag resources)
	{
		if (operations != null)
		{
			foreach (NamedValue operation in operations)
			{
				string name = operation.GetName();
				string[] operands = operation.GetValues();
				char[] separators = delimiters;
				for (int index = 0; index < separators.Length; index++)
				{
					char separator = separators[index];
					if (name.Contains(separator.ToString()))
					{
						name = name.Replace(separator.ToString(), string.Empty);
					}
				}
				string op = name.Trim();
				if (op == StringResolver.Decode(-75525659))
				{
					SetBaseOffset(operands);
				}
				else if (op == StringResolver.Decode(-75525724))
				{
					SetScale(operands);
				}
				else if (op == StringResolver.Decode(-75525800) || op == StringResolver.Decode(-75526050))
				{
					// These two operators only add the decoded separator and change no positioning
					// state.
					currentText += StringResolver.Decode(-75751888);
				}
				else if (op == StringResolver.Decode(-75525749))
				{
					SetFont(operands);
				}
				else if (op == StringResolver.Decode(-75668445) || op == StringResolver.Decode(-75525317) || op == StringResolver.Decode(-75525342))
				{
					// ExtractText returns null on failure, and appending null to a string leaves
					// currentText unchanged.
					currentText += ExtractText(operands, name, resources);
					// This test uses name, which is untrimmed, rather than op, so the extra
					// separator is only added when the stripped name has no surrounding
					// whitespace.
					if (name == StringResolver.Decode(-75668445))
					{
						currentText += StringResolver.Decode(-75751888);
					}
				}
				else if (op == StringResolver.Decode(-75525979))
				{
					DrawXObject(operands, resources);
				}
			}
		}
	}

	/// <summary>
	/// The first operand becomes baseOffset, which ComputeOffset adds to every glyph advance.
	/// </summary>
	private void SetBaseOffset(string[] values)
	{
		baseOffset = float.Parse(values[0], CultureInfo.InvariantCulture);
	}

	private void SetScale(string[] values)
	{
		// gapSize is capped at 1 but has no lower bound, so negative values tighten the advance.
		gapSize = float.Parse(values[0], CultureInfo.InvariantCulture);
		if (gapSize > 1f)
		{
			gapSize = 1f;
		}
	}

	/// <summary>
	/// Without a font under fontKey, the joined operands are returned as they are. Otherwise the
	/// font splits them into runs, JoinWords lays them out, and each character is remapped when the
	/// font has metrics and a non-empty CID map. Any exception yields null.
	/// </summary>
	private string ExtractText(string[] operands, string operatorName, PropertyBag resources, AffineTransform transform)
	{
		try
		{
			List<string> list = new List<string>();
			string text = string.Join(string.Empty, operands);
			string result = text;
			if (resources.Contains(fontKey))
			{
				frameInfo = resources[fontKey] as EmbeddedFont2;
				frameInfo.SetUseUnicodeEncoding(true);
				if (frameInfo != null)
				{
					// The font size must be set before GetTextRuns so that runs are decoded at the
					// current size.
					frameInfo.SetFontSize(fontSize);
				}
				list = frameInfo.GetTextRuns(text, true);
				frameInfo.SetUseUnicodeEncoding(false);
				result = JoinWords(list, transform);
				if (frameInfo.HasMetrics && frameInfo.GetCidToUnicodeMap() != null && frameInfo.GetCidToUnicodeMap().Count > 0)
				{
					string text2 = string.Empty;
					foreach (char character in result)
					{
						string text3 = character.ToString();
						text2 += frameInfo.ResolveCharacter(text3);
					}
					result = text2;
				}
			}
			return result;
		}
		catch
		{
			return null;
		}
	}

	/// <summary>
	/// Lays out one string character by character, inserting a space where the horizontal gap to
	/// the previous glyph is large enough and addSpaceBetween is set; the result is stored in
	/// lastText.
	/// </summary>
	private string LayoutText(string value, AffineTransform transform)
	{
		float height = 0f;
		string text = string.Empty;
		string text2 = value;
		for (int i = 0; i < text2.Length; i++)
		{
			char character = text2[i];
			string text3 = character.ToString();
			// When the previous output was a particular decoded single character and hasCustomSize
			// is set, the last character of currentText is removed once and the flag is cleared.
			if (lastText == StringResolver.Decode(-75665965) && lastText.Length == 1 && hasCustomSize)
			{
				currentText = currentText.Remove(currentText.Length - 1);
				hasCustomSize = false;
			}
			System.Drawing.Drawing2D.Matrix matrix = new System.Drawing.Drawing2D.Matrix(1f, 0f, 0f, 1f, 0f, 0f);
			lastChar = character;
			scaleY = GetCharWidth(character);
			bodyStyle = CreateBaseTransform();
			AffineTransform glyphTransform = AffineTransform.Identity();
			// The glyph box is scaled by 0.01 and shifted one unit along y, then combined with the
			// text transform and pushed, so GetProduct yields the glyph's page position.
			glyphTransform.ScaleAndTranslate(0.01, 0.01, 0.0, 0.0);
			glyphTransform.Translate(0.0, 1.0);
			graphics.Push(glyphTransform * bodyStyle);
			matrix = matrix.Clone();
			matrix.Multiply(ToMatrix(graphics.GetProduct()));
			height = 0f;
			// Height comes from the horizontal scale, or from the absolute M12 when the text is
			// rotated, and falls back to the font size.
			if (bodyStyle.M11() > 0.0)
			{
				height = (float)bodyStyle.M11();
			}
			else if (bodyStyle.M12() != 0.0 && bodyStyle.M21() != 0.0)
			{
				height = ((bodyStyle.M12() < 0.0) ? ((float)(0.0 - bodyStyle.M12())) : ((float)bodyStyle.M12()));
			}
			else
			{
				height = (float)frameInfo.GetFontSize();
			}
			// On pages turned 90 or 270 degrees, a matrix without off-diagonal terms marks bounds
			// invalid and keeps width by height; otherwise width and height are swapped.
			if (GetRotation() == RotationAngle.RotateAngle90 || GetRotation() == RotationAngle.RotateAngle270)
			{
				if (matrix.Elements[1] == 0f && matrix.Elements[2] == 0f)
				{
					isBoundsValid = false;
					contentBounds = new RectangleF((PointF)new PointD((float)(GetUnitConverter().ConvertUnit(matrix.OffsetX, MeasureUnit2.Point) / 1f), (float)((GetUnitConverter().ConvertUnit(matrix.OffsetY, MeasureUnit2.Point) - GetUnitConverter().ConvertUnit(height, MeasureUnit2.Point)) / 1f)), new System.Drawing.Size((int)(scaleY * (double)height), (int)height));
				}
				else
				{
					isBoundsValid = true;
					contentBounds = new RectangleF((PointF)new PointD((float)(GetUnitConverter().ConvertUnit(matrix.OffsetX, MeasureUnit2.Point) / 1f), (float)((GetUnitConverter().ConvertUnit(matrix.OffsetY, MeasureUnit2.Point) - GetUnitConverter().ConvertUnit(height, MeasureUnit2.Point)) / 1f)), new System.Drawing.Size((int)height, (int)(scaleY * (double)height)));
				}
			}
			else
			{
				contentBounds = new RectangleF((PointF)new PointD((float)(GetUnitConverter().ConvertUnit(matrix.OffsetX, MeasureUnit2.Point) / 1f), (float)((GetUnitConverter().ConvertUnit(matrix.OffsetY, MeasureUnit2.Point) - GetUnitConverter().ConvertUnit(height, MeasureUnit2.Point)) / 1f)), new System.Drawing.Size((int)(scaleY * (double)height), (int)height));
			}
			// The gap is measured in tenths of a unit and rounded to one decimal; for example, a
			// previous right edge of 100 and a left edge of 112 give 1.2, which inserts a space.
			double gap = Math.Round((double)((contentBounds.Left - bounds.Right) / 10f), 1);
			if ((double)bounds.Right != 0.0 && (double)contentBounds.Left != 0.0 && gap >= 1.0 && addSpaceBetween)
			{
				text += Convert.ToChar(32);
			}
			// Pop must follow every Push before the next character, or later products would
			// include this glyph's transform.
			graphics.Pop();
			text += text3;
			AdvanceTransform();
			bounds = contentBounds;
		}
		lastText = text;
		return text;
	}

	/// <summary>
	/// Numeric runs move the pen horizontally and may add a space; other runs lose their last
	/// character and are laid out glyph by glyph, like LayoutText but with a stricter gap test.
	/// </summary>
	private string JoinWords(List<string> runs, AffineTransform transform)
	{
		string text = string.Empty;
		foreach (string item in runs)
		{
			string text2 = item;
			// TryParse here uses the invariant culture, so kerning numbers parse the same in every
			// locale.
			if (double.TryParse(text2, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out double result))
			{
				AdjustPosition(result);
				// A move of one unit or less relative to the last glyph adds no space, and
				// isEnabled suppresses the space altogether.
				if ((int)(currentMatrix.M31() - bodyStyle.M31()) <= 1)
				{
					continue;
				}
				if (isEnabled)
				{
					continue;
				}
				text += Convert.ToChar(32);
			}
			else
			{
				// An empty run makes Remove throw, and ExtractText's catch turns that into a null
				// result.
				string text3 = text2.Remove(text2.Length - 1, 1);
				int index = 0;
				while (index < text3.Length)
				{
					char character = text3[index];
					System.Drawing.Drawing2D.Matrix matrix = new System.Drawing.Drawing2D.Matrix(1f, 0f, 0f, 1f, 0f, 0f);
					lastChar = character;
					scaleY = GetCharWidth(character);
					bodyStyle = CreateBaseTransform();
					AffineTransform glyphTransform = AffineTransform.Identity();
					glyphTransform.ScaleAndTranslate(0.01, 0.01, 0.0, 0.0);
					glyphTransform.Translate(0.0, 1.0);
					graphics.Push(glyphTransform * bodyStyle);
					matrix = matrix.Clone();
					matrix.Multiply(ToMatrix(graphics.GetProduct()));
					float height = 0f;
					if (bodyStyle.M11() > 0.0)
					{
						height = (float)bodyStyle.M11();
					}
					else if (bodyStyle.M12() != 0.0 && bodyStyle.M21() != 0.0)
					{
						height = ((bodyStyle.M12() < 0.0) ? ((float)(0.0 - bodyStyle.M12())) : ((float)bodyStyle.M12()));
					}
					else
					{
						height = (float)frameInfo.GetFontSize();
					}
					if (GetRotation() == RotationAngle.RotateAngle90 || GetRotation() == RotationAngle.RotateAngle270)
					{
						if (matrix.Elements[1] == 0f && matrix.Elements[2] == 0f)
						{
							isBoundsValid = false;
							contentBounds = new RectangleF((PointF)new PointD((float)(GetUnitConverter().ConvertUnit(matrix.OffsetX, MeasureUnit2.Point) / 1f), (float)((GetUnitConverter().ConvertUnit(matrix.OffsetY, MeasureUnit2.Point) - GetUnitConverter().ConvertUnit(height, MeasureUnit2.Point)) / 1f)), new System.Drawing.Size((int)(scaleY * (double)height), (int)height));
						}
						else
						{
							isBoundsValid = true;
							contentBounds = new RectangleF((PointF)new PointD((float)(GetUnitConverter().ConvertUnit(matrix.OffsetX, MeasureUnit2.Point) / 1f), (float)((GetUnitConverter().ConvertUnit(matrix.OffsetY, MeasureUnit2.Point) - GetUnitConverter().ConvertUnit(height, MeasureUnit2.Point)) / 1f)), new System.Drawing.Size((int)height, (int)(scaleY * (double)height)));
						}
					}
					else
					{
						contentBounds = new RectangleF((PointF)new PointD((float)(GetUnitConverter().ConvertUnit(matrix.OffsetX, MeasureUnit2.Point) / 1f), (float)((GetUnitConverter().ConvertUnit(matrix.OffsetY, MeasureUnit2.Point) - GetUnitConverter().ConvertUnit(height, MeasureUnit2.Point)) / 1f)), new System.Drawing.Size((int)(scaleY * (double)height), (int)height));
					}
					// The gap is rounded to a whole number with banker's rounding and must exceed
					// 1: a distance of 15 gives 1.5, which rounds to 2 and adds a space, while 14
					// gives 1.4, which rounds to 1 and adds none.
					double gap = Math.Round((double)((contentBounds.Left - bounds.Right) / 10f));
					if ((double)bounds.Right != 0.0 && (double)contentBounds.Left != 0.0 && gap > 1.0)
					{
						text += Convert.ToChar(32);
					}
					graphics.Pop();
					text += character;
					AdvanceTransform();
					bounds = contentBounds;
					// bodyStyle follows the advanced pen, so the next numeric run's test compares
					// against the position after this glyph.
					bodyStyle = currentMatrix;
					index++;
				}
			}
		}
		// When the decoded marker appears, every U+0092 character becomes U+FFFD.
		if (text.Contains(StringResolver.Decode(-75518314)))
		{
			text = text.Replace('\u0092', '\uFFFD');
		}
		return text;
	}

	private System.Drawing.Drawing2D.Matrix ToMatrix(AffineTransform transform)
	{
		// The six affine elements map one to one onto the GDI+ matrix in the same order.
		return new System.Drawing.Drawing2D.Matrix((float)transform.M11(), (float)transform.M12(), (float)transform.M21(), (float)transform.M22(), (float)transform.M31(), (float)transform.M32());
	}

	private void AdvanceTransform()
	{
		currentMatrix = ComputeOffset(currentMatrix);
	}

	/// <summary>
	/// The advance is (glyph width × fontSize + baseOffset + gapSize) × defaultCapacity / 100,
	/// premultiplied so it moves along the text direction. For example, width 0.5, size 12, both
	/// offsets 0 and defaultCapacity 100 give 6.
	/// </summary>
	private AffineTransform ComputeOffset(AffineTransform transform)
	{
		double offset = (scaleY * fontSize + baseOffset + gapSize) * (defaultCapacity / 100);
		return new AffineTransform(1.0, 0.0, 0.0, 1.0, offset, 0.0) * transform;
	}

	/// <summary>
	/// A width comes from the glyph map, scaled by fontScale, only when the map exists, the font
	/// config has the decoded name and the code is present; otherwise the width is 1. The result is
	/// also kept in charWidth.
	/// </summary>
	private double GetCharWidth(char character)
	{
		int code = character;
		if (frameInfo.GetGlyphIndexMap() != null && frameInfo.Config.GetName() == StringResolver.Decode(-75528598) && frameInfo.GetGlyphIndexMap().ContainsKey(code))
		{
			double width = frameInfo.GetGlyphIndexMap()[code] * (double)fontScale;
			charWidth = width;
		}
		else
		{
			charWidth = 1.0;
		}
		return charWidth;
	}

	private void AdjustPosition(double adjustment)
	{
		// The adjustment is in thousandths of the font size and moves against its sign; for
		// example, 250 at size 12 with defaultWidth 100 gives −3.
		double offset = -(adjustment * 0.001 * (double)fontSize * (double)defaultWidth / 100.0);
		PointD origin = currentMatrix.TransformPoint(new PointD(0.0, 0.0));
		PointD moved = currentMatrix.TransformPoint(new PointD(offset, 0.0));
		// If moving along x changes the x coordinate, only M31 is updated; otherwise the text runs
		// vertically and M32 takes the new y.
		if (origin.GetX() != moved.GetX())
		{
			currentMatrix.SetM31(moved.GetX());
		}
		else
		{
			currentMatrix.SetM32(moved.GetY());
		}
	}

	/// <summary>
	/// Starts from the default transform, scales x by fontSize × defaultWidth / 100, flips y by
	/// −fontSize and shifts it by fontSize + Padding, then applies the pen and the parent
	/// transform.
	/// </summary>
	private AffineTransform CreateBaseTransform()
	{
		AffineTransform left = default(AffineTransform);
		left.SetM11((float)fontSize * (defaultWidth / 100f));
		left.SetM22(0.0 - (double)fontSize);
		left.SetM32((double)(fontSize + Padding));
		return left * currentMatrix * ParentTransform;
	}
}
