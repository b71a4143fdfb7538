/*
 * Interprets Type 1 and Type 2 (CFF) glyph charstrings as a small stack machine and builds a
 * System.Drawing GraphicsPath from their outline operators. RunCharString walks the bytes and
 * pushes the numbers decoded by ReadNumber onto operandStack. It hands each operator to a helper
 * that advances currentX/currentY by relative operands and calls MoveTo, LineTo or CurveTo. Those
 * three pass each point through transformMatrix and append it to currentPath; each MoveTo shelves
 * a non-empty path in finishedPaths, and getPath merges the shelved paths at the end. Subroutine
 * calls are run by splicing the subroutine bytes into the buffer in place.
 */
using System;
using System.Drawing.Drawing2D;
using System.Collections;
using System.Drawing;
using System.Collections.Generic;

/// <summary>
/// Instances are reused: ComposeAccentedChar calls RunCharString recursively on the same object, so
/// both runs share the operand stack, the pen position and the path fields.
/// </summary>
internal sealed class CharStringPathBuilder
{
	private System.IO.MemoryStream dataStream;

	/// <summary>
	/// Length of the fresh operand stack allocated at the start of each Type 2 run.
	/// </summary>
	private int stackSize = 100;

	// subroutines may be nested at most 10 deep
	private const int MaxSubrNesting = 10;

	/// <summary>
	/// Operand stack. stackCount is the number of live entries, and each operator reads from index
	/// argIndex upward before the dispatcher clears the count.
	/// </summary>
	private double[] operandStack = new double[100];

	/// <summary>
	/// Selects Type 2 behaviour: byte 255 is read as 16.16 fixed point, each run starts with an
	/// empty stack and pathStarted set, and the Type 1 flex-by-callsubr check is turned off.
	/// </summary>
	public bool UseFixedPointNumbers = false;

	private PageCountRecorder[] recorders;

	private int stackCount;
	/// <summary>
	/// Offset into operandStack of the next operand for the current operator; it is set to 0 before
	/// each operator and moved past an optional leading width.
	/// </summary>
	private int argIndex = 0;
	/// <summary>
	/// Number of stem hints seen so far; SkipHintMask uses it to work out how many mask bytes to
	/// skip.
	/// </summary>
	private int hintCount = 0;

	/// <summary>
	/// Scratch control points: six floats during a normal run, and sixteen once UpdateFlexState
	/// enters flex mode, so that flexPointCount can index up to 15.
	/// </summary>
	private float[] curvePoints;

	/// <summary>
	/// Drawing operators are ignored until this is set by hsbw, by sbw or by the start of a Type 2
	/// run.
	/// </summary>
	private bool pathStarted = false;
	private double charWidth = -1;
	/// <summary>
	/// Start of the current subpath, which FlushPendingPoint draws back to; -1 in pendingX means
	/// there is no pending start.
	/// </summary>
	private double pendingX = -1;
	private double pendingY = -1;
	/// <summary>
	/// Pen position in untransformed charstring units; currentPoint holds the same position after
	/// toMatrixOutcome.
	/// </summary>
	private double currentX = 0;
	private double currentY = 0;
	/// <summary>
	/// Number of coordinates stored in curvePoints while flex mode collects moveto points.
	/// </summary>
	private int flexPointCount = 0;
	private GraphicsPath currentPath = null;

	/// <summary>
	/// Subpaths closed off by MoveTo, waiting for getPath to merge them into currentPath.
	/// </summary>
	private List<GraphicsPath> finishedPaths = new List<GraphicsPath>();
	private PointF currentPoint = new PointF();
	private DpiConverter dpiConverter = new DpiConverter();
	/// <summary>
	/// Charstrings and subroutines, looked up by name; subroutine keys are a prefix followed by the
	/// biased index.
	/// </summary>
	internal Dictionary<string, byte[]> charStringData = new Dictionary<string, byte[]>();
	internal Dictionary<int, string> nameTable = null;
	/// <summary>
	/// When true, RunCharString does not call ReadNumber and only reads the value already at the
	/// top of the stack.
	/// </summary>
	internal bool numbersPreDecoded = false;
	/// <summary>
	/// Six font matrix values handed to AffineTransform for every drawn point; the default is a
	/// uniform 0.001 scale with no offset.
	/// </summary>
	internal double[] transformMatrix = new double[] { 0.001, 0, 0, 0.001, 0, 0 };
	/// <summary>
	/// Added to every subroutine index before lookup, for both local and global calls.
	/// </summary>
	public int subrBias = 0;

	public CharStringPathBuilder(Dictionary<string, byte[]> asubrDictionary, bool abCoolType)
	{
		this.charStringData = asubrDictionary;
		this.UseFixedPointNumbers = abCoolType;
	}

	/// <summary>
	/// Same as the other constructor, but also sets subrBias, the offset added to each subroutine
	/// index.
	/// </summary>
	public CharStringPathBuilder(Dictionary<string, byte[]> asubrDictionary, int globalBias, bool abCoolType)
	{
		this.charStringData = asubrDictionary;
		this.UseFixedPointNumbers = abCoolType;
		this.subrBias = globalBias;
	}

	#region ----- Implementation details -----
	/// <summary>
	/// Characters for the sixteen nibble values of a real-number operand, indexed by nibble.
	/// </summary>
	private static string nibbleChars = StringResolver.Decode(-75943306);

