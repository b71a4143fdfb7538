	/// <summary>
	/// Holds one byte and compares by that byte alone: equality, == and the hash all rest on it,
	/// and two null references compare equal. SplitNibbles expands a byte with BitUtility.ToBits
	/// and returns two pairs, index 0 built from the four bits starting at position 4 and index 1
	/// from those starting at position 0.
	/// </summary>
	internal sealed class NibblePair {

		private readonly byte m_Tpacked;

		public NibblePair(byte packed)
		{
			this.m_Tpacked = packed;
		}

		public static NibblePair[] SplitNibbles(byte combined)
		{
			byte[] temp = BitUtility.ToBits(combined);

			var ret = new [] { null, new NibblePair(BitUtility.FromBits(temp, 0, 4)) };

			ret[0] = new NibblePair(BitUtility.FromBits(temp, 4, 4));

			return ret;
		}

		public static bool operator==(NibblePair lhs, NibblePair rhs)
		{
			if ((object) lhs == null)
				return (object) rhs == null;
			else
				return lhs.Equals(rhs);
		}

		public static bool operator!=(NibblePair lhs, NibblePair rhs)
		{
			return !(lhs == rhs);
		}

		public override bool Equals(object rhs)
		{
			NibblePair theOther = rhs as NibblePair;

			if (theOther != null)
				return this.m_Tpacked == theOther.m_Tpacked;
			else
				return false;
		}

		public override int GetHashCode()
		{
			int ret = 391;

			byte temp = this.m_Tpacked;

			ret += temp.GetHashCode();

			return ret;
		}

		public override string ToString()
		{
			string format = "T: {0}";

			string ret = string.Format(format, this.m_Tpacked);

			return ret;
		}
	}
