/*
 * Replays a page's content commands against a stack of transforms to find where pictures and forms
 * are drawn. ExtractImages serializes the page content, parses it and passes each command to
 * ProcessContentOperation. That method pushes, concatenates or pops transforms, and for a named
 * object it either decodes a picture and records its page rectangle or recurses into a form's own
 * content. Each placement matrix is mapped through a flip and a 1.33333337 page scale, then turned
 * into a page rectangle according to page rotation. When IsRendering is false, the form placement
 * is instead tested against boundsList. The remaining methods rebuild resource and content entries
 * with fresh references, and capture a locked snapshot of the page.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Threading;

public abstract partial class DocumentCanvas : ISource
{
	/// <summary>
	/// Returns the decoded pictures in drawing order. It also fills ImageEntries so that entry n
	/// carries the n-th recorded rectangle from Bounds and its index. A dirty entry additionally
	/// takes the next picture from ImageList, which keeps the three lists in step.
	/// </summary>
	public Image[] ExtractImages()
	{
		// IsRendering routes ProcessContentOperation into its picture-decoding branch instead of
		// its overlap-testing branch.
		IsRendering = true;
		// The invariant culture makes float.Parse in ProcessContentOperation read operands with
		// '.' as the decimal separator whatever the thread's culture is; the original culture is
		// restored before returning.
		System.Globalization.CultureInfo currentCulture = System.Threading.Thread.CurrentThread.CurrentCulture;
		System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture;
		try
		{
		Matrix usedMatrix = null;
		LayoutInfo = PageMetadataReader.GetInstance().BuildPageData(this);
		// The bottom of the transform stack is an identity matrix, so top-level commands
		// concatenate onto identity.
		GraphicsState3 initialState = new GraphicsState3();
		initialState.Transform = new Matrix(1f, 0f, 0f, 1f, 0f, 0f);
		GraphicsStack.Push(initialState);
		using (MemoryStream memoryStream = new MemoryStream())
		{
			// The page content is serialized into memory first, because ContentParser works on a
			// byte array and not on the live page objects.
			GetPageList().WriteAnnotations(memoryStream);
			memoryStream.Position = 0L;
			ContentParser parser = new ContentParser(memoryStream.ToArray());
			LayoutState = parser.Parse();
		}
		for (int i = 0; i < LayoutState.GetChildren().Count; i++)
		{
			// A null unplacedNames is passed here. That list is only written in the non-rendering
			// branch, which this method never reaches because IsRendering is true.
			ProcessContentOperation(i, usedMatrix, null);
		}
		ImageEntries = ImageEntryList.ToArray();
		Image[] images = new Image[ImageList.Count];
		ImageList.CopyTo(images);
		int entryIndex = 0;
		int imageIndex = 0;
		IEnumerator enumerator = Bounds.GetEnumerator();
		while (enumerator.MoveNext())
		{
			// Entries are paired with rectangles by position. A clean entry gets bounds and no
			// picture and does not advance imageIndex, so later dirty entries still line up with
			// the images array.
			if (!ImageEntries[entryIndex].IsDirty())
			{
				ImageEntries[entryIndex].Bounds((RectangleF)enumerator.Current);
				ImageEntries[entryIndex].Image(null);
				ImageEntries[entryIndex].Index(entryIndex);
				entryIndex++;
			}
			else if (ImageEntries[entryIndex].IsDirty())
			{
				Image navigationImage = images[imageIndex];
				ImageEntries[entryIndex].Bounds((RectangleF)enumerator.Current);
				ImageEntries[entryIndex].Image(navigationImage);
				ImageEntries[entryIndex].Index(entryIndex);
				entryIndex++;
				imageIndex++;
			}
		}
		return images;
		}
		finally
		{
			System.Threading.Thread.CurrentThread.CurrentCulture = currentCulture;
			IsRendering = false;
		}
	}

	/// <summary>
	/// Handles one parsed command at index and returns true when a form was replayed or, in the
	/// non-rendering branch, when the form's rectangle touches any region in boundsList. The
	/// transform argument is not read. Only four keywords are acted on: push a copy of the top
	/// transform, concatenate six numeric operands onto it, draw a named object, and pop. Every
	/// other command is ignored.
	/// </summary>
	protected bool ProcessContentOperation(int index, System.Drawing.Drawing2D.Matrix transform, System.Collections.Generic.List<string> unplacedNames)
	{
		bool result = false;
		float rotation = 0f;
		string op = LayoutState.GetChildren()[index].GetOperator();
		string[] operands = LayoutState.GetChildren()[index].GetOperands();
		char[] delimiterChars = delimiters;
		// Delimiter characters are stripped from the operator before Trim, so the keyword
		// comparisons below see the bare operator text.
		foreach (char delimiter in delimiterChars)
		{
			if (op.Contains(delimiter.ToString()))
			{
				op = op.Replace(delimiter.ToString(), string.Empty);
			}
		}
		string keyword = op.Trim();
		if (keyword == StringResolver.Decode(-75685716))
		{
			GraphicsState3 state = new GraphicsState3();
			// If the stack is empty the pushed state keeps its default transform, not a copy of
			// the top one.
			if (GraphicsStack.Count > 0)
			{
				GraphicsState3 current = GraphicsStack.Peek();
				state.Transform = current.Transform;
			}
			GraphicsStack.Push(state);
		}
		else if (keyword == StringResolver.Decode(-75668017))
		{
			// The six operands fill a System.Drawing matrix in the order m11, m12, m21, m22, dx,
			// dy. Fewer than six operands throws IndexOutOfRangeException here.
			float m11 = float.Parse(operands[0]);
			float m12 = float.Parse(operands[1]);
			float m21 = float.Parse(operands[2]);
			float m22 = float.Parse(operands[3]);
			float dx = float.Parse(operands[4]);
			float dy = float.Parse(operands[5]);
			System.Drawing.Drawing2D.Matrix concatMatrix = new System.Drawing.Drawing2D.Matrix(m11, m12, m21, m22, dx, dy);
			// Multiplies the new matrix first and the current top second, so the new matrix acts
			// before what is already on the stack. Example: a top scale of (2,0,0,2,0,0) with
			// operands 1 0 0 1 5 0 gives (2,0,0,2,10,0), which means a translation of 5 becomes 10
			// on the page.
			GraphicsStack.Peek().Transform = MultiplyMatrix(concatMatrix, GraphicsStack.Peek().Transform);
		}
		else if (keyword == StringResolver.Decode(-75525979))
		{
			// A fixed prefix is removed from the operand so the name matches the keys in
			// LayoutInfo.
			string name = operands[0].Replace(StringResolver.Decode(-75671065), string.Empty);
			if (IsRendering)
			{
				FaxImageDecoder xObject = null;
				// Any entry that is not a FaxImageDecoder is handled as a GraphicsRenderer form.
				// Its stream is decoded, and resources found under the same key that
				// GetResourceDictionary uses are merged into formObject. The content is then
				// replayed through ProcessContent. The method returns true early without recording
				// any bounds.
				if (!(LayoutInfo.GetEntries()[name] is FaxImageDecoder))
				{
					GraphicsRenderer renderer = LayoutInfo[name] as GraphicsRenderer;
					PropertyBag formObject = new PropertyBag();
					PropertyBag3 formResources = new PropertyBag3();
					PdfStream2 formStream = renderer.Content() as PdfStream2;
					formStream.ApplyFilterChain();
					// Without that resources entry, formObject stays empty and the form's content
					// is replayed with no resources.
					if (renderer.Content().ContainsKey2(StringResolver.Decode(-75517609)))
					{
						if (renderer.Content().GetValue(StringResolver.Decode(-75517609)) is IKey)
						{
							formResources = (renderer.Content().GetValue(StringResolver.Decode(-75517609)) as ValueReference).GetValue() as PropertyBag3;
						}
						else if (renderer.Content().GetValue(StringResolver.Decode(-75517609)) is ValueReference)
						{
							formResources = (renderer.Content().GetValue(StringResolver.Decode(-75517609)) as ValueReference).GetValue() as PropertyBag3;
						}
						else
						{
							formResources = (renderer.Content().GetValue(StringResolver.Decode(-75517609)) as PropertyBag3);
						}
						// Each Collect call extracts one kind of entry from formResources, and
						// MergeEntries folds it into the accumulated formObject in this fixed
						// order.
						Dictionary<string, FontMetricsReader> sourceList = new Dictionary<string, FontMetricsReader>();
						formObject = resourceMerger.MergeEntries(formObject, resourceMerger.CollectFontResources(formResources, null, ref sourceList));
						formObject = resourceMerger.MergeEntries(formObject, resourceMerger.CollectWrappedEntries(formResources));
						formObject = resourceMerger.MergeEntries(formObject, resourceMerger.CollectDirectEntries(formResources));
						formObject = resourceMerger.MergeEntries(formObject, resourceMerger.CollectArrayEntries(formResources));
						formObject = resourceMerger.MergeEntries(formObject, resourceMerger.CollectLinkedEntries(formResources));
						formObject = resourceMerger.MergeEntries(formObject, resourceMerger.CollectMixedEntries(formResources));
					}
					ProcessContent(formStream, formObject);
					return true;
				}
				if (LayoutInfo.GetEntries()[name] is FaxImageDecoder)
				{
					xObject = LayoutInfo.GetEntries()[name] as FaxImageDecoder;
				}
				try
				{
					PropertyBag3 pageTags = xObject.GetPageTags();
					if (pageTags != null)
					{
						ObjectArray2 matteArray = null;
						ObjectArray2 innerArray = null;
						if (pageTags.GetValue(StringResolver.Decode(-75522340)) is ObjectArray2)
						{
							matteArray = (pageTags.GetValue(StringResolver.Decode(-75522340)) as ObjectArray2);
						}
						if (pageTags.GetValue(StringResolver.Decode(-75522340)) is ValueReference)
						{
							matteArray = ((pageTags.GetValue(StringResolver.Decode(-75522340)) as ValueReference).GetValue() as ObjectArray2);
						}
						if (matteArray != null && matteArray[1] is ValueReference)
						{
							innerArray = ((matteArray[1] as ValueReference).GetValue() as ObjectArray2);
						}
						if (innerArray != null && innerArray[1] is ValueReference)
						{
							(innerArray[1] as ValueReference).GetValue();
						}
					}
					PdfStream2 xObjectStream = xObject.GetPageTags() as PdfStream2;
					GetStreamSize(xObjectStream);
					// The flip maps the picture's unit square so that y runs downward inside it,
					// before the current transform places it.
					Matrix flipMatrix = new Matrix(1f, 0f, 0f, -1.01f, 0f, 1f);
					Matrix placement = MultiplyMatrix(flipMatrix, GraphicsStack.Peek().Transform);
					float scaleX = 1.33333337f;
					float shearY = 0f;
					float shearX = 0f;
					float scaleY = -1.33333337f;
					float offsetX = 0f;
					SizeF pageSize = __n2233a72ebfd72adeb1235ea9();
					// pageMatrix scales by 1.33333337 and flips y about the page height. Example:
					// with height 792, a point at y = 792 maps to -1.33333337×792 + 792×1.33333337
					// = 0, so page-top coordinates start at zero.
					Matrix pageMatrix = new Matrix(scaleX, shearY, shearX, scaleY, offsetX, pageSize.Height * 1.33333337f);
					placement = MultiplyMatrix(placement, pageMatrix);
					RectangleF imageBounds;
					// Each rotation branch divides the placement back by 1.33333337. Math.Round to
					// five places and Math.Floor trim the float noise that the division leaves.
					// Widths and heights come from the unscaled top transform rather than from
					// placement.
					if (GetRotation() == RotationAngle.RotateAngle270)
					{
						// For a 270° page, non-zero diagonal elements mean the picture is
						// unrotated in its own space. Width and height are then swapped from
						// elements 3 and 0. Otherwise the absolute shear elements 1 and 2 give the
						// size.
						if (placement.Elements[0] != 0f && placement.Elements[3] != 0f)
						{
							float left = (float)Math.Floor(placement.OffsetY / 1.33333337f);
							pageSize = __n2233a72ebfd72adeb1235ea9();
							imageBounds = new RectangleF(left, pageSize.Width - ((float)Math.Round(placement.OffsetX / 1.33333337f, 5) + placement.Elements[0] / 1.33333337f), GraphicsStack.Peek().Transform.Elements[3], GraphicsStack.Peek().Transform.Elements[0]);
						}
						else
						{
							float left = (float)Math.Floor(placement.OffsetY / 1.33333337f);
							pageSize = __n2233a72ebfd72adeb1235ea9();
							imageBounds = new RectangleF(left, (float)Math.Floor(pageSize.Width) - ((float)Math.Round(placement.OffsetX / 1.33333337f, 5) + (float)Math.Floor(placement.Elements[0] / 1.33333337f)), Math.Abs(GraphicsStack.Peek().Transform.Elements[1]), Math.Abs(GraphicsStack.Peek().Transform.Elements[2]));
						}
					}
					else if (GetRotation() == RotationAngle.RotateAngle90)
					{
						// On a 90° page, zero diagonal elements mean the placement itself is
						// rotated, so size comes from the shear elements. In the else branch,
						// rotation is set to 90 so the bitmap is turned below.
						if (placement.Elements[0] == 0f && placement.Elements[3] == 0f)
						{
							pageSize = __n2233a72ebfd72adeb1235ea9();
							PointF location = new PointF(pageSize.Height - placement.Elements[5] / 1.33333337f, placement.Elements[4] / 1.33333337f);
							imageBounds = new RectangleF(location, new SizeF(GraphicsStack.Peek().Transform.Elements[1], -GraphicsStack.Peek().Transform.Elements[2]));
						}
						else
						{
							rotation = 90f;
							pageSize = __n2233a72ebfd72adeb1235ea9();
							PointF location = new PointF(pageSize.Height - placement.OffsetY / 1.33333337f - GraphicsStack.Peek().Transform.Elements[3], placement.Elements[4] / 1.33333337f);
							imageBounds = new RectangleF(location, new SizeF(GraphicsStack.Peek().Transform.Elements[3], GraphicsStack.Peek().Transform.Elements[0]));
						}
					}
					else if (GetRotation() == RotationAngle.RotateAngle180)
					{
						pageSize = __n2233a72ebfd72adeb1235ea9();
						float x = pageSize.Width - placement.OffsetX / 1.33333337f - GraphicsStack.Peek().Transform.Elements[0];
						pageSize = __n2233a72ebfd72adeb1235ea9();
						float y = pageSize.Height - GraphicsStack.Peek().Transform.Elements[3] - (float)Math.Round(placement.OffsetY / 1.33333337f, 5);
						imageBounds = new RectangleF(x, y, GraphicsStack.Peek().Transform.Elements[0], GraphicsStack.Peek().Transform.Elements[3]);
					}
					else if (placement.Elements[0] == 0f && placement.Elements[3] == 0f)
					{
						if (placement.Elements[1] < 0f && placement.Elements[2] > 0f)
						{
							rotation = 270f;
							pageSize = __n2233a72ebfd72adeb1235ea9();
							float x2 = pageSize.Height - placement.Elements[5] / 1.33333337f;
							imageBounds = new RectangleF(x2, (float)Math.Round(placement.Elements[4] / 1.33333337f, 5), -GraphicsStack.Peek().Transform.Elements[2], GraphicsStack.Peek().Transform.Elements[1]);
						}
						else if (placement.Elements[1] > 0f && placement.Elements[2] < 0f)
						{
							rotation = 90f;
							float x2 = placement.Elements[5] / 1.33333337f;
							pageSize = __n2233a72ebfd72adeb1235ea9();
							float y2 = (float)Math.Round(pageSize.Width - placement.Elements[4] / 1.33333337f, 5);
							imageBounds = new RectangleF(x2, y2, -GraphicsStack.Peek().Transform.Elements[2], -GraphicsStack.Peek().Transform.Elements[1]);
						}
						else if (placement.Elements[1] < 0f && placement.Elements[2] < 0f)
						{
							rotation = 180f;
							pageSize = __n2233a72ebfd72adeb1235ea9();
							float x3 = pageSize.Width - placement.OffsetX / 1.33333337f - GraphicsStack.Peek().Transform.Elements[0];
							pageSize = __n2233a72ebfd72adeb1235ea9();
							float y3 = pageSize.Height - GraphicsStack.Peek().Transform.Elements[3] - (float)Math.Round(placement.OffsetY / 1.33333337f, 5);
							imageBounds = new RectangleF(x3, y3, GraphicsStack.Peek().Transform.Elements[0], GraphicsStack.Peek().Transform.Elements[3]);
						}
						else
						{
							pageSize = __n2233a72ebfd72adeb1235ea9();
							float x4 = pageSize.Width - placement.OffsetX / 1.33333337f - GraphicsStack.Peek().Transform.Elements[0];
							pageSize = __n2233a72ebfd72adeb1235ea9();
							float y4 = pageSize.Height - GraphicsStack.Peek().Transform.Elements[3] - (float)Math.Round(placement.OffsetY / 1.33333337f, 5);
							imageBounds = new RectangleF(x4, y4, GraphicsStack.Peek().Transform.Elements[0], GraphicsStack.Peek().Transform.Elements[3]);
						}
					}
					else
					{
						// Plain case. Example: a transform of 100 0 0 50 20 30 on a 792-high page
						// gives placement offsets 26.67 and 949.33. That yields x = 20, y = 712
						// (that is, 792 − 80, the picture's top edge) and a size of 100 × 50.
						float x5 = placement.OffsetX / 1.33333337f;
						imageBounds = new RectangleF(x5, (float)Math.Round(placement.OffsetY / 1.33333337f, 5), GraphicsStack.Peek().Transform.Elements[0], GraphicsStack.Peek().Transform.Elements[3]);
					}
					CaptureTile tile = new CaptureTile();
					tile.Label(name.ToString());
					// Every tile recorded here is marked dirty, so ExtractImages pairs it with a
					// picture from ImageList.
					tile.IsDirty(true);
					tile.Style(ResolveFont(xObjectStream));
					// The decoder is switched to reversed order before LoadDecodedImage so the
					// bitmap is produced in that order.
					xObject.SetIsReversedOrder(true);
					Image image = xObject.LoadDecodedImage();
					tile.OutputChanged = xObject.GetOutputChanged();
					tile.HasSpecialFlag = xObject.GetHasSpecialFlag();
					tile.WasWritten = xObject.GetWasWritten();
					if (rotation == 270f)
					{
						image.RotateFlip(RotateFlipType.Rotate270FlipNone);
					}
					else if (rotation == 90f)
					{
						image.RotateFlip(RotateFlipType.Rotate90FlipNone);
					}
					else if (rotation == 180f)
					{
						image.RotateFlip(RotateFlipType.Rotate180FlipNone);
					}
					tile.IsDirty(true);
					// A picture whose rectangle and name were seen together before replaces the
					// earlier bitmap instead of adding a duplicate entry. A null bitmap is never
					// added.
					if (HasPlacement(imageBounds, tile.Label()))
					{
						ReplaceImage(image, tile.Label());
						image.Dispose();
					}
					else if (image != null)
					{
						ImageList.Add(image);
						Bounds.Add(imageBounds);
						ImageEntryList.Add(tile);
						ImageNames.Add(tile.Label());
					}
				}
				catch (Exception)
				{
				}
			}
			else
			{
				// Non-rendering pass: only GraphicsRenderer forms are placed here, and their
				// rectangles are tested for overlap.
				if (LayoutInfo.GetEntries()[name] is GraphicsRenderer)
				{
					GraphicsRenderer renderer = LayoutInfo[name] as GraphicsRenderer;
					if (renderer.Content() != null && renderer.Content() is PdfStream2)
					{
						SizeF outputSize = GetStreamSize(renderer.Content() as PdfStream2);
						PointF startRect = GetStreamOrigin(renderer.Content() as PdfStream2);
						try
						{
							Matrix flipMatrix = new Matrix(1f, 0f, 0f, -1f, 0f, 1f);
							// The unit square is stretched to the form's box. Example: a box array
							// of 10 20 110 70 gives GetStreamSize 110 × 70 and origin (10, 20), so
							// the matrix is (100,0,0,50,10,20). That is the 100 × 50 box moved to
							// (10, 20).
							Matrix placement = MultiplyMatrix(new Matrix(outputSize.Width - startRect.X, 0f, 0f, outputSize.Height - startRect.Y, startRect.X, startRect.Y), GraphicsStack.Peek().Transform);
							// Here the flip uses -1 instead of the -1.01 in the picture branch,
							// and it is applied after the box and stack transforms are combined.
							placement = MultiplyMatrix(flipMatrix, placement);
							float scaleX = 1.33333337f;
							float shearY = 0f;
							float shearX = 0f;
							float scaleY = -1.33333337f;
							float offsetX = 0f;
							SizeF pageSize = __n2233a72ebfd72adeb1235ea9();
							Matrix pageMatrix = new Matrix(scaleX, shearY, shearX, scaleY, offsetX, pageSize.Height * 1.33333337f);
							placement = MultiplyMatrix(placement, pageMatrix);
							RectangleF formBounds;
							// Unlike the picture branch, form widths and heights are taken from
							// placement divided by 1.33333337, and the rotation branches choose
							// which elements become width and height.
							if (GetRotation() == RotationAngle.RotateAngle90)
							{
								if (placement.Elements[0] == 0f && placement.Elements[3] == 0f)
								{
									pageSize = __n2233a72ebfd72adeb1235ea9();
									float left = pageSize.Height - placement.Elements[5] / 1.33333337f;
									float top = placement.Elements[4] / 1.33333337f;
									formBounds = new RectangleF(left, top, 0f - placement.Elements[1] / 1.33333337f, placement.Elements[2] / 1.33333337f);
								}
								else
								{
									pageSize = __n2233a72ebfd72adeb1235ea9();
									float x6 = pageSize.Height - placement.OffsetY / 1.33333337f - (float)Math.Round(placement.Elements[3] / 1.33333337f, 5);
									float y5 = placement.Elements[4] / 1.33333337f;
									float width3 = (float)Math.Round(placement.Elements[3] / 1.33333337f, 5);
									float height2 = (float)Math.Round(placement.Elements[0] / 1.33333337f, 5);
									formBounds = new RectangleF(x6, y5, width3, height2);
								}
							}
							else if (GetRotation() == RotationAngle.RotateAngle180)
							{
								pageSize = __n2233a72ebfd72adeb1235ea9();
								float x7 = pageSize.Width - placement.OffsetX / 1.33333337f - (float)Math.Round(placement.Elements[0] / 1.33333337f, 5);
								pageSize = __n2233a72ebfd72adeb1235ea9();
								float y6 = pageSize.Height - (float)Math.Round(placement.Elements[3] / 1.33333337f, 5) - (float)Math.Round(placement.OffsetY / 1.33333337f, 5);
								float width4 = (float)Math.Round(placement.Elements[0] / 1.33333337f, 5);
								float height3 = (float)Math.Round(placement.Elements[3] / 1.33333337f, 5);
								formBounds = new RectangleF(x7, y6, width4, height3);
							}
							else if (GetRotation() == RotationAngle.RotateAngle270)
							{
								if (placement.Elements[0] != 0f && placement.Elements[3] != 0f)
								{
									float x8 = (float)Math.Floor(placement.OffsetY / 1.33333337f);
									pageSize = __n2233a72ebfd72adeb1235ea9();
									float y7 = pageSize.Width - ((float)Math.Round(placement.OffsetX / 1.33333337f, 5) + placement.Elements[0] / 1.33333337f);
									formBounds = new RectangleF(x8, y7, (float)Math.Round(placement.Elements[3] / 1.33333337f, 5), (float)Math.Round(placement.Elements[0] / 1.33333337f, 5));
								}
								else
								{
									float x9 = (float)Math.Floor(placement.OffsetY / 1.33333337f);
									pageSize = __n2233a72ebfd72adeb1235ea9();
									float y8 = (float)Math.Floor(pageSize.Width) - ((float)Math.Round(placement.OffsetX / 1.33333337f, 5) + (float)Math.Floor(placement.Elements[0] / 1.33333337f));
									formBounds = new RectangleF(x9, y8, (float)Math.Round(placement.Elements[1] / 1.33333337f, 5), (float)Math.Round((0f - placement.Elements[2]) / 1.33333337f, 5));
								}
							}
							else
							{
								float x10 = placement.OffsetX / 1.33333337f;
								formBounds = new RectangleF(x10, (float)Math.Round(placement.OffsetY / 1.33333337f, 5), (float)Math.Round(placement.Elements[0] / 1.33333337f, 5), (float)Math.Round(placement.Elements[3] / 1.33333337f, 5));
							}
							// A form counts as placed when any region contains it, intersects it
							// or contains one of its four corners. The first hit sets result and
							// stops the loop.
							foreach (RectangleF region in boundsList)
							{
								PointF point = new PointF(formBounds.X, formBounds.Y);
								PointF point2 = new PointF(formBounds.X + formBounds.Width, formBounds.Y);
								PointF point3 = new PointF(formBounds.X, formBounds.Y + formBounds.Height);
								PointF point4 = new PointF(formBounds.X + formBounds.Width, formBounds.Y + formBounds.Height);
								if (region.Contains(formBounds) || region.IntersectsWith(formBounds) || region.Contains(point) || region.Contains(point2) || region.Contains(point3) || region.Contains(point4))
								{
									result = true;
									break;
								}
							}
						}
						catch (Exception ex)
						{
							// Only an exception whose message equals one specific decoded string
							// is rethrown, as a new Exception with that message. Any other failure
							// leaves result false.
							if (ex.Message.Equals(StringResolver.Decode(-75594758)))
							{
								throw new Exception(ex.Message);
							}
						}
					}
				}
				// Forms that miss every region are added to unplacedNames by name.
				if (!result)
				{
					unplacedNames.Add(name);
				}
			}
		}
		else if (keyword == StringResolver.Decode(-75685724))
		{
			if (GraphicsStack.Count > 1)
				GraphicsStack.Pop();
		}
		return result;
	}

	/// <summary>
	/// Reads one stream-valued entry, either direct or through a ValueReference, and parses its
	/// decoded bytes. Returns null when the key is absent, the value is not a stream, or the stream
	/// has no bytes.
	/// </summary>
	private PdfaMetadataWriter ResolveFont(PdfStream2 stream)
	{
		if (stream.ContainsKey2(StringResolver.Decode(-75624401)))
		{
			PdfObject2 value = stream.GetValue(StringResolver.Decode(-75624401));
			ValueReference reference = value as ValueReference;
			if (reference != null)
			{
				PdfStream2 target = reference.GetValue() as PdfStream2;
				return ParseFontStream(target);
			}
			return ParseFontStream(value as PdfStream2);
		}
		return null;
	}

	/// <summary>
	/// The decoded bytes are wrapped in a MemoryStream and parsed by DocumentReader2. A null stream
	/// or empty data yields null instead of an empty result.
	/// </summary>
	private PdfaMetadataWriter ParseFontStream(PdfStream2 stream)
	{
		if (stream != null)
		{
			byte[] data = stream.GetDecodedBytes();
			if (data.Length != 0)
			{
				MemoryStream memoryStream = new MemoryStream(data);
				DocumentReader2 reader = new DocumentReader2(memoryStream);
				return reader.ParseDocument();
			}
		}
		return null;
	}

	/// <summary>
	/// Finds the first entry with this label and re-encodes the new picture through a MemoryStream
	/// in its own raw format to make an independent Image. It then disposes and removes the bitmap
	/// at that index and puts the copy at that same index of ImageList.
	/// </summary>
	private void ReplaceImage(Image image, string label)
	{
		for (int i = 0; i < ImageEntryList.Count; i++)
		{
			if (ImageEntryList[i].Label() == label)
			{
				MemoryStream memoryStream = new MemoryStream();
				image.Save(memoryStream, image.RawFormat);
				System.Drawing.Image copy = Image.FromStream(memoryStream);
				// An index with no matching bitmap in ImageList is skipped, and the search
				// continues with later entries.
				if (i >= ImageList.Count || !(ImageList[i] is System.Drawing.Image previous))
				{
					copy.Dispose();
					continue;
				}
				previous.Dispose();
				ImageList.RemoveAt(i);
				if (copy != null)
				{
					ImageList.Insert(i, copy);
					break;
				}
			}
		}
	}

	/// <summary>
	/// Size comes from two numeric entries when the first of them is present. Each can be direct or
	/// referenced and is truncated with IntValue. Otherwise it comes from items 2 and 3 of a box
	/// array. With neither present, the result is SizeF.Empty.
	/// </summary>
	private SizeF GetStreamSize(PdfStream2 stream)
	{
		SizeF result = SizeF.Empty;
		if (stream.ContainsKey2(StringResolver.Decode(-75600934)))
		{
			if (stream.GetValue(StringResolver.Decode(-75600934)) is NumericValue)
			{
				result.Width = (float)(stream.GetValue(StringResolver.Decode(-75600934)) as NumericValue).IntValue();
			}
			if (stream.GetValue(StringResolver.Decode(-75600934)) is ValueReference widthReference)
			{
				result.Width = (float)(widthReference.GetValue() as NumericValue).IntValue();
			}
			if (stream.GetValue(StringResolver.Decode(-75600938)) is NumericValue)
			{
				result.Height = (float)(stream.GetValue(StringResolver.Decode(-75600938)) as NumericValue).IntValue();
			}
			if (stream.GetValue(StringResolver.Decode(-75600938)) is ValueReference heightReference)
			{
				result.Height = (float)(heightReference.GetValue() as NumericValue).IntValue();
			}
		}
		else if (stream.ContainsKey2(StringResolver.Decode(-75622485)))
		{
			ObjectArray2 box = stream.GetValue(StringResolver.Decode(-75622485)) as ObjectArray2;
			result.Width = (box[2] as NumericValue).FloatValue();
			result.Height = (box[3] as NumericValue).FloatValue();
		}
		return result;
	}

	/// <summary>
	/// Reads items 0 and 1 of the same box array that GetStreamSize falls back to, and returns
	/// PointF.Empty when it is missing.
	/// </summary>
	private PointF GetStreamOrigin(PdfStream2 stream)
	{
		PointF result = PointF.Empty;
		if (stream.ContainsKey2(StringResolver.Decode(-75622485)))
		{
			ObjectArray2 box = stream.GetValue(StringResolver.Decode(-75622485)) as ObjectArray2;
			result.X = (box[0] as NumericValue).FloatValue();
			result.Y = (box[1] as NumericValue).FloatValue();
		}
		return result;
	}

	/// <summary>
	/// Computes the affine product of first then second in System.Drawing's row-vector order, so a
	/// point is transformed by first before second. The result is a new matrix and neither argument
	/// is changed.
	/// </summary>
	private Matrix MultiplyMatrix(Matrix first, Matrix second)
	{
		return new Matrix(
			first.Elements[0] * second.Elements[0] + first.Elements[1] * second.Elements[2],
			first.Elements[0] * second.Elements[1] + first.Elements[1] * second.Elements[3],
			first.Elements[2] * second.Elements[0] + first.Elements[3] * second.Elements[2],
			first.Elements[2] * second.Elements[1] + first.Elements[3] * second.Elements[3],
			first.OffsetX * second.Elements[0] + first.OffsetY * second.Elements[2] + second.OffsetX,
			first.OffsetX * second.Elements[1] + first.OffsetY * second.Elements[3] + second.OffsetY);
	}

	/// <summary>
	/// Creates the cache on first use and stores it into the document node at the same time. Later
	/// calls return the same instance.
	/// </summary>
	internal virtual ImageResourceCache GetResourceDictionary()
	{
		if (layoutEngine == null)
		{
			layoutEngine = new ImageResourceCache();
			GetDocumentNode()[StringResolver.Decode(-75517609)] = layoutEngine;
		}
		return layoutEngine;
	}

	/// <summary>
	/// Replacing the cache also rewrites the node entry and sets isDirty, so the change is picked
	/// up by whatever checks that flag.
	/// </summary>
	internal void SetResourceDictionary(ImageResourceCache resources)
	{
		layoutEngine = resources;
		GetDocumentNode()[StringResolver.Decode(-75517609)] = layoutEngine;
		isDirty = true;
	}

	PdfObject2 ISource.Provide()
	{
		return pageDictionary;
	}

	/// <summary>
	/// isFrozen is set here and cleared by ExitRenderPass, so callers must pair the two calls
	/// around a render pass.
	/// </summary>
	internal void EnterRenderPass()
	{
		isFrozen = true;
	}

	internal void ExitRenderPass()
	{
		isFrozen = false;
	}

	/// <summary>
	/// Under syncLock, clears isDirty and caches the page-list count, the element count and the
	/// serialized content length. It returns a PdfPage3 built from the content origin, page size,
	/// serialized stream and unwrapped resources. The MemoryStream is handed to the snapshot and is
	/// not disposed here.
	/// </summary>
	internal PdfPage3 CaptureRenderSnapshot()
	{
		object obj = syncLock;
		bool lockTaken = false;
		try
		{
			// The lockTaken form of Monitor.Enter makes the finally block release the lock only
			// when it was actually acquired.
			Monitor.Enter(obj, ref lockTaken);
			isDirty = false;
			cachedCount = ((pageList != null) ? pageList.GetCount() : 0);
			cachedHash = CountElements();
			MemoryStream memoryStream = new MemoryStream();
			GetPageList().WriteAnnotations(memoryStream);
			cachedLength = memoryStream.Length;
			bool isPageElement = false;
			if (this is PageElement)
			{
				isPageElement = true;
			}
			PropertyBag3 resources = DocumentWriter2.UnwrapIndirect(GetDocumentNode().GetValue(StringResolver.Decode(-75517609))) as PropertyBag3;
			return new PdfPage3(GetContentOrigin(), __n2233a72ebfd72adeb1235ea9(), memoryStream, resources, isPageElement);
		}
		finally
		{
			if (lockTaken)
			{
				Monitor.Exit(obj);
			}
		}
	}

	/// <summary>
	/// Builds a new array holding a fresh ValueReference for every stream reached through the
	/// page's content entry. Children that are not references to streams are dropped.
	/// </summary>
	internal ObjectArray2 CollectContentArray()
	{
		PdfObject2 value = pageDictionary.GetValue(StringResolver.Decode(-75671123));
		ObjectArray2 sourceArray = value as ObjectArray2;
		ObjectArray2 result = new ObjectArray2();
		if (sourceArray != null)
		{
			for (int i = 0; i < sourceArray.GetChildren().Count; i++)
			{
				if (sourceArray.GetChildren()[i] is ValueReference itemReference && itemReference.GetValue() is PdfStream2 itemStream)
				{
					result.GetChildren().Add(new ValueReference(itemStream));
				}
			}
		}
		else if (value is ValueReference reference)
		{
			// A reference to a single stream rewrites the page entry with a fresh reference in
			// place and returns an empty array. A reference to an array is flattened like the
			// direct case.
			PdfStream2 entryStream = reference.GetValue() as PdfStream2;
			if (entryStream != null)
			{
				pageDictionary[StringResolver.Decode(-75671123)] = new ValueReference(entryStream);
			}
			else if (entryStream == null && reference.GetValue() is ObjectArray2)
			{
				sourceArray = (reference.GetValue() as ObjectArray2);
				for (int j = 0; j < sourceArray.GetChildren().Count; j++)
				{
					if (sourceArray.GetChildren()[j] is ValueReference childReference && childReference.GetValue() is PdfStream2 childStream)
					{
						result.GetChildren().Add(new ValueReference(childStream));
					}
				}
			}
		}
		return result;
	}

	/// <summary>
	/// Each value must resolve to a stream with a name under the subtype key, and it is normalized
	/// in place by one of two routines chosen by that name. Every entry is re-added under its
	/// original key as a fresh ValueReference, whatever its subtype.
	/// </summary>
	internal PropertyBag3 FilterPageResources(PropertyBag3 source)
	{
		PropertyBag3 result = new PropertyBag3();
		foreach (PdfName item in source.GetKeys())
		{
			PdfStream2 entry = DocumentWriter2.UnwrapIndirect(source[item]) as PdfStream2;
			string subtype = (entry.GetValue(StringResolver.Decode(-75527467)) as PdfName).GetName();
			if (subtype == StringResolver.Decode(-75517583))
			{
				ResolveEntryRefs(entry);
			}
			else if (subtype == StringResolver.Decode(-75759573))
			{
				NormalizeContentEntry(entry);
			}
			if (entry != null)
			{
				result.GetEntries().Add(item, new ValueReference(entry));
			}
		}
		return result;
	}

	/// <summary>
	/// Rewrites one entry in place. Resources are normalized and put back, keeping the original
	/// indirect or direct form. A referenced resource dictionary is rebuilt by MergeFormResources.
	/// In nested dictionaries the first reference found is replaced by a fresh one. The array
	/// inside the appearance dictionary is flattened and stored as a new reference.
	/// </summary>
	internal void NormalizeContentEntry(PdfStream2 entry)
	{
		if (entry.ContainsKey2(StringResolver.Decode(-75517609)))
		{
			PropertyBag3 parent = null;
			parent = ((!(entry.GetValue(StringResolver.Decode(-75517609)) is ValueReference)) ? (entry.GetValue(StringResolver.Decode(-75517609)) as PropertyBag3) : (DocumentWriter2.UnwrapIndirect(entry.GetValue(StringResolver.Decode(-75517609))) as PropertyBag3));
			NormalizeNode(parent);
			if (entry.GetValue(StringResolver.Decode(-75517609)) is ValueReference)
			{
				entry.SetValue(StringResolver.Decode(-75517609), new ValueReference(parent));
			}
			else
			{
				entry.SetValue(StringResolver.Decode(-75517609), parent);
			}
		}
		if (entry.ContainsKey3((PdfName)StringResolver.Decode(-75575330)))
		{
			PropertyBag3 merged = MergeFormResources(entry);
			entry.GetEntries()[(PdfName)StringResolver.Decode(-75575330)] = new ValueReference(merged);
		}
		if (entry.ContainsKey3((PdfName)StringResolver.Decode(-75594820)))
		{
			PropertyBag3 kids = entry.GetEntries()[(PdfName)StringResolver.Decode(-75594820)] as PropertyBag3;
			foreach (PdfName item in kids.GetKeys())
			{
				PropertyBag3 kid = kids[item] as PropertyBag3;
				// The loop stops at the first reference in each kid dictionary. That reference is
				// replaced only when it points to a stream, and any later references are left as
				// they were.
				foreach (PdfName item2 in kid.GetKeys())
				{
					if (kid[item2] is ValueReference reference)
					{
						PdfStream2 target = reference.GetValue() as PdfStream2;
						if (target != null)
						{
							kid[item2] = new ValueReference(target);
						}
						break;
					}
				}
			}
		}
		// Without the appearance key the entry is finished at this point.
		if (!entry.ContainsKey2(StringResolver.Decode(-75623279)))
		{
			return;
		}
		PropertyBag3 appearance = null;
		appearance = ((!(entry.GetValue(StringResolver.Decode(-75623279)) is ValueReference)) ? (entry.GetValue(StringResolver.Decode(-75623279)) as PropertyBag3) : (DocumentWriter2.UnwrapIndirect(entry.GetValue(StringResolver.Decode(-75623279))) as PropertyBag3));
		if (appearance.ContainsKey2(StringResolver.Decode(-75526015)))
		{
			ObjectArray2 normalArray = DocumentWriter2.UnwrapIndirect(appearance.GetValue(StringResolver.Decode(-75526015))) as ObjectArray2;
			if (normalArray != null)
			{
				FlattenArrayRefs(normalArray);
				appearance.SetValue(StringResolver.Decode(-75526015), new ValueReference(normalArray));
			}
		}
		if (entry.GetValue(StringResolver.Decode(-75623279)) is ValueReference)
		{
			entry.SetValue(StringResolver.Decode(-75623279), new ValueReference(appearance));
		}
		else
		{
			entry.SetValue(StringResolver.Decode(-75623279), appearance);
		}
	}

	/// <summary>
	/// Dereferences the dictionary under the given key and collects every referenced child. It then
	/// writes each child back into that same dictionary as a fresh ValueReference. The source
	/// dictionary is changed in place and returned. A child that is not a PropertyBag3 is stored as
	/// a reference to null.
	/// </summary>
	internal PropertyBag3 MergeFormResources(PdfStream2 entry)
	{
		PropertyBag3 source = (entry.GetEntries()[(PdfName)StringResolver.Decode(-75575330)] as ValueReference).GetValue() as PropertyBag3;
		PropertyBag3 resolved = new PropertyBag3();
		foreach (PdfName item in source.GetKeys())
		{
			if (source[item] is ValueReference reference)
			{
				resolved.GetEntries().Add(item, reference.GetValue() as PropertyBag3);
			}
		}
		foreach (PdfName item2 in resolved.GetKeys())
		{
			if (source[item2] is ValueReference)
			{
				source[item2] = new ValueReference(resolved[item2]);
			}
		}
		return source;
	}
}