	/// <summary>
	/// Decodes the number that starts at b0[i0], stores it in stack[nStack] and returns the offset
	/// just past it. Bytes below 28, and byte 31, are operators: for them the value stored is 0 and
	/// i0 is returned unchanged.
	/// </summary>
	public int ReadNumber(byte[] b0, int i0, double[] stack, int nStack)
	{
		int b0_0 = (int)b0[i0 + 0];
		double result = 0;
		if (!(b0_0 < 28 || b0_0 == 31))
		{
			// Signed 16-bit big-endian value. The bytes 0xFF 0xFE give 65534, which is above
			// 0x8000, so 65536 - 65534 = 2 and the result is -2.
			if (b0_0 == 28)
			{
				result = (double)((b0[i0 + 1] << 8) + b0[i0 + 2]);
				if (result > (double)((int)0x8000))
				{
					result = (double)((int)0x10000) - result;
					result = -result;
				}
				// skip past the number
				i0 += 3;
			}
			else if (b0_0 == 0xFF)
			{
				// In Type 2 fonts, this is a fixed point number!
				if (UseFixedPointNumbers == true)
				{
					// 16.16 fixed point: the high word is signed and the low word is a fraction.
					// For -1.5 the bytes are FF FE 80 00: integerPart 65534 becomes the magnitude
					// 2, the negative branch gives 2 - 0.5 = 1.5, and the sign flip below yields
					// -1.5.
					int integerPart = (b0[i0 + 1] << 8) + b0[i0 + 2];
					if (integerPart > (int)0x8000)
					{
						integerPart = (int)0x10000 - integerPart;
					}
					double shortDouble = (double)integerPart;
					double longDouble = (double)((b0[i0 + 3] << 8) + b0[i0 + 4]);
					result = ((sbyte)b0[i0 + 1] < 0) ? shortDouble - (longDouble / 65536.00) : shortDouble + (longDouble / 65536.00);

					if ((sbyte)b0[i0 + 1] < 0)
					{
						result = -result;
					}
				}
				else
				{
					// Type 1 reading: a 32-bit big-endian integer. The int shifts wrap, so a high
					// byte of 0x80 or above gives a negative value.
					result = (double)((b0[i0 + 1] << 24) + (b0[i0 + 2] << 16) + (b0[i0 + 3] << 8) + b0[i0 + 4]);
				}
				// skip past the number
				i0 += 5;
			}
			else if (b0_0 == 29)
			{
				// Byte 29 is likewise a signed 32-bit big-endian integer in the next four bytes.
				result = (double)((b0[i0 + 1] << 24) + (b0[i0 + 2] << 16) + (b0[i0 + 3] << 8) + b0[i0 + 4]);
				// skip past the number
				i0 += 5;
			}
			else if (b0_0 == 30)
			{
				// Real number: each byte holds two nibbles, and each nibble is mapped through
				// nibbleChars. Nibble 0xC is followed by an added '-', nibble 15 ends the number,
				// and the text is capped at 64 characters before Double.Parse reads it.
				char[] nibbles = new char[65];
				i0++;				// skip past the 30
				int nNibble = 0;
				while (nNibble < 64)
				{
					// The byte holding the terminating nibble is still consumed, so i0 ends just
					// past it.
					byte by = b0[i0++];
					int nib = (int)(by >> 4);
					int nib2 = (int)(by & 0x0F);
					if (nib == 15)
						break;
					nibbles[nNibble++] = nibbleChars[nib];
					if (nNibble == 64)
						break;
					if (nib == 0xC)
						nibbles[nNibble++] = '-';
					if ((nNibble == 64) || (nib2 == 15))
						break;
					nibbles[nNibble++] = nibbleChars[nib2];
					if (nNibble == 64)
						break;
					if (nib2 == 0xC)
						nibbles[nNibble++] = '-';
				}

				result = Double.Parse(new string(nibbles, 0, nNibble));
			}
			else if (b0_0 < 247)
			{
				// The one-byte form 32..246 covers -107..107; for example, 139 gives 0.
				result = (double)(b0_0 - 139);
				i0 += 1;
			}
			else if (b0_0 < 251)
			{
				// Two-byte positive form: bytes 247, 0 give 108, and bytes 250, 255 give 1131.
				result = (double)((b0_0 - 247) * 256 + b0[i0 + 1] + 108);
				i0 += 2;
			}
			else
			{
				// Two-byte negative form: bytes 251, 0 give -108, and bytes 254, 255 give -1131.
				result = (double)(-(b0_0 - 251) * 256 - b0[i0 + 1] - 108);
				i0 += 2;
			}
		}

		// store the value on the stack
		stack[nStack] = result;
		return i0;
	}

	/// <summary>
	/// sbw: reads the top three operands. It takes charWidth from the third from the top, y from
	/// the second and x from the top, makes that point both the pen and the subpath start, enables
	/// drawing, and returns the y value as the caller's width.
	/// </summary>
	private double ApplySideBearingWidth()
	{
		currentY = operandStack[stackCount - 2];
		currentX = operandStack[stackCount - 1];
		pendingX = currentX;
		pendingY = currentY;
		pathStarted = true;

		charWidth = operandStack[stackCount - 3];

		return currentY;
	}

	/// <summary>
	/// Drives flex mode and returns the new mode flag. In flex mode, with fourteen collected
	/// coordinates and c equal to 0, it leaves the mode and draws two curves from the first twelve
	/// stored coordinates. Out of flex mode, a c from 0 to 2 enters the mode with a cleared count
	/// and a sixteen-float buffer. Any other combination returns b unchanged.
	/// </summary>
	private bool UpdateFlexState(int a, bool b, int c)
	{
		if (b && (flexPointCount == 14) && (c == 0))
		{
			b = false;

			for (int epsilon = 0; epsilon < 12; epsilon += 6)
				CurveTo(new string[] { curvePoints[epsilon].ToString(), curvePoints[epsilon + 1].ToString(), curvePoints[epsilon + 2].ToString(), curvePoints[epsilon + 3].ToString(), curvePoints[epsilon + 4].ToString(), curvePoints[epsilon + 5].ToString() });
		}
		else if (!b)
		{
			if ((c >= 0) && (c <= 2))
			{
				b = true;
				flexPointCount = 0;
				curvePoints = new float[16];
			}
		}

		return b;
	}

	private void SkipOperator(int a, int b)
	{
	}

