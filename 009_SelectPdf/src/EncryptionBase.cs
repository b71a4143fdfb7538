/*
 * Base for key derivation: subclasses create keys from a password, a password and revision, or a
 * length, and Initialize stores copies of the owner and user key bytes along with the revision.
 */
using System;

internal abstract class EncryptionBase
{
	internal abstract ByteSource2 CreateKeyFromPassword(string password, int length);

	internal abstract ByteSource2 CreateKeyFromPasswordAndRevision(string password, int length, int revision);

	internal abstract ByteSource2 CreateKeyFromLength(int length);

	internal virtual void Initialize(byte[] ownerKeyBytes, byte[] userKeyBytes, int revisionNumber)
	{
		if (ownerKeyBytes == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75935846));
		}
		if (userKeyBytes == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75935855));
		}
		this.ownerKey = ByteUtilities.CloneBytes(ownerKeyBytes);
		this.userKey = ByteUtilities.CloneBytes(userKeyBytes);
		this.revision = revisionNumber;
	}
	internal static byte[] ToBigEndianUnicodeBytes(char[] chars, bool padEmpty)
	{
		if (chars == null || chars.Length < 1)
		{
			return new byte[(padEmpty ? 2 : 0)];
		}

		// Sizes the array one char larger than the input, leaving two trailing zero bytes.
		// Example: two chars give 6 bytes; a null or empty input gives 2 zero bytes with padEmpty,
		// or none without it.
		byte[] array = new byte[(chars.Length + 1) * 2];
		System.Text.Encoding.BigEndianUnicode.GetBytes(chars, 0, chars.Length, array, 0);
		return array;
	}

	protected byte[] ownerKey;

	protected byte[] userKey;

	protected int revision;
}
