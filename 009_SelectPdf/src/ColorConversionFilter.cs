/*
 * Undoes the colour-component transform on decoded image blocks, sitting between a source
 * ITransform and its consumer. SetPrimaryOffsetAt or Normalize must run first, because each one
 * picks the mode from transformSpec and componentSpec for the value returned by Capacity().
 * CombineState then pulls components 0 to 2 of one region from the source and converts all three
 * at once. It returns the requested component and keeps the other two in outputData, so later
 * requests for that region are served from this cache.
 */
using System;

	internal sealed class ColorConversionFilter : PlaneSourceBase, ITransform, IBounds
	{
		private static readonly string[][] nameTable;

		private CellGrid2 componentSpec;

		/// <summary>
		/// Region (arfx, arfy, stride, arga) and argd of the last full conversion; a request lying
		/// wholly inside it can be answered from outputData.
		/// </summary>
		private IntMatrix cachedBlock = new IntMatrix();

		private ITransform source;

		private SignalState transformSpec;

		/// <summary>
		/// 0 passes blocks through, 1 runs InverseReversible and 2 runs InverseIrreversible; any
		/// other value makes the switches throw.
		/// </summary>
		private int mode;

		/// <summary>
		/// Converted planes for components 0, 1 and 2 of the cached region; a slot is set to null
		/// once handed out, so each plane is served from the cache at most once.
		/// </summary>
		private int[][] outputData = new int[3][];

		private int[] componentBits;

		private bool bypass;

		/// <summary>
		/// Scratch blocks for the three source components, reused while GetKind matches the inverse
		/// in use (3 with IntMatrix, 4 with FloatGrid) and replaced otherwise.
		/// </summary>
		private PixelFormat2 blockA;

		private PixelFormat2 blockB;

		private PixelFormat2 blockC;

		internal ColorConversionFilter(ITransform bitmapSource, ParameterSet2 skinTransform, int[] dstComponents, ByteWriter permits)
			: base(bitmapSource)
		{
			transformSpec = skinTransform.Oscillator;
			componentSpec = skinTransform.aass;
			source = bitmapSource;
			componentBits = dstComponents;
			// When the permits check fails, bypass is set and MergeState and CombineState send
			// every request straight to source unconverted.
			bypass = !permits.__na9424c48bcf9ff456bf618b8(StringResolver.Decode(-75565432));
		}

		public static string[][] GetNameTable()
		{
			return nameTable;
		}

		/// <summary>
		/// Returns true for modes 0 and 1 and false for mode 2; any other mode throws.
		/// </summary>
		public bool IsModeValid()
		{
			switch (mode)
			{
				default:
					throw new ArgumentException(StringResolver.Decode(-75606930));
				case 0:
				case 1:
					return true;
				case 2:
					return false;
			}
		}

		public override string ToString()
		{
			return mode switch
			{
				1 => StringResolver.Decode(-75565410), 
				2 => StringResolver.Decode(-75565396), 
				0 => StringResolver.Decode(-75606606), 
				_ => throw new ArgumentException(StringResolver.Decode(-75606930)), 
			};
		}

		public int Rotate(int component)
		{
			return source.Rotate(component);
		}

		/// <summary>
		/// Method 0 copies the values; methods 1 and 2 need at least three entries or throw, and
		/// copy entries past the third unchanged. A null dstComponents is allocated with the source
		/// length; otherwise the given array is filled and returned.
		/// </summary>
		public static int[] DeriveComponentBits(int[] srcComponents, int method, int[] dstComponents)
		{
			if (srcComponents.Length < 3 && method != 0)
			{
				throw new ArgumentException();
			}
			if (dstComponents == null)
			{
				dstComponents = new int[srcComponents.Length];
			}
			switch (method)
			{
				case 0:
					Array.Copy(srcComponents, 0, dstComponents, 0, srcComponents.Length);
					break;
				case 1:
					if (srcComponents.Length > 3)
					{
						Array.Copy(srcComponents, 3, dstComponents, 3, srcComponents.Length - 3);
					}
					// With 8 for all three inputs, the yqc arguments are 256 + 512 + 256 - 1 =
					// 1023 here and 256 + 256 - 1 = 511 on the next two lines.
					dstComponents[0] = IntegerMath.yqc((1 << srcComponents[0]) + (2 << srcComponents[1]) + (1 << srcComponents[2]) - 1) - 2 + 1;
					dstComponents[1] = IntegerMath.yqc((1 << srcComponents[2]) + (1 << srcComponents[1]) - 1) + 1;
					dstComponents[2] = IntegerMath.yqc((1 << srcComponents[0]) + (1 << srcComponents[1]) - 1) + 1;
					break;
				case 2:
					if (srcComponents.Length > 3)
					{
						Array.Copy(srcComponents, 3, dstComponents, 3, srcComponents.Length - 3);
					}
					// Each weight triple sums to 1.0, so with equal inputs b every argument is 2^b
					// - 1; for b = 8 that is floor(256 * 1.0) - 1 = 255.
					dstComponents[0] = IntegerMath.yqc((int)Math.Floor((double)(1 << srcComponents[0]) * 0.299072 + (double)(1 << srcComponents[1]) * 0.586914 + (double)(1 << srcComponents[2]) * 0.114014) - 1) + 1;
					dstComponents[1] = IntegerMath.yqc((int)Math.Floor((double)(1 << srcComponents[0]) * 0.168701 + (double)(1 << srcComponents[1]) * 0.331299 + (double)(1 << srcComponents[2]) * 0.5) - 1) + 1;
					dstComponents[2] = IntegerMath.yqc((int)Math.Floor((double)(1 << srcComponents[0]) * 0.5 + (double)(1 << srcComponents[1]) * 0.418701 + (double)(1 << srcComponents[2]) * 0.081299) - 1) + 1;
					break;
			}
			return dstComponents;
		}

		public override int ComputeLimit(int component)
		{
			return componentBits[component];
		}

		/// <summary>
		/// Components 3 and up, mode 0 and bypass all delegate to source.MergeState; only components
		/// 0 to 2 in an active mode go through CombineState.
		/// </summary>
		public PixelFormat2 MergeState(PixelFormat2 block, int component)
		{
			if (component >= 3 || mode == 0 || bypass)
			{
				return source.MergeState(block, component);
			}
			return CombineState(block, component);
		}

		/// <summary>
		/// Dispatches on mode, so SetPrimaryOffsetAt or Normalize must have set it first.
		/// </summary>
		public PixelFormat2 CombineState(PixelFormat2 block, int component)
		{
			if (bypass)
			{
				return source.CombineState(block, component);
			}
			return mode switch
			{
				0 => source.CombineState(block, component), 
				1 => InverseReversible(block, component), 
				2 => InverseIrreversible(block, component), 
				_ => throw new ArgumentException(StringResolver.Decode(-75606930)), 
			};
		}

		/// <summary>
		/// Components from 3 up to the source's component count pass through. For components 0 to
		/// 2, the three planes are either converted now or taken from the cache that an earlier
		/// call filled.
		/// </summary>
		private PixelFormat2 InverseReversible(PixelFormat2 block, int component)
		{
			if (component >= 3 && component < __nb6b4f215f113b165ffae2c64())
			{
				return source.CombineState(block, component);
			}
			// Recomputes unless this plane is still cached and the requested rectangle lies inside
			// the cached one. For example, a cached 64x64 block at (0,0) covers a 32x32 request at
			// (32,32) but not one at (40,40), since 64 < 72.
			if (outputData[component] == null || cachedBlock.arfx > block.arfx || cachedBlock.arfy > block.arfy || cachedBlock.arfx + cachedBlock.stride < block.arfx + block.stride || cachedBlock.arfy + cachedBlock.arga < block.arfy + block.arga)
			{
				int width = block.stride;
				int height = block.arga;
				outputData[component] = (int[])block.GetValue();
				// The caller's array is reused as the output plane only when its length equals
				// width * height.
				if (outputData[component] == null || outputData[component].Length != height * width)
				{
					outputData[component] = new int[height * width];
					block.SetValue(outputData[component]);
				}
				outputData[(component + 1) % 3] = new int[outputData[component].Length];
				outputData[(component + 2) % 3] = new int[outputData[component].Length];
				if (blockA == null || blockA.GetKind() != 3)
				{
					blockA = new IntMatrix();
				}
				if (blockB == null || blockB.GetKind() != 3)
				{
					blockB = new IntMatrix();
				}
				if (blockC == null || blockC.GetKind() != 3)
				{
					blockC = new IntMatrix();
				}
				blockA.stride = (blockB.stride = (blockC.stride = block.stride));
				blockA.arga = (blockB.arga = (blockC.arga = block.arga));
				blockA.arfx = (blockB.arfx = (blockC.arfx = block.arfx));
				blockA.arfy = (blockB.arfy = (blockC.arfy = block.arfy));
				blockA = (IntMatrix)source.CombineState(blockA, 0);
				int[] data0 = (int[])blockA.GetValue();
				blockB = (IntMatrix)source.CombineState(blockB, 1);
				int[] data1 = (int[])blockB.GetValue();
				blockC = (IntMatrix)source.CombineState(blockC, 2);
				int[] data2 = (int[])blockC.GetValue();
				block.argd = blockA.argd || blockB.argd || blockC.argd;
				block.argb = 0;
				block.bytesPerPixel = width;
				cachedBlock.argd = block.argd;
				cachedBlock.arfx = block.arfx;
				cachedBlock.arfy = block.arfy;
				cachedBlock.stride = block.stride;
				cachedBlock.arga = block.arga;
				int outIndex = width * height - 1;
				// Indices start at each source block's last sample, which is argb plus (height -
				// 1) rows of bytesPerPixel plus width - 1; the loops then walk backward.
				int index0 = blockA.argb + (height - 1) * blockA.bytesPerPixel + width - 1;
				int index1 = blockB.argb + (height - 1) * blockB.bytesPerPixel + width - 1;
				int index2 = blockC.argb + (height - 1) * blockC.bytesPerPixel + width - 1;
				int row = height;
				while (--row >= 0)
				{
					int rowStart = outIndex - width;
					while (outIndex > rowStart)
					{
						// Middle = Y0 - ((Y1 + Y2) >> 2), then plane 0 = Y2 + middle and plane 2 =
						// Y1 + middle. For inputs 100, 8 and -4 this gives 95, 99 and 107; the
						// arithmetic shift floors negative sums (-5 >> 2 = -2).
						outputData[1][outIndex] = data0[index0] - (data1[index1] + data2[index2] >> 2);
						outputData[0][outIndex] = data2[index2] + outputData[1][outIndex];
						outputData[2][outIndex] = data1[index1] + outputData[1][outIndex];
						outIndex--;
						index0--;
						index1--;
						index2--;
					}
					// Skips row padding: with bytesPerPixel 10 and width 8, the index moves 8 back
					// in the loop and 2 more here, landing on the previous row's last sample.
					index0 -= blockA.bytesPerPixel - width;
					index1 -= blockB.bytesPerPixel - width;
					index2 -= blockC.bytesPerPixel - width;
				}
				// The requested plane now lives in block, so its slot is cleared; only the other
				// two stay cached.
				outputData[component] = null;
			}
			else
			{
				if (component < 0 || component >= 3)
				{
					throw new ArgumentException();
				}
				block.SetValue(outputData[component]);
				block.argd = cachedBlock.argd;
				// Points block into the cached plane. For a cache at (0,0) with stride 64 and a
				// request at (32,16), argb = 16 * 64 + 32 = 1056 and the scan width is 64.
				block.argb = (block.arfy - cachedBlock.arfy) * cachedBlock.stride + block.arfx - cachedBlock.arfx;
				block.bytesPerPixel = cachedBlock.stride;
				outputData[component] = null;
			}
			return block;
		}

		/// <summary>
		/// Uses the same caching scheme on FloatGrid blocks. Components from 3 up to the source
		/// count are truncated from floats into this block's int array.
		/// </summary>
		private PixelFormat2 InverseIrreversible(PixelFormat2 block, int component)
		{
			if (component >= 3 && component < __nb6b4f215f113b165ffae2c64())
			{
				int width = block.stride;
				int height = block.arga;
				int[] outData = (int[])block.GetValue();
				if (outData == null)
				{
					outData = new int[height * width];
					block.SetValue(outData);
				}
				FloatGrid sourceBlock = new FloatGrid(block.arfx, block.arfy, width, height);
				source.CombineState(sourceBlock, component);
				float[] sourceData = (float[])sourceBlock.GetValue();
				int outIndex = width * height - 1;
				int sourceIndex = sourceBlock.argb + (height - 1) * sourceBlock.bytesPerPixel + width - 1;
				int row = height;
				while (--row >= 0)
				{
					int rowStart = outIndex - width;
					while (outIndex > rowStart)
					{
						outData[outIndex] = (int)sourceData[sourceIndex];
						outIndex--;
						sourceIndex--;
					}
					sourceIndex -= sourceBlock.bytesPerPixel - width;
				}
				block.argd = sourceBlock.argd;
				block.argb = 0;
				block.bytesPerPixel = width;
			}
			else if (outputData[component] == null || cachedBlock.arfx > block.arfx || cachedBlock.arfy > block.arfy || cachedBlock.arfx + cachedBlock.stride < block.arfx + block.stride || cachedBlock.arfy + cachedBlock.arga < block.arfy + block.arga)
			{
				int width2 = block.stride;
				int height2 = block.arga;
				outputData[component] = (int[])block.GetValue();
				if (outputData[component] == null || outputData[component].Length != width2 * height2)
				{
					outputData[component] = new int[height2 * width2];
					block.SetValue(outputData[component]);
				}
				outputData[(component + 1) % 3] = new int[outputData[component].Length];
				outputData[(component + 2) % 3] = new int[outputData[component].Length];
				if (blockA == null || blockA.GetKind() != 4)
				{
					blockA = new FloatGrid();
				}
				if (blockC == null || blockC.GetKind() != 4)
				{
					blockC = new FloatGrid();
				}
				if (blockB == null || blockB.GetKind() != 4)
				{
					blockB = new FloatGrid();
				}
				blockB.stride = (blockC.stride = (blockA.stride = block.stride));
				blockB.arga = (blockC.arga = (blockA.arga = block.arga));
				blockB.arfx = (blockC.arfx = (blockA.arfx = block.arfx));
				blockB.arfy = (blockC.arfy = (blockA.arfy = block.arfy));
				blockA = (FloatGrid)source.CombineState(blockA, 0);
				float[] luma = (float[])blockA.GetValue();
				blockC = (FloatGrid)source.CombineState(blockC, 1);
				float[] chromaBlue = (float[])blockC.GetValue();
				blockB = (FloatGrid)source.CombineState(blockB, 2);
				float[] chromaRed = (float[])blockB.GetValue();
				block.argd = blockA.argd || blockB.argd || blockC.argd;
				block.argb = 0;
				block.bytesPerPixel = width2;
				cachedBlock.argd = block.argd;
				cachedBlock.arfx = block.arfx;
				cachedBlock.arfy = block.arfy;
				cachedBlock.stride = block.stride;
				cachedBlock.arga = block.arga;
				int outIndex2 = width2 * height2 - 1;
				int lumaIndex = blockA.argb + (height2 - 1) * blockA.bytesPerPixel + width2 - 1;
				int blueIndex = blockC.argb + (height2 - 1) * blockC.bytesPerPixel + width2 - 1;
				int redIndex = blockB.argb + (height2 - 1) * blockB.bytesPerPixel + width2 - 1;
				int row2 = height2;
				while (--row2 >= 0)
				{
					int rowStart2 = outIndex2 - width2;
					while (outIndex2 > rowStart2)
					{
						// Adding 0.5 before the truncating cast rounds non-negative results. For
						// luma 100, chromaBlue 0 and chromaRed 10, the outputs are 114 (114.52),
						// 93 (93.36) and 100 (100.5).
						outputData[0][outIndex2] = (int)(luma[lumaIndex] + 1.402f * chromaRed[redIndex] + 0.5f);
						outputData[1][outIndex2] = (int)(luma[lumaIndex] - 0.34413f * chromaBlue[blueIndex] - 0.71414f * chromaRed[redIndex] + 0.5f);
						outputData[2][outIndex2] = (int)(luma[lumaIndex] + 1.772f * chromaBlue[blueIndex] + 0.5f);
						outIndex2--;
						lumaIndex--;
						blueIndex--;
						redIndex--;
					}
					lumaIndex -= blockA.bytesPerPixel - width2;
					blueIndex -= blockC.bytesPerPixel - width2;
					redIndex -= blockB.bytesPerPixel - width2;
				}
				outputData[component] = null;
			}
			else
			{
				if (component < 0 || component > 3)
				{
					throw new ArgumentException();
				}
				block.SetValue(outputData[component]);
				block.argd = cachedBlock.argd;
				block.argb = (block.arfy - cachedBlock.arfy) * cachedBlock.stride + block.arfx - cachedBlock.arfx;
				block.bytesPerPixel = cachedBlock.stride;
				outputData[component] = null;
			}
			return block;
		}

		/// <summary>
		/// Re-picks mode for the new Capacity() value: a row value of 0 gives mode 0. Otherwise up
		/// to three components are tested with IsEmptyCell; all three true gives mode 1, none gives
		/// mode 2, and a mix throws.
		/// </summary>
		public override void SetPrimaryOffsetAt(int arg1, int arg2)
		{
			((IBounds)source).SetPrimaryOffsetAt(arg1, arg2);
			currentValue = Capacity();
			if ((int)transformSpec.GetRowValue(currentValue) == 0)
			{
				mode = 0;
				return;
			}
			int num = ((((IBounds)source).__nb6b4f215f113b165ffae2c64() > 3) ? 3 : ((IBounds)source).__nb6b4f215f113b165ffae2c64());
			int num2 = 0;
			for (int i = 0; i < num; i++)
			{
				num2 += ((componentSpec.IsEmptyCell(currentValue, i) != false) ? 1 : 0);
			}
			if (num2 == 3)
			{
				mode = 1;
			}
			else if (num2 == 0)
			{
				mode = 2;
			}
			else
			{
				throw new ArgumentException(StringResolver.Decode(-75526737) + currentValue.ToString());
			}
		}

		/// <summary>
		/// Same mode selection as SetPrimaryOffsetAt, run after source.Normalize.
		/// </summary>
		public override void Normalize()
		{
			source.Normalize();
			currentValue = Capacity();
			if ((int)transformSpec.GetRowValue(currentValue) == 0)
			{
				mode = 0;
				return;
			}
			int num = ((((IBounds)source).__nb6b4f215f113b165ffae2c64() > 3) ? 3 : ((IBounds)source).__nb6b4f215f113b165ffae2c64());
			int num2 = 0;
			for (int i = 0; i < num; i++)
			{
				num2 += ((componentSpec.IsEmptyCell(currentValue, i) != false) ? 1 : 0);
			}
			if (num2 == 3)
			{
				mode = 1;
			}
			else if (num2 == 0)
			{
				mode = 2;
			}
			else
			{
				throw new ArgumentException(StringResolver.Decode(-75526737) + currentValue.ToString());
			}
		}
	}
