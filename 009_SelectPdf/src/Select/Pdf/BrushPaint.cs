/*
 * Turns a pattern dictionary into a drawing brush. The constructor or SetResources picks a
 * gradient painter from the dictionary's type number and reads a six-number matrix, defaulting to
 * the identity [1 0 0 1 0 0]. CreateDrawBrush then hands the stored conversion flags to that
 * painter and asks it for a System.Drawing brush under the matrix. The flags are only stored and
 * passed along, so Configure affects the next CreateDrawBrush call, not any brush already made.
 */
namespace Select.Pdf
{
	internal sealed class BrushPaint : PathPaintSource
	{
		public BrushPaint(PropertyBag3 shadingPatternDictionary, bool transformationMatrixCanBeUsed, bool canBeUsedWhenFinalResultIsBitmap, string styleToUseWhenConvertingToVectors)
		{
			this.shadingDictionary = shadingPatternDictionary;
			this.brush = BrushPaint.CreateBrush(shadingPatternDictionary);
			ObjectArray2 matrix;
			if (shadingPatternDictionary.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75501347))))
			{
				matrix = (shadingPatternDictionary.GetEntries()[new PdfName(StringResolver.Decode(-75501347))] as ObjectArray2);
			}
			else
			{
				matrix = new ObjectArray2(new int[]
				{
					1,
					0,
					0,
					1,
					0,
					0
				});
			}
			this.transform = matrix;
			this.transformationMatrixCanBeUsed = transformationMatrixCanBeUsed;
			this.canBeUsedWhenFinalResultIsBitmap = canBeUsedWhenFinalResultIsBitmap;
			this.styleToUseWhenConvertingToVectors = styleToUseWhenConvertingToVectors;
		}

		internal ObjectArray2 GetTransform()
		{
			return this.transform;
		}

		internal void SetTransform(ObjectArray2 value)
		{
			this.transform = value;
		}

		internal BrushBase GetBrush2()
		{
			return this.brush;
		}

		internal void SetBrush(BrushBase value)
		{
			this.brush = value;
		}

		/// <summary>
		/// Reads the entry once and caches it. If the key is absent the field stays null, so every
		/// later call looks it up again until SetGradientTransform supplies a value.
		/// </summary>
		internal ObjectArray2 GetGradientTransform()
		{
			if (this.gradientTransform != null)
			{
				return this.gradientTransform;
			}
			if (this.shadingDictionary.ContainsKey3(new PdfName(StringResolver.Decode(-75622485))))
			{
				ObjectArray2 matrix = this.shadingDictionary[new PdfName(StringResolver.Decode(-75622485))] as ObjectArray2;
				this.gradientTransform = matrix;
			}
			return this.gradientTransform;
		}

		internal void SetGradientTransform(ObjectArray2 value)
		{
			this.gradientTransform = value;
		}

		/// <summary>
		/// A value that is not a PropertyBag3 clears the stored dictionary but leaves the previous
		/// brush and matrix in place.
		/// </summary>
		internal void SetResources(PdfObject2 dictionary)
		{
			this.shadingDictionary = dictionary as PropertyBag3;
			if (this.shadingDictionary == null)
			{
				return;
			}
			this.brush = BrushPaint.CreateBrush(this.shadingDictionary);
			this.transform = (this.shadingDictionary.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75501347))) ? (this.shadingDictionary.GetEntries()[new PdfName(StringResolver.Decode(-75501347))] as ObjectArray2) : new ObjectArray2(new int[]
			{
				1,
				0,
				0,
				1,
				0,
				0
			}));
		}

		internal override void Configure(bool transformationMatrixCanBeUsed, bool canBeUsedWhenFinalResultIsBitmap, string styleToUseWhenConvertingToVectors)
		{
			this.transformationMatrixCanBeUsed = transformationMatrixCanBeUsed;
			this.canBeUsedWhenFinalResultIsBitmap = canBeUsedWhenFinalResultIsBitmap;
			this.styleToUseWhenConvertingToVectors = styleToUseWhenConvertingToVectors;
		}

		/// <summary>
		/// First looks for a nested entry, given inline or as a ValueReference resolved through
		/// GetValue, and switches on its type number: 2 gives a GradientFillPainter, 3 a
		/// GradientBrush, and anything else null. Only when that nested key is missing does it read
		/// the type number from the dictionary itself. For example, if the nested entry has type 3,
		/// the result is a GradientBrush over that nested dictionary, whatever the outer one holds.
		/// </summary>
		internal static BrushBase CreateBrush(PropertyBag3 dictionary)
		{
			if (dictionary.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75622490))))
			{
				PdfObject2 entry = dictionary.GetEntries()[new PdfName(StringResolver.Decode(-75622490))];
				PropertyBag3 shading = entry as PropertyBag3;
				if (shading == null)
				{
					shading = (entry as ValueReference).GetValue() as PropertyBag3;
				}
				if (shading == null)
				{
					return null;
				}
				switch ((shading.GetEntries()[new PdfName(StringResolver.Decode(-75624947))] as NumericValue).IntValue())
				{
				case 2:
					if (entry is PropertyBag3)
					{
						return new GradientFillPainter(entry as PropertyBag3);
					}
					return new GradientFillPainter((entry as ValueReference).GetValue() as PropertyBag3);
				case 3:
					if (entry is PropertyBag3)
					{
						return new GradientBrush(entry as PropertyBag3);
					}
					return new GradientBrush((entry as ValueReference).GetValue() as PropertyBag3);
				default:
					return null;
				}
			}
			if (dictionary.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75624947))))
			{
				switch ((dictionary.GetEntries()[new PdfName(StringResolver.Decode(-75624947))] as NumericValue).IntValue())
				{
				case 2:
					return new GradientFillPainter(dictionary);
				case 3:
					return new GradientBrush(dictionary);
				}
			}
			return null;
		}

		/// <summary>
		/// With no painter the result is the shared transparent brush. Otherwise the flags are
		/// pushed into the painter on every call, before it builds a brush from the current matrix.
		/// </summary>
		internal System.Drawing.Brush CreateDrawBrush()
		{
			if (this.GetBrush2() == null)
			{
				return System.Drawing.Brushes.Transparent;
			}
			BrushBase paint = this.GetBrush2();
			paint.ConfigureBrush(this.transformationMatrixCanBeUsed, this.canBeUsedWhenFinalResultIsBitmap, this.styleToUseWhenConvertingToVectors);
			return this.GetBrush2().CreateBrush(this.ToAffineTransform(this.GetTransform()));
		}

		/// <summary>
		/// Takes elements 0 to 5 in order as the six affine coefficients, so the array needs at
		/// least six NumericValue items.
		/// </summary>
		private AffineTransform ToAffineTransform(ObjectArray2 matrix)
		{
			return new AffineTransform((matrix[0] as NumericValue).FloatValue(), (matrix[1] as NumericValue).FloatValue(), (matrix[2] as NumericValue).FloatValue(), (matrix[3] as NumericValue).FloatValue(), (matrix[4] as NumericValue).FloatValue(), (matrix[5] as NumericValue).FloatValue());
		}

		private BrushBase brush;

		private PropertyBag3 shadingDictionary;

		private ObjectArray2 transform;

		private ObjectArray2 gradientTransform;

		private bool transformationMatrixCanBeUsed;

		private bool canBeUsedWhenFinalResultIsBitmap;

		private string styleToUseWhenConvertingToVectors;
	}
}
