/*
 * Converts between a byte and an eight-entry bit array, least significant bit first: ToBits(6)
 * gives {0,1,1,0,0,0,0,0}, and FromBits on its first three entries sums 0*1 + 1*2 + 1*4 = 6.
 */
using System.Runtime.CompilerServices;

internal static class BitUtility
{

	internal static bool TestBit(int value, byte bit)
	{
		return (value & (1 << bit)) != 0;
	}

	internal static byte[] ToBits(byte value)
	{
		byte[] array = new byte[8];
		int num = 0;
		do
		{
			array[num] = (byte)(value % 2);
			value /= 2;
			num++;
		}
		while (num != 8);
		return array;
	}

	internal static byte FromBits(byte[] bits, int offset, int count)
	{
		byte b = 0;
		int num = 1;
		int num2 = count - 1;
		for (int i = 0; i <= num2; i++)
		{
			b += (byte)(bits[offset + i] * num);
			num *= 2;
		}
		return b;
	}
}
