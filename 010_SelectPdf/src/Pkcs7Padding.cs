/*
 * Pads byte arrays to whole 8-byte blocks with bytes equal to the pad count, optionally to at
 * least 40 bytes, and removes and checks such padding. Unpad visits every byte with masks instead
 * of stopping at the first mismatch, and it reports any problem through a single exception.
 */
using System;
/**
 * A padder that fills the message up to whole 8-byte blocks with bytes
 * holding the number of padding bytes.
 */
sealed class Pkcs7Padding
{
	/**
	 * Add padding to the message to make it a whole number of blocks,
	 * at least 40 bytes long.
	 *
	 * @param in input array containing the block to which padding
	 *        is to be appended.
	 * @return the padded block.
	 */
	public static byte[] Pad(byte[] isIn)
	{
		return PadToBlockSize(isIn, true);
	}
	/**
	 * Add padding to the message to make it a whole number of blocks.
	 * @param in input array containing the block to which padding is to be appended.
	 * @param constantBlockSize set to true if a minimum block size of 40 bytes should
	 * be applied.
	 * @return the padded block.
	 */
	public static byte[] PadToBlockSize(byte[] @in, bool constantBlockSize)
	{
		int blockCount;
		int inputLength = @in.Length;
		// At least one byte is always added: 13 bytes become 16 with three 0x03 bytes, and 16
		// become 24 with eight 0x08 bytes. With the 40-byte minimum, 13 bytes become 40, with 27
		// pad bytes.
		blockCount = ((inputLength >> 3) + 1) << 3;
		if(constantBlockSize){
			blockCount = Math.Max(40, blockCount);
		}
		int delta = blockCount - inputLength;
		byte[] @out = new byte[blockCount];
		Array.Copy(@in, 0, @out, 0,inputLength);
		for (int i = inputLength; i < blockCount; i++) {
			@out[i] = (byte)delta;
		}
		return @out;
	}

	/**
	 * Remove padding from a padded block.
	 *
	 * @param block a padded block.
	 * @return the message.
	 * @throws PipelineException
	 *             if the padding is corrupt.
	 */
	public static byte[] Unpad(byte[] isIn)
	{
				int blockSize = isIn.Length;
				byte paddingValue = isIn[blockSize - 1];
				int valueToDetect = (int) paddingValue;
				int paddingLength = valueToDetect;
				int outLen = (blockSize - paddingLength);
				int isCorrupt = 0;
				int checkLen = outLen - 1;
				for (int i = 0; i < blockSize; i++) {
					// mask is all ones only for i at or past outLen, so only the trailing pad
					// bytes are compared; for 16 bytes ending in 0x03 these are indexes 13 to 15.
					int mask = ((checkLen - i) >> 31);
					isCorrupt |= (paddingValue ^ isIn[i]) & mask;
				}

				// a block size that isn't a multiple of 8 means a corrupt pad block.
				isCorrupt |= blockSize & 7;

				// blocks longer than 40 bytes are treated as corrupt.
				isCorrupt |= ((40 - blockSize) >> 31);

				// a zero pad value, or one longer than the block, means a corrupt pad block.
				isCorrupt |= ((paddingLength - 1) | outLen) >> 31;

				if (isCorrupt != 0)
				{
					throw new PipelineException(StringTable.qdu(-1703237127));
				}

				byte[] @out = new byte[outLen];
				Array.Copy(isIn, 0, @out, 0, outLen);
				return @out;
	}

}