	/// <summary>
	/// flex1: operands 0..9 are five delta pairs and operand 10 is the last delta. The summed
	/// deltas decide the dominant axis; the final point moves along that axis by operand 10 and
	/// goes back to the start coordinate on the other axis. For example, pairs that sum to (300,
	/// 20) reset y to starty and add operand 10 to x.
	/// </summary>
	private void Flex1()
	{
		int i;
		// We need to calculate if it is nearer horizontal or not, to determine which coordinate to lock.
		double endx = 0, endy = 0;
		double startx = currentX;
		double starty = currentY;

		for (i = 0; i < 10; i += 2)
		{
			endx += operandStack[i];
			endy += operandStack[i + 1];
		}

		bool isNearer = System.Math.Abs(endx) > System.Math.Abs(endy);

		for (i = 0; i < 6; i += 2)
		{
			currentX += operandStack[i];
			currentY += operandStack[i + 1];
			curvePoints[i] = (float)currentX;
			curvePoints[i + 1] = (float)currentY;
		}
		CurveTo(new string[] { curvePoints[0].ToString(), curvePoints[1].ToString(), curvePoints[2].ToString(), curvePoints[3].ToString(), curvePoints[4].ToString(), curvePoints[5].ToString() });

		for (i = 0; i < 4; i += 2)
		{
			currentX += operandStack[i + 6];
			currentY += operandStack[i + 7];
			curvePoints[i] = (float)currentX;
			curvePoints[i + 1] = (float)currentY;
		}
		if (isNearer)
		{
			currentX += operandStack[10];
			currentY = starty;
		}
		else
		{
			currentX = startx;
			currentY += operandStack[10];
		}
		curvePoints[4] = (float)currentX;
		curvePoints[5] = (float)currentY;
		CurveTo(new string[] { curvePoints[0].ToString(), curvePoints[1].ToString(), curvePoints[2].ToString(), curvePoints[3].ToString(), curvePoints[4].ToString(), curvePoints[5].ToString() });
	}

	/// <summary>
	/// flex: two curves of three delta pairs each, from operands 0..11, with every control point
	/// relative to the one before it; operand 12 is not read.
	/// </summary>
	private void Flex()
	{
		for (int j = 0; j < 12; j = j + 6)
		{
			for (int i = 0; i < 6; i += 2)
			{
				currentX += operandStack[j + i];
				currentY += operandStack[j + i + 1];
				curvePoints[i] = (float)currentX;
				curvePoints[i + 1] = (float)currentY;
			}
			CurveTo(new string[] { curvePoints[0].ToString(), curvePoints[1].ToString(), curvePoints[2].ToString(), curvePoints[3].ToString(), curvePoints[4].ToString(), curvePoints[5].ToString() });
		}
	}

	/// <summary>
	/// hflex: seven operands, all of them x deltas except operand 2, which is the only y delta. The
	/// second curve subtracts operand 2 again, so both curves end at the starting y; with operand 2
	/// = 40 the middle point rises by 40 and the end comes back down by 40.
	/// </summary>
	private void HFlex()
	{
		currentX += operandStack[0];
		curvePoints[0] = (float)currentX;
		curvePoints[1] = (float)currentY;

		currentX += operandStack[1];
		currentY += operandStack[2];
		curvePoints[2] = (float)currentX;
		curvePoints[3] = (float)currentY;

		currentX += operandStack[3];
		curvePoints[4] = (float)currentX;
		curvePoints[5] = (float)currentY;
		CurveTo(new string[] { curvePoints[0].ToString(), curvePoints[1].ToString(), curvePoints[2].ToString(), curvePoints[3].ToString(), curvePoints[4].ToString(), curvePoints[5].ToString() });

		currentX += operandStack[4];
		curvePoints[0] = (float)currentX;
		curvePoints[1] = (float)currentY;

		currentX += operandStack[5];
		currentY -= operandStack[2];
		curvePoints[2] = (float)currentX;
		curvePoints[3] = (float)currentY;

		currentX += operandStack[6];
		curvePoints[4] = (float)currentX;
		curvePoints[5] = (float)currentY;
		CurveTo(new string[] { curvePoints[0].ToString(), curvePoints[1].ToString(), curvePoints[2].ToString(), curvePoints[3].ToString(), curvePoints[4].ToString(), curvePoints[5].ToString() });
	}

	/// <summary>
	/// hflex1: nine operands. The first curve uses the y deltas in operands 1 and 3, the second
	/// adds operand 7, and the last point subtracts the sum of 1, 3 and 7 so that it ends at the
	/// starting y. For example, values 10, 5 and -3 make that final subtraction 12.
	/// </summary>
	private void HFlex1()
	{
		currentX += operandStack[0];
		currentY += operandStack[1];
		curvePoints[0] = (float)currentX;
		curvePoints[1] = (float)currentY;

		currentX += operandStack[2];
		currentY += operandStack[3];
		curvePoints[2] = (float)currentX;
		curvePoints[3] = (float)currentY;

		currentX += operandStack[4];
		curvePoints[4] = (float)currentX;
		curvePoints[5] = (float)currentY;
		CurveTo(new string[] { curvePoints[0].ToString(), curvePoints[1].ToString(), curvePoints[2].ToString(), curvePoints[3].ToString(), curvePoints[4].ToString(), curvePoints[5].ToString() });

		currentX += operandStack[5];
		curvePoints[0] = (float)currentX;
		curvePoints[1] = (float)currentY;

		currentX += operandStack[6];
		currentY += operandStack[7];
		curvePoints[2] = (float)currentX;
		curvePoints[3] = (float)currentY;

		currentX += operandStack[8];
		currentY -= operandStack[1] + operandStack[3] + operandStack[7];
		curvePoints[4] = (float)currentX;
		curvePoints[5] = (float)currentY;
		CurveTo(new string[] { curvePoints[0].ToString(), curvePoints[1].ToString(), curvePoints[2].ToString(), curvePoints[3].ToString(), curvePoints[4].ToString(), curvePoints[5].ToString() });
	}

	void NoOp()
	{
	}
	#endregion ----- Implementation details -----
	#region ----- Type 2 hint operators -----

	/// <summary>
	/// div: replaces the top two operands with their quotient. For example, the stack 10, 4 becomes
	/// 2.5, and stackCount falls from 2 to 1.
	/// </summary>
	private void Divide()
	{
		double n2 = operandStack[stackCount - 2];
		double n1 = operandStack[stackCount - 1];
		double num = n2 / n1;

		if (stackCount > 0)
			stackCount--;
		operandStack[stackCount - 1] = num;
	}

