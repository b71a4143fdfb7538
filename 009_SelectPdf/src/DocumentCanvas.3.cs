/*
 * Walks a parsed content stream one operation at a time, tracks text and graphics transforms, and
 * builds extracted text in currentText, adding separator strings when the position jumps.
 * ProcessOperators is the dispatcher. Its matrix branches update currentMatrix, bodyStyle and
 * footerStyle, mostly through TranslateText. Its text branches call ExtractText, which decodes
 * through the font picked by SetFont. Its drawing branch calls DrawXObject, which feeds a nested
 * form's operations back into ProcessOperators or into ApplyRules, and formsInProgress blocks
 * cycles. LoadResources searches the page node, its resource parents and its children for a
 * sub-object dictionary and copies it into the parallel lists entryKeys and EntryValues.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;

public abstract partial class DocumentCanvas : ISource
{
	/// <summary>
	/// Content dictionaries of the forms DrawXObject is expanding right now. A form already in the
	/// set is skipped, so a form reached again through its own content does not recurse forever.
	/// The finally block removes each entry, so the same form can still be drawn again later in
	/// sequence.
	/// </summary>
	private readonly HashSet<PropertyBag3> formsInProgress = new HashSet<PropertyBag3>();
	/// <summary>
	/// A null arrContent does nothing. ecEX holds the M32 of the previous text-showing operator (0
	/// until text is shown). lastY holds the sixth operand of the previous matrix operator that
	/// reads it. ySpacing carries a pending gap to the next text branch. All three live only for
	/// this call, so a nested call from DrawXObject starts from zero.
	/// </summary>
	private void ProcessOperators(ChildList2 arrContent, PropertyBag doc)
	{
		// Read each operation of the content stream and process it by its operator
		string[] Data = null;
		string optr = null;
		char[] d = null;
		string opState;
		float newPos, ecEX, ySpacing;
		string str;
		int fc;
		float lastY = 0f;
		newPos = 0f;
		ecEX = 0f;
		ySpacing = 0f;
		str = string.Empty;
		if (arrContent != null)
		{
			foreach (NamedValue s in arrContent)
			{
				optr = s.GetName();
				Data = s.GetValues();
				d = delimiters;
				// Strips every delimiter character from the name before trimming, so comparisons
				// see the bare operator. optr keeps the stripped form and is later passed to
				// ExtractText.
				for (fc = 0; fc < d.Length; fc++)
				{
					if (optr.Contains(d[fc].ToString()))
						optr = optr.Replace(d[fc].ToString(), string.Empty);
				}
				opState = optr.Trim();

				if (opState == "q")
				{
					inTextBlock = false;
				}
				else if (opState == StringResolver.Decode(-75525659))
				{
					SetBaseOffset(Data);
				}
				else if (opState == StringResolver.Decode(-75525724))
				{
					SetScale(Data);
				}
				else if (opState == StringResolver.Decode(-75525735))
				{
					isJustified = true;
					// The six operands are parsed with the invariant culture. An operand that does
					// not parse throws FormatException out of this method.
					float Xpos = float.Parse(Data[0], CultureInfo.InvariantCulture);
					float Ypos = float.Parse(Data[1], CultureInfo.InvariantCulture);
					float A = float.Parse(Data[2], CultureInfo.InvariantCulture);
					float B = float.Parse(Data[3], CultureInfo.InvariantCulture);
					float C = float.Parse(Data[4], CultureInfo.InvariantCulture);
					float D = float.Parse(Data[5], CultureInfo.InvariantCulture);
					currentMatrix = new AffineTransform(Xpos, Ypos, A, B, C, D);
					bodyStyle = currentMatrix;
					// This branch keeps only one saved state at a time. A pending one is restored
					// first, so the stack does not grow and transforms do not compound across
					// repeated operators.
					if (hasSavedState)
						GetGraphics().Restore(graphicsStateStack.Pop());
					GraphicsState state = GetGraphics().Save();
					graphicsStateStack.Push(state);
					// The first, fourth and fifth operands pass through unchanged, and the second,
					// third and sixth are negated. When the first three operands are all zero, the
					// first element becomes 0.0001 so the matrix is not singular. For example,
					// operands 0 0 0 1 10 20 give a determinant of 0.0001 × 1 instead of 0.
					if (Xpos != 0f || Ypos != 0f || A != 0f)
					{
						GetGraphics().MultiplyTransform(new Matrix(Xpos, -Ypos, -A, B, C, -D));
					}
					else
					{
						GetGraphics().MultiplyTransform(new Matrix(0.0001f, -Ypos, -A, B, C, -D));
					}
					SetOrigin((PointF)new PointD(0d, 0d));
					hasSavedState = true;
					if (bodyStyle.M32() == currentMatrix.M32() && bodyStyle.M31() != currentMatrix.M31())
					{
						currentMatrix = bodyStyle;
					}

					// The bounds reset and isEnabled is cleared when M32 differs from footerStyle
					// (the matrix of the last text shown). They also reset when M32 matches but
					// M31 differs while isEnabled is set and isBusy is not.
					if (!(currentMatrix.M32() == footerStyle.M32() && (currentMatrix.M31() == footerStyle.M31() || !isEnabled || isBusy)))
					{
						bounds = new RectangleF();
						isEnabled = false;
					}
				}
				else if (opState == StringResolver.Decode(-75668017))
				{
					inTextBlock = false;
					// Vertical moves are bucketed by tens through integer division. For example,
					// lastY 700 and newY 688 give -12 / 10 = -1, so a separator is added. newY 705
					// gives 5 / 10 = 0, so nothing is added. This only happens while isJustified
					// is set, and the flag is cleared afterwards, so one matrix operator adds at
					// most one separator here.
					float newY = float.Parse(Data[5], CultureInfo.InvariantCulture);
					int currentY = (int)newY;
					int previousY = (int)lastY;
					int lineDiff = (currentY - previousY) / 10;
					if (currentY != previousY && isJustified)
					{
						if (lineDiff < 0 || lineDiff >= 1)
						{
							currentText += StringResolver.Decode(-75751888);
							isJustified = false;
						}
					}
					lastY = newY;
				}
				else if (opState == StringResolver.Decode(-75525749))
				{
					SetFont(Data);
				}
				else if (opState == StringResolver.Decode(-75525760))
				{
					// SetLineOffset stores the negated operand in cursorX. The next branch and the
					// "'" branch then translate vertically by cursorX.
					SetLineOffset(float.Parse(Data[0], CultureInfo.InvariantCulture));
				}
				else if (opState == StringResolver.Decode(-75525800))
				{
					TranslateText(0f, cursorX);
				}
				else if (opState == StringResolver.Decode(-75525901))
				{
					bodyStyle = AffineTransform.Identity();
					currentMatrix = bodyStyle;
				}
				else if (opState == StringResolver.Decode(-75526050))
				{
					inTextBlock = true;
					// Dividing by 10 does not change the zero test, so the space is added only
					// when the text starts exactly at bounds.Right. It also needs a prior "'"
					// operator to have set addSpaceBetween and hasCustomSize.
					float gap = (float)(currentMatrix.M31() - bounds.Right) / 10f;
					if (addSpaceBetween && gap == 0f && hasCustomSize)
					{
						currentText += StringResolver.Decode(-75665965);
						bounds = new RectangleF();
						addSpaceBetween = false;
					}
					SetOrigin(PointF.Empty);
					// Restores the state saved by the six-operand matrix branch, so its transform
					// stops applying to later drawing.
					if (hasSavedState)
					{
						GetGraphics().Restore(graphicsStateStack.Pop());
						hasSavedState = false;
					}
				}
				else if (opState == StringResolver.Decode(-75525930))
				{
					isEnabled = true;
					inTextBlock = true;
				}
				else if (opState == StringResolver.Decode(-75759538))
				{
					// Passing the negated second operand makes cursorX equal to that operand. The
					// matrix is then translated by both operands.
					SetLineOffset(-float.Parse(Data[1], CultureInfo.InvariantCulture));
					TranslateText(float.Parse(Data[0], CultureInfo.InvariantCulture), float.Parse(Data[1], CultureInfo.InvariantCulture));
					if (!(currentMatrix.M32() == footerStyle.M32() && (!isEnabled || currentMatrix.M31() == footerStyle.M31() || isBusy)))
					{
						bounds = new RectangleF();
						isEnabled = false;
					}
				}
				else if (opState == StringResolver.Decode(-75525646))
				{
					TranslateText(float.Parse(Data[0], CultureInfo.InvariantCulture), float.Parse(Data[1], CultureInfo.InvariantCulture));
					// This reset rule differs from the one above. The bounds reset whenever M32
					// differs, or whenever isEnabled is set and M31 differs, whatever isBusy is.
					if (currentMatrix.M32() != footerStyle.M32() || isEnabled && currentMatrix.M31() != footerStyle.M31())
					{
						bounds = new RectangleF();
						isEnabled = false;
					}

					// A move to a larger M31 than where the last text was shown, while isBusy is
					// set, is stored once in ySpacing. The next text branch that flushes a pending
					// indent turns it into line separators.
					if (currentMatrix.M31() - footerStyle.M31() > 0d && !hasPendingIndent && isBusy)
					{
						ySpacing = (float)(currentMatrix.M31() - footerStyle.M31());
						hasPendingIndent = true;
					}
				}
				else if (opState == StringResolver.Decode(-75525699))
				{
					SetTextLeading(Data);
				}
				else if (opState == "'")
				{
					// newPos is the M32 of the previous matrix. Its distance from ecEX is measured
					// in units of 10, or of fontSize when the font is under 10, and then rounded.
					// For example, ecEX 700 and newPos 688 at size 12 give -1.2, which rounds to 1
					// after taking the absolute value, so a separator is added. At size 8 they
					// give -1.5, which Math.Round takes to -2 (absolute value 2). No separator is
					// added before the first text, while ecEX is still 0.
					newPos = (float)bodyStyle.M32();
					hasCustomSize = false;
					float ecScXD;
					if (fontSize >= 10f)
					{
						ecScXD = (float)Math.Round((double)((newPos - ecEX) / 10f));
					}
					else
					{
						ecScXD = (float)Math.Round((double)((newPos - ecEX) / fontSize));
					}

					if (ecScXD < 0f)
						ecScXD = -ecScXD;
					addSpaceBetween = true;
					if (ecEX != 0f && ecScXD >= 1f)
					{
						currentText += StringResolver.Decode(-75751888);
					}

					ecEX = newPos;
					// hasCustomSize is set when this text starts left of the previous text's M31,
					// after both are rounded to whole numbers. The begin branch uses it together
					// with addSpaceBetween.
					long currentX = Convert.ToInt64(currentMatrix.M31());
					if (Convert.ToInt64(footerStyle.M31()) - currentX > 0L)
					{
						hasCustomSize = true;
					}

					TranslateText(0f, cursorX);
					str = ExtractText(Data, optr, doc);
					// footerStyle and bodyStyle both take the current matrix, so later operators
					// compare their positions against where this text was placed.
					footerStyle = currentMatrix;
					currentText += str;
					bodyStyle = currentMatrix;
				}
				else if (opState == StringResolver.Decode(-75525317))
				{
					// This branch uses the same distance test as "'" and also flushes a pending
					// gap. For example, ySpacing 30 at size 12 gives (int)2.5 = 2 separators. If
					// the gap is not larger than fontSize, nothing is added, but hasPendingIndent
					// is still cleared.
					int numSpaceToBeAdded = 0;
					newPos = (float)bodyStyle.M32();
					float tmpHorDiffU;
					if (fontSize >= 10f)
					{
						tmpHorDiffU = (float)Math.Round((double)((newPos - ecEX) / 10f));
					}
					else
					{
						tmpHorDiffU = (float)Math.Round((double)((newPos - ecEX) / fontSize));
					}

					if (tmpHorDiffU < 0f)
						tmpHorDiffU = -tmpHorDiffU;
					// add lines before this line from ypos
					if (hasPendingIndent)
					{
						if (ySpacing > fontSize)
						{
							numSpaceToBeAdded = (int)(ySpacing / fontSize);
							ySpacing = 0f;
						}

						while (numSpaceToBeAdded > 0)
						{
							currentText += StringResolver.Decode(-75665965);
							numSpaceToBeAdded -= 1;
						}

						hasPendingIndent = false;
					}

					isBusy = true;
					if (ecEX != 0f && tmpHorDiffU >= 1f)
					{
						currentText += StringResolver.Decode(-75751888);
					}

					str = ExtractText(Data, optr, doc, currentMatrix);
					footerStyle = currentMatrix;
					ecEX = newPos;
					currentText += str;
					bodyStyle = currentMatrix;
					// Unlike the next, almost identical branch, this one also clears inTextBlock
					// and sets isEnabled.
					inTextBlock = false;
					isEnabled = true;
				}
				else if (opState == StringResolver.Decode(-75525342))
				{
					// ExtractText clears bounds during a render pass when it receives this
					// branch's operator name.
					int tmpLineNum = 0;
					newPos = (float)bodyStyle.M32();
					float tmpHorDiffU;
					if (fontSize >= 10f)
					{
						tmpHorDiffU = (float)Math.Round((double)((newPos - ecEX) / 10f));
					}
					else
					{
						tmpHorDiffU = (float)Math.Round((double)((newPos - ecEX) / fontSize));
					}
					if (tmpHorDiffU < 0f)
						tmpHorDiffU = -tmpHorDiffU;

					if (hasPendingIndent)
					{
						if (ySpacing > fontSize)
						{
							tmpLineNum = (int)(ySpacing / fontSize);
							ySpacing = 0f;
						}
						while (tmpLineNum > 0)
						{
							currentText += StringResolver.Decode(-75665965);
							tmpLineNum -= 1;
						}
						hasPendingIndent = false;
					}

					isBusy = true;
					if (ecEX != 0f && tmpHorDiffU >= 1f)
					{
						currentText += StringResolver.Decode(-75751888);
					}

					str = ExtractText(Data, optr, doc);
					footerStyle = currentMatrix;
					ecEX = newPos;
					currentText += str;
					bodyStyle = currentMatrix;
				}
				else if (opState == StringResolver.Decode(-75525979))
				{
					// isRenderPass stays true only for this call. It sends the nested form's
					// operations back through ProcessOperators instead of ApplyRules, and it makes
					// ExtractText lay the text out.
					isRenderPass = true;
					DrawXObject(Data, doc);
					isRenderPass = false;
				}
			}
		}
	}

	private void TranslateText(float tx, float ty)
	{
		// Builds a pure translation with an identity linear part. It is combined with
		// currentMatrix, and the result is stored in both bodyStyle and currentMatrix, so they
		// match afterwards.
		AffineTransform translation = default(AffineTransform);
		translation.SetM11(1d);
		translation.SetM12(0d);
		translation.SetM31((double)tx);
		translation.SetM21(0d);
		translation.SetM22(1d);
		translation.SetM32((double)ty);
		bodyStyle = translation * currentMatrix;
		currentMatrix = bodyStyle;
	}

	private void SetLineOffset(float value)
	{
		// Callers pass the negated operand, so cursorX ends up holding the operand itself.
		cursorX = -value;
	}

	private void SetTextLeading(string[] sArr)
	{
		// Only the first operand is read, and it is stored in defaultWidth.
		defaultWidth = float.Parse(sArr[0], CultureInfo.InvariantCulture);
	}

	private void DrawXObject(string[] sArr, PropertyBag resources)
	{
		PropertyBag pageResources;
		// Looks up the name with its marker removed. Unknown names and FaxImageDecoder entries
		// draw nothing. Only GraphicsRenderer entries are expanded.
		string name = StripMarker(sArr[0]);
		if (resources.Contains(name))
		{
			if (resources[name] is FaxImageDecoder)
			{
				return;
			}
			if (resources[name] is GraphicsRenderer)
			{
				PropertyBag3 content, resourceDict;
				content = (resources[name] as GraphicsRenderer).Content();
				// HashSet.Add returns false for content already being expanded, so re-entry
				// returns at once. Forms with null content are not tracked.
				if (content != null && !formsInProgress.Add(content))
				{
					return;
				}
				try
				{
					ChildList2 operations = (resources[name] as GraphicsRenderer).CreatePageNode(resources, graphicsStateStack);
					pageResources = new PropertyBag();
					Dictionary<string, FontMetricsReader> fonts = new Dictionary<string, FontMetricsReader>();
					// If the form's content dictionary has its own resources, that dictionary may
					// be stored directly or through a reference. Fonts and wrapped entries are
					// merged from it. Otherwise only the caller's EmbeddedFont2 entries are
					// carried over.
					if (content != null && content.ContainsKey2(StringResolver.Decode(-75517609)))
					{
						if (content.GetValue(StringResolver.Decode(-75517609)) is ValueReference)
						{
							resourceDict = (content.GetValue(StringResolver.Decode(-75517609)) as ValueReference).GetValue() as PropertyBag3;
						}
						else
						{
							resourceDict = content.GetValue(StringResolver.Decode(-75517609)) as PropertyBag3;
						}
						pageResources = resourceMerger.MergeEntries(pageResources, resourceMerger.CollectFontResources(resourceDict, this, ref fonts));
						pageResources = resourceMerger.MergeEntries(pageResources, resourceMerger.CollectWrappedEntries(resourceDict));
					}
					else
					{
						pageResources = CopyFontResources(resources);
					}
					if (!isRenderPass)
					{
						ApplyRules(operations, pageResources);
					}
					else
					{
						ProcessOperators(operations, pageResources);
						// A separator is appended after each nested form's text, so it stays apart
						// from the text that follows.
						currentText += StringResolver.Decode(-75751888);
					}
					operations.GetChildren().Clear();
					fonts.Clear();
				}
				finally
				{
					if (content != null)
					{
						formsInProgress.Remove(content);
					}
				}
			}
		}
	}

	private PropertyBag CopyFontResources(PropertyBag source)
	{
		// Builds a resource bag that holds only the source's EmbeddedFont2 entries, kept in both
		// the untyped entries and TypedEntries under the same key.
		PropertyBag fonts = new PropertyBag();
		foreach (KeyValuePair<string, object> entry in source.GetEntries())
		{
			if (!(entry.Value is EmbeddedFont2))
				continue;
			fonts.GetEntries().Add(entry.Key, entry.Value);
			fonts.TypedEntries.Add(entry.Key, entry.Value as EmbeddedFont2);
		}
		return fonts;
	}

	private string ExtractText(string[] str, string optr, PropertyBag doc)
	{
		EmbeddedFont2 fontObj = null;
		string strDataValue = null;
		string returnValue;
		try
		{
			// The operand strings are joined with no separator. If fontKey is missing from doc,
			// the joined raw operands are returned undecoded.
			strDataValue = string.Join(string.Empty, str);
			if (doc.Contains(fontKey))
			{
				fontObj = doc[fontKey] as EmbeddedFont2;
				fontObj.SetUseUnicodeEncoding(true);
				if (fontObj != null)
				{
					fontObj.SetFontSize(fontSize);
				}

				// Unicode encoding is switched on only for this decode, and the decoded string is
				// recorded in ExtractedKeys.
				strDataValue = fontObj.DecodeText(strDataValue, true);
				ExtractedKeys.Add(strDataValue);
				fontObj.SetUseUnicodeEncoding(false);
				if (fontObj.HasMetrics)
				{
					// When the font has metrics and a non-empty CID map, each decoded character is
					// replaced one by one through ResolveCharacter.
					if (fontObj.GetCidToUnicodeMap() != null && fontObj.GetCidToUnicodeMap().Count > 0)
					{
						string tmp = string.Empty;
						for (int i = 0; i < strDataValue.Length; i++)
						{
							string a = strDataValue[i].ToString();
							tmp += fontObj.ResolveCharacter(a);
						}
						strDataValue = tmp;
					}
				}
				if (isRenderPass)
				{
					frameInfo = fontObj;
					if (optr == StringResolver.Decode(-75525342))
					{
						bounds = new RectangleF();
					}

					strDataValue = LayoutText(strDataValue, currentMatrix);
				}
			}

			returnValue = strDataValue;
		}
		catch
		{
			// Any failure returns null. Appending null to a string in C# adds nothing, so a failed
			// operation only loses its own text.
			returnValue = null;
		}

		return returnValue;
	}

	private void SetFont(string[] sArr)
	{
		// The first operand containing the marker gives fontKey, with the marker stripped. The
		// operand after it is parsed as the font size.
		int i = 0;
		for (; i < sArr.Length; i++)
		{
			if (sArr[i].Contains(StringResolver.Decode(-75671065)))
			{
				fontKey = sArr[i].Replace(StringResolver.Decode(-75671065), string.Empty);
				break;
			}
		}

		fontSize = float.Parse(sArr[i + 1], CultureInfo.InvariantCulture);
	}

	// Character removal.. functions like backspace
	private string UnescapeText(string originalString)
	{
		// Each search starts one past the last hit. After a removal, the kept character moves into
		// removeIndex, so a doubled escape collapses to one and the kept copy is not rescanned. An
		// escape followed by any other character stays. A trailing escape is removed and ends the
		// loop. When no escape is found, IndexOf returns -1 and the loop ends.
		int removeIndex = -1;
		do
		{
			removeIndex = originalString.IndexOf(StringResolver.Decode(-75673235), removeIndex + 1);
			if (originalString.Length > removeIndex + 1)
			{
				string nextChar = originalString[removeIndex + 1].ToString();
				if (removeIndex >= 0 && (nextChar == StringResolver.Decode(-75673235) || nextChar == StringResolver.Decode(-75670664) || nextChar == StringResolver.Decode(-75670783)))
				{
					originalString = originalString.Remove(removeIndex, 1);
				}
			}
			else
			{
				if (removeIndex >= 0)
				{
					originalString = originalString.Remove(removeIndex, 1);
				}
				removeIndex = -1;
			}
		}
		while (!(removeIndex < 0));
		return originalString;
	}

	internal Dictionary<PdfName, PdfObject2> GetResourceMap(PropertyBag3 getCS)
	{
		// Returns the entries only when the sub-dictionary is stored directly. A missing key or a
		// referenced value gives null.
		if (getCS != null && getCS.ContainsKey2(StringResolver.Decode(-75596960)) && getCS.GetValue(StringResolver.Decode(-75596960)) is PropertyBag3)
		{
			PropertyBag3 getDict = getCS.GetValue(StringResolver.Decode(-75596960)) as PropertyBag3;
			return getDict.GetEntries();
		}
		return null;
	}

	private PropertyBag3 CollectChildResources(PropertyBag3 getCS)
	{
		PropertyBag3 getRes, mergeResource, dxx;
		PropertyBag3 nRes = new PropertyBag3();
		getRes = null;
		// FindEntryValue returns the last matching entry, already unwrapped. Only entries held by
		// reference are followed below.
		PdfObject2 rr = FindEntryValue(getCS);
		if (rr != null)
		{
			if (rr is PropertyBag3)
			{
				foreach (KeyValuePair<PdfName, PdfObject2> cc in ((PropertyBag3)rr).GetEntries())
				{
					if (!(cc.Value is ValueReference))
						continue;
					PdfStream2 resdictsObj = ((ValueReference)cc.Value).GetValue() as PdfStream2;
					mergeResource = resdictsObj;
					if (mergeResource.ContainsKey2(StringResolver.Decode(-75517609)))
					{
						getRes = mergeResource.GetValue(StringResolver.Decode(-75517609)) as PropertyBag3;
						if (getRes == null)
						{
							getRes = (mergeResource.GetValue(StringResolver.Decode(-75517609)) as ValueReference).GetValue() as PropertyBag3;
						}

						dxx = null;
						if (getRes.ContainsKey2(StringResolver.Decode(-75596960)))
						{
							dxx = getRes.GetValue(StringResolver.Decode(-75596960)) as PropertyBag3;
						}

						// A child without its own sub-dictionary but with the nested-children key
						// is searched recursively, and its results are added.
						if (getRes.ContainsKey2(StringResolver.Decode(-75517593)) && dxx == null)
						{
							PropertyBag3 sqa = CollectChildResources(getRes);
							if (sqa != null)
							{
								foreach (KeyValuePair<PdfName, PdfObject2> sq in sqa.GetEntries())
								{
									nRes.GetEntries().Add(sq.Key, sq.Value);
								}
							}
						}
						if (getRes.ContainsKey2(StringResolver.Decode(-75596960)))
						{
							dxx = getRes.GetEntries()[new PdfName(StringResolver.Decode(-75596960))] as PropertyBag3;
							if (dxx != null)
							{
								foreach (KeyValuePair<PdfName, PdfObject2> sr in dxx.GetEntries())
								{
									// For a key already present, the first one found wins.
									if (!nRes.ContainsKey3(sr.Key))
									{
										nRes.GetEntries().Add(sr.Key, sr.Value);
									}
								}
							}

							// Streams whose entry under this key names a value other than the one
							// compared are queued in PendingLinks. The list is created on first
							// use.
							if (mergeResource.ContainsKey2(StringResolver.Decode(-75527467)) && (mergeResource.GetEntries()[new PdfName(StringResolver.Decode(-75527467))] as PdfName).GetName() != StringResolver.Decode(-75517583))
							{
								if (PendingLinks == null)
									PendingLinks = new List<PdfStream2>();
								PendingLinks.Add(resdictsObj);
							}
						}
					}
				}
			}
		}
		return nRes;
	}

	internal void LoadResources()
	{
		// Resources are searched in this order: the page's own sub-dictionary (merged with child
		// resources), then parent resources, then a referenced sub-dictionary, then children, and
		// last a child-resource search. Each source that yields entries replaces entryKeys and
		// EntryValues.
		PropertyBag3 ResPAge = null;
		GetDocumentNode();
		if (GetDocumentNode().ContainsKey2(StringResolver.Decode(-75517609)))
		{
			ResPAge = GetDocumentNode().GetValue(StringResolver.Decode(-75517609)) as PropertyBag3;
			if (ResPAge != null)
			{
				PropertyBag3 xObjects = null;
				bool merged = false;
				if (ResPAge.ContainsKey2(StringResolver.Decode(-75596960)))
				{
					xObjects = ResPAge.GetValue(StringResolver.Decode(-75596960)) as PropertyBag3;
					PropertyBag3 childResources = CollectChildResources((PropertyBag3)GetResourceDictionary());
					if (childResources != null && xObjects != null)
					{
						// Child entries are added only when their key is missing, so the page's
						// own entries take precedence.
						foreach (KeyValuePair<PdfName, PdfObject2> aa in childResources.GetEntries())
						{
							if (!xObjects.ContainsKey3(aa.Key))
							{
								xObjects.GetEntries().Add(aa.Key, aa.Value);
							}
						}
					}
					merged = true;
				}
				else
				{
					PropertyBag3 parentResources = null;
					ImageResourceCache cache = GetResourceDictionary();
					PdfObject2 leaf = FindLeafValue(cache);
					// Climbs through parent resources until one has the sub-dictionary, or until
					// no further parent bag is found. Within one level, the last referenced child
					// that has resources wins.
					while (true)
					{
						parentResources = null;
						if (leaf != null && leaf is PropertyBag3)
						{
							foreach (KeyValuePair<PdfName, PdfObject2> ab in ((PropertyBag3)leaf).GetEntries())
							{
								if (ab.Value is ValueReference)
								{
									PropertyBag3 child = ((ValueReference)ab.Value).GetValue() as PdfStream2;
									if (child.ContainsKey2(StringResolver.Decode(-75517609)))
									{
										parentResources = child.GetValue(StringResolver.Decode(-75517609)) as PropertyBag3;
									}
								}
							}
						}
						if (parentResources == null)
						{
							break;
						}
						if (parentResources.ContainsKey2(StringResolver.Decode(-75596960)))
						{
							xObjects = parentResources.GetValue(StringResolver.Decode(-75596960)) as PropertyBag3;
							break;
						}
						if (leaf == null || !parentResources.ContainsKey2(StringResolver.Decode(-75517593)))
						{
							break;
						}
						PropertyBag3 next = DocumentWriter2.UnwrapIndirect(parentResources.GetValue(StringResolver.Decode(-75517593))) as PropertyBag3;
						if (next == null)
						{
							break;
						}
						cache = new ImageResourceCache(next);
						leaf = FindLeafValue(cache);
					}
				}

				if (xObjects != null)
				{
					entryKeys = new List<PdfName>();
					EntryValues = new List<PdfObject2>();
					foreach (KeyValuePair<PdfName, PdfObject2> ac in xObjects.GetEntries())
					{
						entryKeys.Add(ac.Key);
						EntryValues.Add(ac.Value);
					}
				}
				else if (ResPAge.GetValue(StringResolver.Decode(-75596960)) is ValueReference)
				{
					xObjects = (ResPAge.GetValue(StringResolver.Decode(-75596960)) as ValueReference).GetValue() as PropertyBag3;
					if (xObjects != null)
					{
						entryKeys = new List<PdfName>();
						EntryValues = new List<PdfObject2>();
						foreach (KeyValuePair<PdfName, PdfObject2> ad in xObjects.GetEntries())
						{
							entryKeys.Add(ad.Key);
							EntryValues.Add(ad.Value);
						}
					}
				}
				if (xObjects == null && ResPAge.ContainsKey2(StringResolver.Decode(-75517593)))
				{
					PropertyBag3 kids = ResPAge.GetValue(StringResolver.Decode(-75517593)) as PropertyBag3;
					if (kids != null)
					{
						// Each kid with a sub-dictionary replaces the lists, so the last such kid
						// is the one kept.
						foreach (KeyValuePair<PdfName, PdfObject2> ae in kids.GetEntries())
						{
							if (ae.Value is ValueReference)
							{
								PropertyBag3 kid = (ae.Value as ValueReference).GetValue() as PropertyBag3;
								if (kid.ContainsKey2(StringResolver.Decode(-75517609)))
								{
									kid = DocumentWriter2.UnwrapIndirect(kid.GetValue(StringResolver.Decode(-75517609))) as PropertyBag3;
									if (kid.ContainsKey2(StringResolver.Decode(-75596960)))
									{
										entryKeys = new List<PdfName>();
										EntryValues = new List<PdfObject2>();
										PropertyBag3 kidXObjects = kid.GetValue(StringResolver.Decode(-75596960)) as PropertyBag3;
										if (kidXObjects == null)
										{
											ValueReference reference = kid.GetValue(StringResolver.Decode(-75596960)) as ValueReference;
											if (reference != null)
											{
												kidXObjects = reference.GetValue() as PropertyBag3;
											}
										}
										foreach (KeyValuePair<PdfName, PdfObject2> af in kidXObjects.GetEntries())
										{
											entryKeys.Add(af.Key);
											EntryValues.Add(af.Value);
										}
									}
								}
							}
						}
					}
				}
				// The child search is the last fallback and runs only when the page had no direct
				// sub-dictionary and nothing else was found.
				if (!merged && xObjects == null)
				{
					xObjects = CollectChildResources((PropertyBag3)GetResourceDictionary());
					if (xObjects != null)
					{
						entryKeys = new List<PdfName>();
						EntryValues = new List<PdfObject2>();
						foreach (KeyValuePair<PdfName, PdfObject2> ag in xObjects.GetEntries())
						{
							entryKeys.Add(ag.Key);
							EntryValues.Add(ag.Value);
						}
					}
				}
			}
			else
			{
				// Here the resources are stored by reference. The sub-dictionary is read directly
				// or through one more reference.
				ValueReference ResCIB = GetDocumentNode().GetValue(StringResolver.Decode(-75517609)) as ValueReference;
				if (ResCIB != null && ResCIB.GetValue() is PropertyBag3)
				{
					PropertyBag3 ResCIBx = ResCIB.GetValue() as PropertyBag3;
					if (ResCIBx.GetValue(StringResolver.Decode(-75596960)) is PropertyBag3)
					{
						PropertyBag3 directXObjects = ResCIBx.GetValue(StringResolver.Decode(-75596960)) as PropertyBag3;
						if (directXObjects != null)
						{
							entryKeys = new List<PdfName>();
							EntryValues = new List<PdfObject2>();
							foreach (KeyValuePair<PdfName, PdfObject2> ah in directXObjects.GetEntries())
							{
								entryKeys.Add(ah.Key);
								EntryValues.Add(ah.Value);
							}
						}
					}
					else if (ResCIBx.GetValue(StringResolver.Decode(-75596960)) is ValueReference)
					{
						PropertyBag3 linkedXObjects = (ResCIBx.GetValue(StringResolver.Decode(-75596960)) as ValueReference).GetValue() as PropertyBag3;
						if (linkedXObjects != null)
						{
							entryKeys = new List<PdfName>();
							EntryValues = new List<PdfObject2>();
							foreach (KeyValuePair<PdfName, PdfObject2> ai in linkedXObjects.GetEntries())
							{
								entryKeys.Add(ai.Key);
								EntryValues.Add(ai.Value);
							}
						}
					}
				}
			}
		}
	}

	private PdfObject2 FindLeafValue(ImageResourceCache a)
	{
		PdfObject2 getFormResult = null;
		// Scans every entry and keeps the last one whose key text matches, unwrapped. It returns
		// null when none matches.
		foreach (KeyValuePair<PdfName, PdfObject2> i in a.GetEntries())
		{
			if (!(i.Key.ToString() == StringResolver.Decode(-75594773)))
				continue;
			getFormResult = DocumentWriter2.UnwrapIndirect(i.Value);
		}
		return getFormResult;
	}

	private PdfObject2 FindEntryValue(PropertyBag3 a)
	{
		PdfObject2 getFormDict = null;
		foreach (KeyValuePair<PdfName, PdfObject2> i in a.GetEntries())
		{
			if (!(i.Key.ToString() == StringResolver.Decode(-75594773)))
				continue;
			getFormDict = DocumentWriter2.UnwrapIndirect(i.Value);
		}
		return getFormDict;
	}

	private string StripMarker(string a)
	{
		string v = a;
		// Removes every occurrence of the same marker that SetFont strips from font names.
		string getString = v.Replace(StringResolver.Decode(-75671065), string.Empty);
		return getString;
	}
}
