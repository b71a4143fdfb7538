/// <summary>
/// Wraps a byte array as a hash key without copying it. The hash is computed once as result * 31 +
/// each unsigned byte, so {1, 2} gives 1, then 33. Equals compares hashes first, then the array
/// contents.
/// </summary>
sealed class ByteArrayKey {
	private readonly byte[] data;
	private readonly int hash;
	internal ByteArrayKey(byte[] data) { this.data = data; hash = ComputeHash(data); }
	public override bool Equals(object obj) { if (!(obj is ByteArrayKey)) { return false; } if (GetHashCode() != obj.GetHashCode()) { return false; } return DataHelper.ArrayEquals<byte>(data, ((ByteArrayKey) obj).data); }
	public override int GetHashCode() { return hash; }
	private static int ComputeHash(byte[] data) { int result = 0; for (int length = data.Length, i = 0; i < length; i++) { result = result * 31 + (data[i] & 0xff); } return result; }
}