	/// <summary>
	/// vmoveto: when abH marks the first stack-clearing operator and two operands are present, the
	/// first operand is the glyph width and is skipped. The new position also becomes the subpath
	/// start used by FlushPendingPoint.
	/// </summary>
	private void VMoveTo(bool abH)
	{
		if (abH && stackCount == 2)
			argIndex++;

		double dy2 = operandStack[argIndex];
		currentY += dy2;
		MoveTo(new string[] { currentX.ToString(), currentY.ToString() });
		pendingX = currentX;
		pendingY = currentY;
	}

	/// <summary>
	/// rlineto: draws stackCount / 2 lines, each from a delta pair added to the current point; an
	/// odd last operand is not read.
	/// </summary>
	private void RLineTo()
	{
		int c = (stackCount / 2);
		while (c > 0)
		{
			double delx = operandStack[argIndex + 0];
			double dely = operandStack[argIndex + 1];
			currentX += delx;
			currentY += dely;
			LineTo(new string[] { currentX.ToString(), currentY.ToString() });
			argIndex += 2;
			c--;
		}
	}

	/// <summary>
	/// hlineto (6) starts with an x delta and vlineto (7) with a y delta, then each further operand
	/// switches axis. Operands are read from index 0 whatever argIndex holds. For example, 6 with
	/// 10, 20, 30 draws to (+10,0), then (+10,+20), then (+40,+20).
	/// </summary>
	private void AlternatingLineTo(int operand)
	{
		bool isHLINETO = (operand == 6 ? true : false);

		for (int i = 0; i < stackCount; i++)
		{
			if (isHLINETO)
			{
				currentX += operandStack[i];		// H
			}
			else
			{
				currentY += operandStack[i];		// V
			}
			LineTo(new string[] { currentX.ToString(), currentY.ToString() });

			isHLINETO = !isHLINETO;
		}
	}

	/// <summary>
	/// rrcurveto: draws stackCount / 6 curves, each from three delta pairs chained from the
	/// previous point, so the second control point is relative to the first control point, not to
	/// the start.
	/// </summary>
	private void RRCurveTo()
	{
		for (int g = stackCount / 6; g > 0; --g)
		{
			float[] TJ = new float[6];

			currentX += operandStack[argIndex + 0];
			currentY += operandStack[argIndex + 1];
			TJ[0] = (float)currentX;
			TJ[1] = (float)currentY;

			currentX += operandStack[argIndex + 2];
			currentY += operandStack[argIndex + 3];
			TJ[2] = (float)currentX;
			TJ[3] = (float)currentY;

			currentX += operandStack[argIndex + 4];
			currentY += operandStack[argIndex + 5];
			TJ[4] = (float)currentX;
			TJ[5] = (float)currentY;
			CurveTo(new string[] { TJ[0].ToString(), TJ[1].ToString(), TJ[2].ToString(), TJ[3].ToString(), TJ[4].ToString(), TJ[5].ToString() });

			argIndex += 6;
		}
	}

	/// <summary>
	/// Builds an accented glyph from four operands: an offset pair, then two codes that
	/// GetNameByIndex maps to names. The glyph named by operand 2 is drawn at the origin, and the
	/// one named by operand 3 at the offset from the pen position at the time of this call. The
	/// offset is captured first because the nested RunCharString reuses operandStack, argIndex and
	/// the pen fields.
	/// </summary>
	private void ComposeAccentedChar(int nGlyphs)
	{
		float dx1 = (float)(currentX + operandStack[argIndex + 0]);
		float dy1 = (float)(currentY + operandStack[argIndex + 1]);

		string str1 = GetNameByIndex((int)operandStack[argIndex + 2]);
		string str2 = GetNameByIndex((int)operandStack[argIndex + 3]);
		currentX = 0;
		currentY = 0;
		RunCharString(str1, nGlyphs, null);

		// Closes the first glyph's last subpath before the pen jumps to the offset.
		FlushPendingPoint();

		currentX = dx1;
		currentY = dy1;
		RunCharString(str2, nGlyphs, null);
	}

	/// <summary>
	/// rcurveline: draws (stackCount - 2) / 6 curves followed by one line. With 8 operands that is
	/// one curve from operands 0..5 and one line by operands 6 and 7.
	/// </summary>
	private void RCurveLine()
	{
		// RCURVELINE
		int i;
		for (i = (stackCount - 2) / 6; i > 0; i--)
		{
			float[] TJ = new float[6];

			currentX += operandStack[argIndex + 0];
			currentY += operandStack[argIndex + 1];
			TJ[0] = (float)currentX;
			TJ[1] = (float)currentY;

			currentX += operandStack[argIndex + 2];
			currentY += operandStack[argIndex + 3];
			TJ[2] = (float)currentX;
			TJ[3] = (float)currentY;

			currentX += operandStack[argIndex + 4];
			currentY += operandStack[argIndex + 5];
			TJ[4] = (float)currentX;
			TJ[5] = (float)currentY;
			CurveTo(new string[] { TJ[0].ToString(), TJ[1].ToString(), TJ[2].ToString(), TJ[3].ToString(), TJ[4].ToString(), TJ[5].ToString() });

			argIndex += 6;
		}

		currentX += operandStack[argIndex + 0];
		currentY += operandStack[argIndex + 1];
		LineTo(new string[] { currentX.ToString(), currentY.ToString() });
		argIndex += 2;
	}

	/// <summary>
	/// Drops the top operand without going below zero; stackCount is the only record of how high
	/// the stack is.
	/// </summary>
	private void Pop()
	{
		if (stackCount > 0)
			stackCount--;
	}

	/// <summary>
	/// hsbw: adds the side bearing in operand 0 to x, starts a subpath at the same y value MoveTo
	/// receives at the start of RunCharString, and then enables drawing. The width operand is not
	/// read, and no subpath start is recorded for FlushPendingPoint.
	/// </summary>
	private void HorizontalSideBearing()
	{
		currentX += operandStack[0];
		MoveTo(new string[] { currentX.ToString(), StringResolver.Decode(-75684773) });
		pathStarted = true;
	}
	#endregion ----- Type 2 hint operators -----

