/*
 * Holds a list of StatusRegister entries and turns them into two points for a pair of 16-bit
 * inputs. ComputeBounds asks each register for a delta and, depending on its four flags, adds it
 * to, replaces, or uses it as a lower limit on the X or Y of the first or second point. ReadFrom
 * and ReadElements fill the list from two record layouts, and WriteTo stores the count followed by
 * each register.
 */
using Microsoft.Extensions.Logging;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Select.Pdf
{
	internal sealed class ValueRuleSet : NativeHandleBase
	{
		private List<StatusRegister> registers;

		internal override uint GetHandle()
		{
			return KeyTable.afds;
		}

		/// <summary>
		/// For each register, the first flag selects the first point and otherwise the second; the
		/// second flag makes the delta a lower limit; the third flag selects Y over X; for
		/// non-limits the fourth flag replaces instead of adding. Later entries overwrite earlier
		/// limits and replacements. For example, X deltas 5 and 3 with an X limit of 10 give X =
		/// 10.
		/// </summary>
		public ReferencePair ComputeBounds(ushort first, ushort second)
		{
			double firstX = 0.0;
			double secondX = 0.0;
			double firstY = 0.0;
			double secondY = 0.0;
			short? firstXLimit = null;
			short? firstYLimit = null;
			short? secondXLimit = null;
			short? secondYLimit = null;
			foreach (StatusRegister register in registers)
			{
				short delta = register.ComputeDelta(first, second);
				if (register.IsFirstFlagSet())
				{
					if (register.IsSecondFlagSet())
					{
						if (register.IsThirdFlagSet())
						{
							firstYLimit = delta;
						}
						else
						{
							firstXLimit = delta;
						}
					}
					else if (register.IsThirdFlagSet())
					{
						if (register.IsFourthFlagSet())
						{
							firstY = delta;
						}
						else
						{
							firstY += (double)delta;
						}
					}
					else if (register.IsFourthFlagSet())
					{
						firstX = delta;
					}
					else
					{
						firstX += (double)delta;
					}
					continue;
				}
				if (register.IsSecondFlagSet())
				{
					if (register.IsThirdFlagSet())
					{
						secondYLimit = delta;
					}
					else
					{
						secondXLimit = delta;
					}
					continue;
				}
				if (register.IsThirdFlagSet())
				{
					if (register.IsFourthFlagSet())
					{
						secondY = delta;
					}
					else
					{
						secondY += (double)delta;
					}
				}
				else if (register.IsFourthFlagSet())
				{
					secondX = delta;
				}
				else
				{
					secondX += (double)delta;
				}
			}
			// Limits only raise a coordinate, and they are applied after every register has been
			// processed.
			if (firstXLimit.HasValue && firstXLimit > firstX)
			{
				firstX = firstXLimit.Value;
			}
			if (firstYLimit.HasValue && firstYLimit > firstY)
			{
				firstY = firstYLimit.Value;
			}
			if (secondXLimit.HasValue && secondXLimit > secondX)
			{
				secondX = secondXLimit.Value;
			}
			if (secondYLimit.HasValue && secondYLimit > secondY)
			{
				secondY = secondYLimit.Value;
			}
			ReferencePair pair = new ReferencePair();
			pair.FirstSlot(new PointD(firstX, firstY));
			pair.SecondSlot(new PointD(secondX, secondY));
			return pair;
		}

		public override void ReadFrom(BinaryPacketReader reader)
		{
			// A leading 16-bit value is read and not kept; registers that Read returns as null are
			// dropped.
			reader.ReadUInt16();
			ushort count = reader.ReadUInt16();
			registers = new List<StatusRegister>(count);
			for (int i = 0; i < count; i++)
			{
				StatusRegister register = StatusRegister.Read(GetOwner(), reader);
				if (register != null)
				{
					registers.Add(register);
				}
			}
		}

		internal override void WriteTo(BinarySerializer writer)
		{
			// A null list is written as a count of 0.
			if (registers != null)
			{
				writer.WriteUInt16((ushort)registers.Count);
				for (int i = 0; i < registers.Count; i++)
				{
					registers[i].WriteTo(writer);
				}
			}
			else
			{
				writer.WriteUInt16(0);
			}
		}

		internal override void ReadElements(BinaryPacketReader reader)
		{
			ushort count = reader.ReadUInt16();
			registers = new List<StatusRegister>(count);
			if (count <= 0)
			{
				return;
			}
			for (int i = 0; i < count; i++)
			{
				// Unlike ReadFrom, this layout has no leading value and each entry is added
				// without a null check.
				registers.Add(StatusRegister.ReadLeaf(GetOwner(), reader));
			}
		}
	}
}