	#region ---- various implementation details -----
	/// <summary>
	/// Draws a line from the current point back to the subpath start recorded by the moveto
	/// helpers, then clears that start. A second call before another moveto therefore draws
	/// nothing.
	/// </summary>
	private void FlushPendingPoint()
	{
		if (pendingX != -1)
			LineTo(new string[] { pendingX.ToString(), pendingY.ToString() });
		pendingX = -1;
	}

	/// <summary>
	/// hintmask/cntrmask: stems given just before this operator, without a separate hint operator,
	/// are counted first. Then one mask byte is skipped for every eight hints, rounding up, so 10
	/// hints skip 2 bytes. Returns the offset of the next instruction.
	/// </summary>
	private int SkipHintMask(int i, int previousOperator)
	{
		hintCount += (stackCount / 2);

		int n;
		n = hintCount;
		while (n > 0)
		{
			i++;
			n -= 8;
		}

		return i;
	}

	/// <summary>
	/// hmoveto: works like VMoveTo but along x; with abH set and two operands, the leading width is
	/// skipped.
	/// </summary>
	private void HMoveTo(bool abH)
	{
		if (abH && stackCount == 2)
			argIndex++;

		double delx = operandStack[argIndex];
		currentX += delx;
		MoveTo(new string[] { currentX.ToString(), currentY.ToString() });
		pendingX = currentX;
		pendingY = currentY;
	}

	/// <summary>
	/// rmoveto: the width check looks for three operands because the move itself needs two.
	/// </summary>
	private void RMoveTo(bool abH)
	{
		if (abH && stackCount == 3)
			argIndex++;

		double dely, delx;

		dely = operandStack[argIndex + 1];
		currentY += dely;
		delx = operandStack[argIndex + 0];
		currentX += delx;
		MoveTo(new string[] { currentX.ToString(), currentY.ToString() });
		pendingX = currentX;
		pendingY = currentY;
	}

	/// <summary>
	/// vhcurveto (30) starts with a vertical tangent and hvcurveto (31) with a horizontal one; each
	/// four-operand group switches the starting axis. When exactly one operand remains after a
	/// group, it becomes the last curve's final delta on the other axis. For example, 31 with five
	/// operands does x += op0 for the first control point, adds (op1, op2), then does y += op3 and
	/// x += op4.
	/// </summary>
	private void AlternatingCurveTo(int operand)
	{
		bool abH = (operand == 31);

		while (stackCount >= 4)
		{
			// Subtracting first lets the check for a single leftover operand see what remains
			// after this group.
			stackCount -= 4;

			if (abH)
			{
				currentX += operandStack[argIndex + 0];
			}
			else
			{
				currentY += operandStack[argIndex + 0];
			}

			curvePoints[0] = (float)currentX;
			curvePoints[1] = (float)currentY;

			currentX += operandStack[argIndex + 1];
			currentY += operandStack[argIndex + 2];
			curvePoints[2] = (float)currentX;
			curvePoints[3] = (float)currentY;

			if (abH)
			{
				currentY += operandStack[argIndex + 3];
				if (stackCount == 1)
					currentX += operandStack[argIndex + 4];
			}
			else
			{
				currentX += operandStack[argIndex + 3];
				if (stackCount == 1)
					currentY += operandStack[argIndex + 4];
			}

			curvePoints[4] = (float)currentX;
			curvePoints[5] = (float)currentY;
			CurveTo(new string[] { curvePoints[0].ToString(), curvePoints[1].ToString(), curvePoints[2].ToString(), curvePoints[3].ToString(), curvePoints[4].ToString(), curvePoints[5].ToString() });

			argIndex += 4;
			abH = !abH;
		}
	}

	/// <summary>
	/// vvcurveto (26) sets abH and moves y at both ends of each four-operand group, while hhcurveto
	/// (27) moves x there; the middle pair is always a full delta. An odd operand count means a
	/// leading operand that offsets the first control point on the other axis.
	/// </summary>
	private void ParallelCurveTo(int operand)
	{
		bool abH = (operand == 26 ? true : false);

		if ((stackCount & 1) == 1)		// odd number of arguments, first one is important
		{
			if (abH)
				currentX += operandStack[0];
			else
				currentY += operandStack[0];
			argIndex++;
		}

		while (argIndex < stackCount)
		{
			if (abH)
			{
				currentY += operandStack[argIndex + 0];
			}
			else
			{
				currentX += operandStack[argIndex + 0];
			}

			curvePoints[0] = (float)currentX;
			curvePoints[1] = (float)currentY;

			currentX += operandStack[argIndex + 1];
			currentY += operandStack[argIndex + 2];
			curvePoints[2] = (float)currentX;
			curvePoints[3] = (float)currentY;

			if (abH)
			{
				currentY += operandStack[argIndex + 3];
			}
			else
			{
				currentX += operandStack[argIndex + 3];
			}
			curvePoints[4] = (float)currentX;
			curvePoints[5] = (float)currentY;

			argIndex += 4;
			CurveTo(new string[] { curvePoints[0].ToString(), curvePoints[1].ToString(), curvePoints[2].ToString(), curvePoints[3].ToString(), curvePoints[4].ToString(), curvePoints[5].ToString() });
		}
	}

	/// <summary>
	/// rlinecurve: draws (stackCount - 6) / 2 lines followed by one curve from the last six
	/// operands, so 10 operands draw two lines and a curve.
	/// </summary>
	private void RLineCurve()
	{
		// RLINECURVE
		int e;
		for (e = (stackCount - 6) >> 1; e > 0; --e)
		{
			currentX += operandStack[argIndex + 0];
			currentY += operandStack[argIndex + 1];
			LineTo(new string[] { currentX.ToString(), currentY.ToString() });
			argIndex += 2;
		}
		float[] TJ = new float[6];

		currentX += operandStack[argIndex + 0];
		currentY += operandStack[argIndex + 1];
		TJ[0] = (float)currentX;
		TJ[1] = (float)currentY;

		currentX += operandStack[argIndex + 2];
		currentY += operandStack[argIndex + 3];
		TJ[2] = (float)currentX;
		TJ[3] = (float)currentY;

		currentX += operandStack[argIndex + 4];
		currentY += operandStack[argIndex + 5];
		TJ[4] = (float)currentX;
		TJ[5] = (float)currentY;
		CurveTo(new string[] { TJ[0].ToString(), TJ[1].ToString(), TJ[2].ToString(), TJ[3].ToString(), TJ[4].ToString(), TJ[5].ToString() });

		argIndex += 6;
	}

	/// <summary>
	/// endchar: five operands mean a leading width, which is dropped. Four remaining operands ask
	/// for an accented composition; otherwise the last subpath is closed. Returns endOffset
	/// unchanged.
	/// </summary>
	private int EndChar(int nGlyphs, int endOffset)
	{
		if (stackCount == 5)		// odd number of arguments, first one is important
		{
			stackCount--;
			argIndex++;
		}

		if (stackCount == 4)
			ComposeAccentedChar(nGlyphs);
		else
			FlushPendingPoint();
		return endOffset;
	}

	#endregion ---- various implementation details -----
	#region ----- CFF charstring execution engine -----

	/// <summary>
	/// Runs the charstring stored under name a, with a default name used when a is null, and
	/// returns the accumulated path. When d is given, it replaces nameTable for later accent
	/// lookups. The first MoveTo starts a fresh subpath and shelves any non-empty path left from an
	/// earlier run, so getPath merges that path into this result. The dictionary indexer throws if
	/// a is not a key.
	/// </summary>
	internal object RunCharString(string a, int nGlyphs, Dictionary<int, string> d)
	{
		int b1Prev;
		int i0 = 0;
		int n;
		double an;
		bool selBlock;
		int CharOffset;
		int operatorsExecuted;

		if (d != null)
			nameTable = d;

		if (a == null && a == null)
		{
			a = StringResolver.Decode(-75514211);
		}
		MoveTo(new string[] { StringResolver.Decode(-75684773), StringResolver.Decode(-75684773) });

		byte[] bytes;
		bytes = charStringData[a];

		// initialize the stack-based machine
		if (bytes != null)
		{
			CharOffset = 0;
			int i;
			i = 0;
			int charOffsetMax = bytes.Length;
			n = 0;
			argIndex = 0;
			hintCount = 0;
			double minY = 999999d;
			double maxY;
			maxY = 0d;
			double width = 1000;
			selBlock = false;
			bool start = true;
			operatorsExecuted = -1;
			// End offsets of the spliced subroutine bodies, innermost last; the list's length is
			// the current nesting depth, which is checked against MaxSubrNesting.
			List<int> subrEnds = new List<int>();

			// Six floats are enough outside flex mode; UpdateFlexState enlarges the buffer when
			// flex starts.
			curvePoints = new float[6];
			charWidth = 100000;

			if (UseFixedPointNumbers == true)
			{
				operandStack = new double[stackSize];
				stackCount = 0;
				pathStarted = true;
			}

			while (i0 < charOffsetMax)		// for each operator
			{
				// Once the read position passes a subroutine's end, that level no longer counts
				// toward the nesting limit.
				while (subrEnds.Count > 0 && i0 >= subrEnds[subrEnds.Count - 1])
					subrEnds.RemoveAt(subrEnds.Count - 1);

				int b0 = bytes[i0];
				// Byte 28 is below 32 but starts a number, so it is tested separately from the
				// operator range.
				if (b0 > 31 || b0 == 28)
				{
					CharOffset = i0;
					if (numbersPreDecoded == false)
						i0 = ReadNumber(bytes, i0, operandStack, stackCount);
					// n keeps the last pushed number truncated to int; callsubr uses it as the
					// subroutine index and the flex logic uses it as its selector.
					n = (int)operandStack[stackCount];
					stackCount++;
				}
				else
				{
					operatorsExecuted++;
					// b1Prev holds the previous operator, which tells a callsubr that directly
					// follows a return apart from flex calls.
					b1Prev = i;
					i = bytes[i0]; i0++;			// get the operator

					argIndex = 0;	// initialize argument counter for this operator

					if (i == 12)
					{			 		// escaped operator
						i = bytes[i0]; i0++;				// get the operator

						// sbw is handled even before pathStarted is set, because sbw is what sets
						// it.
						if (i == 7)
						{
							width = ApplySideBearingWidth();
							stackCount = 0;
						}
						else if (pathStarted == true)
						{
							switch (i)
							{
								// Escape 16 passes the last pushed number to the flex state
								// machine.
								case 16:
									selBlock = UpdateFlexState(b1Prev, selBlock, n);
									stackCount = 0;
									break;
								case 33:
									NoOp();
									stackCount = 0;
									break;
								case 34:
									HFlex();
									stackCount = 0;
									break;
								case 35:
									Flex();
									stackCount = 0;
									break;
								case 36:
									HFlex1();
									stackCount = 0;
									break;
								case 37:
									Flex1();
									stackCount = 0;
									break;
								case 6:
									SkipOperator(nGlyphs, argIndex);
									stackCount = 0;
									break;
								// div and pop work on the stack itself, so they leave the rest of
								// it in place, unlike the other escapes.
								case 12:
									Divide();
									break;
								case 17:
									Pop();
									break;
								case 0:
									stackCount = 0;
									break;
								default:
									stackCount = 0;
									break;
							}
						}
					}
					else if (i == 13)
					{
						// hsbw
						HorizontalSideBearing();
						stackCount = 0;
					}
					else if (pathStarted == true && i != 0)
					{
						// Stem hints are only counted, at two operands per stem, so that hintmask
						// knows how long its mask is.
						if (i == 1 | i == 3 | i == 18 | i == 23)
						{
							hintCount += (stackCount / 2);
							stackCount = 0;
						}
						else
						{
							if (i == 4)
							{
								// In flex mode the moveto operators only record their point in
								// curvePoints; nothing is drawn until UpdateFlexState or a flex
								// operator emits the curves.
								if (selBlock)
								{
									double dy = operandStack[argIndex + 0];
									currentY += dy;

									curvePoints[flexPointCount] = (float)currentX;
									flexPointCount++;
									curvePoints[flexPointCount] = (float)currentY;
									flexPointCount++;
								}
								else
								{
									VMoveTo(start);
								}
								stackCount = 0;
							}
							else if (i == 5) // RLINETO
							{
								RLineTo();
								stackCount = 0;			// reset the stack
							}
							else if (i == 6 || i == 7) // starts with H or starts with V
							{
								AlternatingLineTo(i);
								stackCount = 0;
							}
							else if (i == 8) // RRCURVETO
							{
								RRCurveTo();
								stackCount = 0;
							}
							else if (i == 9) // CLOSEPATH
							{
								FlushPendingPoint();
								stackCount = 0;
							}
							else if (i == 10 || i == 29)
							{
								// Type 1 flex: a callsubr with index 0..2, more than five operands
								// and no return just before it is treated as a flex step instead
								// of a real call.
								if (!UseFixedPointNumbers && i == 10 && n >= 0 && n <= 2 && b1Prev != 11 && stackCount > 5)
								{
									selBlock = UpdateFlexState(b1Prev, selBlock, n);
									stackCount = 0;
								}
								else
								{
									int alpha = 0, betta = 0;
									// Local (10) and global (29) calls use the same bias; for
									// example, bias 107 with a pushed -107 looks up index 0.
									alpha = betta = subrBias;
									if (i == 10) n += alpha;
									else n += betta;
									byte[] TJ;
									TJ = null;
									if (i == 10)
										TJ = charStringData[StringResolver.Decode(-75517439) + n.ToString()];
									else
										TJ = charStringData[StringResolver.Decode(-75517454) + n.ToString()];
									// Splices the subroutine over the index number and the call
									// operator. The buffer becomes the bytes before CharOffset,
									// then the subroutine, then the bytes after the operator, and
									// i0 restarts at CharOffset. The length arithmetic counts
									// those two items as two bytes. For example, with length 50,
									// CharOffset 20, i0 22 and a 10-byte subroutine, the new
									// length is 58, the subroutine sits at 20..29 and the rest at
									// 30..57.
									if (TJ != null && subrEnds.Count < MaxSubrNesting)
									{
										int extlen = TJ.Length;
										int oldlen = bytes.Length;
										int newlen = (extlen + oldlen) - 2;
										charOffsetMax = charOffsetMax + extlen - 2;

										// The ends of outer subroutines lie after the insertion
										// point, so each one shifts by the net growth.
										for (int k = 0; k < subrEnds.Count; k++)
											subrEnds[k] += extlen - 2;
										subrEnds.Add(CharOffset + extlen);

										byte[] newbytes = new byte[newlen];
										Array.Copy(bytes, 0, newbytes, 0, CharOffset);
										Array.Copy(TJ, 0, newbytes, CharOffset, extlen);
										Array.Copy(bytes, i0, newbytes, CharOffset + extlen, oldlen - i0);
										bytes = newbytes;
										i0 = CharOffset;
										// Pops the index, which the spliced body no longer needs.
										if (stackCount > 0)
											stackCount--;
									}
									else if (TJ != null)
									{
										// At the nesting limit the call is skipped and only its
										// index is popped.
										if (stackCount > 0)
											stackCount--;
									}
								}
							}
							else if (i == 11)
							{
								// return: the subroutine was spliced in place, so there is nothing to do
							}
							else if (i == 14) // ENDCHAR
							{
								i0 = EndChar(nGlyphs, charOffsetMax);
								stackCount = 0;
								// Moving past the end stops the loop, even inside a spliced
								// subroutine.
								i0 = charOffsetMax + 1;
							}
							else if (i == 16)
							{
								stackCount = 0;
							}
							else if (i == 19 | i == 20)
							{
								i0 = SkipHintMask(i0, b1Prev);
								stackCount = 0;
							}
							else if (i == 21) // RMOVETO
							{
								if (selBlock)
								{
									an = operandStack[argIndex + 1];
									currentY += an;
									an = operandStack[argIndex + 0];
									currentX += an;

									curvePoints[flexPointCount] = (float)currentX;
									flexPointCount++;
									curvePoints[flexPointCount] = (float)currentY;
									flexPointCount++;
								}
								else
								{
									RMoveTo(start);
								}
								stackCount = 0;
							}
							else if (i == 22) // HMOVETO
							{
								if (selBlock)
								{
									double dx = operandStack[argIndex + 0];
									currentX += dx;

									curvePoints[flexPointCount] = (float)currentX;
									flexPointCount++;
									curvePoints[flexPointCount] = (float)currentY;
									flexPointCount++;
								}
								else
								{
									HMoveTo(start);
								}
								stackCount = 0;
							}
							else if (i == 24) // RCURVELINE
							{
								RCurveLine();
								stackCount = 0;
							}
							else if (i == 25) // RLINECURVE
							{
								RLineCurve();
								stackCount = 0;
							}
							else if (i == 26 || i == 27)
							{
								ParallelCurveTo(i);
								stackCount = 0;
							}
							else if (i == 30 || i == 31)
							{
								AlternatingCurveTo(i);
								stackCount = 0;
							}
						}
					}

					if (minY > currentY)
						minY = currentY;
					if (maxY < currentY)
						maxY = currentY;

					// start stays true until an operator other than hintmask or a subroutine call
					// runs, so only the first stack-clearing operator looks for a leading width.
					switch (i)
					{
						case 19:
							break;
						case 29:
							break;
						default:
							if (i != 10)
								start = false;
							break;
					}
				}
			}
			if (width > charWidth)
				minY = width - charWidth;
			if (maxY < width)
				minY = 0;
			else
			{
				float myDefaultWidth = (float)(maxY - (width - minY));
				if (myDefaultWidth < 0)
				{
					if (width - maxY <= myDefaultWidth)
						minY = myDefaultWidth;
					else
						minY -= myDefaultWidth;
				}
				else
				{
					minY = 0;
				}
				if (minY < 0)
					minY = 0;
			}
		}

		return getPath(StringResolver.Decode(-75943400));
	}

	/// <summary>
	/// Merges every shelved subpath into currentPath, closing each subpath's figures first, and
	/// then clears the shelf. If adding a subpath fails, currentPath is replaced by a new path
	/// holding only that subpath. Returns null only if MoveTo has never run.
	/// </summary>
	private GraphicsPath getPath(string windingMode)
	{

		if (currentPath != null)
		{
			if (finishedPaths.Count > 0)
			{
				foreach (GraphicsPath item in finishedPaths)
				{
					GraphicsPath path = item;
					try
					{
						if (currentPath == null)
							currentPath = new GraphicsPath();

						if (path != null && path.PointCount > 0)
						{
							path.CloseAllFigures();
							currentPath.AddPath(path, true);
						}
					}
					catch
					{
						if (path != null && path.PointCount > 0)
						{
							currentPath = new GraphicsPath();
							currentPath.AddPath(path, true);
						}
					}

				}
				finishedPaths.Clear();
			}

			if (windingMode == StringResolver.Decode(-75501221))
				currentPath.FillMode = FillMode.Winding;
			else
				currentPath.FillMode = FillMode.Alternate;
		}
		return currentPath;
	}

	/// <summary>
	/// Adds a straight segment from currentPoint, which is already transformed, to the end point
	/// after it is parsed and transformed; that end point becomes the new currentPoint.
	/// </summary>
	private void LineTo(string[] args)
	{
		PointF P0 = new PointF();
		P0.X = float.Parse(args[0]);
		P0.Y = float.Parse(args[1]);
		P0 = toMatrixOutcome(P0);
		currentPath.AddLine(currentPoint, P0);
		currentPoint = P0;
	}

	/// <summary>
	/// A new transform is built from transformMatrix for each point, so changes to the matrix apply
	/// from the next drawn point on.
	/// </summary>
	private PointF toMatrixOutcome(PointF ptf)
	{
		AffineTransform mat = new AffineTransform(transformMatrix[0], transformMatrix[1], transformMatrix[2], transformMatrix[3], transformMatrix[4], transformMatrix[5]);
		mat.ScaleAndTransform(100, -100, 0, 0);
		ptf = (PointF)mat.TransformPoint((PointD)ptf);
		return ptf;
	}

	/// <summary>
	/// Adds a cubic Bézier from currentPoint through the three parsed and transformed points; the
	/// end point becomes currentPoint.
	/// </summary>
	private void CurveTo(string[] args)
	{
		PointF P0 = new PointF(currentPoint.X, currentPoint.Y);
		PointF P1 = new PointF(float.Parse(args[0]), float.Parse(args[1]));
		PointF P2 = new PointF(float.Parse(args[2]), float.Parse(args[3]));
		PointF P3 = new PointF(float.Parse(args[4]), float.Parse(args[5]));
		P1 = toMatrixOutcome(P1);
		P2 = toMatrixOutcome(P2);
		P3 = toMatrixOutcome(P3);
		currentPath.AddBezier(P0, P1, P2, P3);
		currentPoint = P3;
	}

	/// <summary>
	/// Bézier whose first control point coincides with the start; the second control point and the
	/// end come from the four arguments.
	/// </summary>
	private void CurveToFromCurrent(string[] args)
	{
		PointF P0 = new PointF(currentPoint.X, currentPoint.Y);
		PointF P1 = new PointF(currentPoint.X, currentPoint.Y);
		PointF P2 = new PointF(float.Parse(args[0]), float.Parse(args[1]));
		PointF P3 = new PointF(float.Parse(args[2]), float.Parse(args[3]));
		P2 = toMatrixOutcome(P2);
		P3 = toMatrixOutcome(P3);
		currentPath.AddBezier(P0, P1, P2, P3);
		currentPoint = P3;
	}

	/// <summary>
	/// Bézier whose second control point coincides with the end; the first control point comes from
	/// arguments 0-1 and the end from arguments 2-3.
	/// </summary>
	private void CurveToEnd(string[] args)
	{
		PointF P0 = new PointF(currentPoint.X, currentPoint.Y);
		PointF P1 = new PointF(float.Parse(args[0]), float.Parse(args[1]));
		PointF P2 = new PointF(float.Parse(args[2]), float.Parse(args[3]));
		PointF P3 = new PointF(float.Parse(args[2]), float.Parse(args[3]));
		P1 = toMatrixOutcome(P1);
		P2 = toMatrixOutcome(P2);
		P3 = toMatrixOutcome(P3);
		currentPath.AddBezier(P0, P1, P2, P3);
		currentPoint = P3;
	}

	/// <summary>
	/// Starts a new subpath: a non-empty currentPath is shelved in finishedPaths for getPath, and
	/// otherwise it is replaced by an empty path. The pen moves to the transformed point without
	/// drawing.
	/// </summary>
	private void MoveTo(string[] args)
	{
		try
		{
			if (currentPath != null && currentPath.PointCount > 0)
			{
				finishedPaths.Add(currentPath);
				currentPath = new GraphicsPath();
			}
			else
			{
				currentPath = new GraphicsPath();
			}
		}
		catch
		{
			currentPath = new GraphicsPath();
		}
		currentPoint = new PointF(float.Parse(args[0]), float.Parse(args[1]));
		currentPoint = toMatrixOutcome(currentPoint);
	}

	/// <summary>
	/// Maps a code to a charstring name through nameTable, which must first be supplied through
	/// RunCharString's d argument.
	/// </summary>
	public string GetNameByIndex(int items)
	{
		return nameTable[items];
	}
	#endregion ----- Type 2 (CFF) charstring execution engine -----


}

/// <summary>
/// Compares two strings by ordinal character value; if either object is not a string, the two
/// compare as equal.
/// </summary>
internal sealed class OrdinalStringComparer : IComparer
{
	public int Compare(Object x, Object y)
	{
		string s1 = x as string;
		string s2 = y as string;

		if (s1 != null && s2 != null)
			return String.CompareOrdinal(s1, s2);
		return 0;
	}
}
