/*
 * Parses a Type 1 font program in two passes. Parse reads the clear-text lines for the subroutine
 * list, the lenIV value and a six-number font matrix, then passes the whole byte array to
 * DecryptFont. DecryptFont finds the encrypted section after a fixed marker, decrypts it with a
 * running 16-bit key and reads lenIV again from the decrypted text. It then calls one or both
 * ReadCharStrings overloads, which cut out each named entry and pass it to DecryptCharString. The
 * char strings collect in a field shared across calls, and Parse stores them, the matrix and the
 * subroutines in Result.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;

/// <summary>
/// Reads a Type 1 font program.
/// </summary>
internal sealed class Type1FontReader
{
	#region Fields
	/// <summary>
	/// Both ReadCharStrings overloads fill this dictionary and nothing clears it, so a second parse
	/// on the same instance adds to it, and Dictionary.Add throws on a repeated name.
	/// </summary>
	private Dictionary<string, byte[]> charStrings = new Dictionary<string, byte[]>();
	internal Dictionary<int, string> Subroutines = new Dictionary<int, string>();
	internal double[] fontMatrix = new double[6];
	internal bool HasFontMatrix = false;
	/// <summary>
	/// Number of leading plain bytes that DecryptCharString drops from each entry. A value read
	/// from the decrypted text replaces one read from the clear text.
	/// </summary>
	private int lenIV = 4;  // encryption length
	internal ModelData Result = new ModelData();
	#endregion

	#region Constructor
	public Type1FontReader()
	{

	}

	#endregion

	#region Methods

	public void Reset()
	{

	}

	/// <summary>
	/// Reads lines until one starts with the terminating prefix. Each matching line is split on two
	/// separators: the second token is the number, or the part after '#' when there is one, and the
	/// third token is stored under it. Lines with fewer than three tokens are skipped. A repeated
	/// number makes Add throw, and a non-numeric one makes Int32.Parse throw.
	/// </summary>
	private void ReadSubroutines(StreamReader inputStream)
	{
		string data;

		int k;
		string[] strs1;

		while ((data = inputStream.ReadLine()) != null)
		{
			data = data.Trim();

			if (data.StartsWith(StringResolver.Decode(-75633752)))
				break;

			k = 0;
			if (data.StartsWith(StringResolver.Decode(-75517252)))
			{

				if (data.Contains(StringResolver.Decode(-75671065)))
				{
					strs1 = data.Split(new string[] { StringResolver.Decode(-75665965), StringResolver.Decode(-75671065) }, StringSplitOptions.RemoveEmptyEntries);
					if (strs1.Length >= 3)
					{
						k++;
						string t = strs1[k];
						int index = t.IndexOf('#');
						int seqNo;
						if (index == -1)
							seqNo = Int32.Parse(t);
						else
						{
							seqNo = Int32.Parse(t.Substring(index + 1));
						}

						k++;
						string type = strs1[k];
						this.Subroutines.Add(seqNo, type);
					}
				}
			}
		}
	}

	/// <summary>
	/// Reads the font program and returns the collected data.
	/// </summary>
	/// <param name="cmp">The font program</param>
	internal ModelData Parse(byte[] cmp)
	{
		string data;

		int j;

		MemoryStream mSt = new MemoryStream(cmp);
		StreamReader sr = new StreamReader(mSt);
		while ((data = sr.ReadLine()) != null)
		{
			if (data.StartsWith(StringResolver.Decode(-75517366)))
			{
				// Passes the same reader, so the subroutine lines are consumed there and this loop
				// resumes after the line that ended them.
				ReadSubroutines(sr);
			}
			else if (data.StartsWith(StringResolver.Decode(-75517360)))
			{
				string[] parts = data.Split(new string[] { StringResolver.Decode(-75665965) }, StringSplitOptions.RemoveEmptyEntries);
				// Takes the second token after the split, so the line must hold at least two
				// tokens.
				lenIV = Convert.ToInt32(parts[1]);
			}
			else if (data.IndexOf(StringResolver.Decode(-75517331)) != -1)
			{
				string len = string.Empty;
				// The matrix text is taken between square brackets, or between braces when the
				// line has no square bracket.
				int temp = data.IndexOf('[');
				int temp1;
				if (temp != -1)
				{
					temp1 = data.IndexOf(']');
					len = data.Substring(temp + 1, temp1 - (temp + 1));
				}
				else
				{
					temp = data.IndexOf('{');
					if (temp != -1)
					{
						temp1 = data.IndexOf('}');
						len = data.Substring(temp + 1, temp1 - (temp + 1));
					}
				}
				string[] strarr = len.Split(new string[] { StringResolver.Decode(-75665965) }, StringSplitOptions.RemoveEmptyEntries);
				if (strarr.Length == 6)
				{
					this.HasFontMatrix = true;
				}
				// The loop always reads six entries, so the bracketed text must hold at least six
				// numbers. The invariant culture makes a dot the decimal separator whatever the
				// machine settings.
				for (j = 0; j < 6; j++)
				{
					fontMatrix[j] = Convert.ToDouble(strarr[j], CultureInfo.InvariantCulture);
				}

			}
		}
		if (sr != null)
		{
			try
			{
				// Disposing the reader also closes mSt. cmp itself stays usable for the decryption
				// below.
				sr.Dispose();
			}
			catch (Exception) { }
		}
		Result.SetBlobs(DecryptFont(cmp));
		Result.SetValues(fontMatrix);
		Result.SetBlobs(Subroutines);

		return Result;
	}

	/// <summary>
	/// Decrypts the font program and extracts its char strings.
	/// </summary>
	/// <returns>a dictionary of a byte array containing the decoded char strings</returns>
	public Dictionary<string, byte[]> DecryptFont(byte[] cmp)
	{
		int iii;
		int jjj, ii, j, k;
		int startin;
		char ch;
		string data;

		int eend;
		MemoryStream mem;
		StreamReader sr;

		string sText = StringResolver.Decode(-75517325);
		string sText1 = StringResolver.Decode(-75517432);

		int index = cmp.Length;
		startin = -1;
		iii = -1;

		// Finds the first position where bytes k-3 to k match the four-byte marker. The encrypted
		// data starts just after it, past any CR or LF bytes. Setting k to index ends the search
		// at the first match.
		for (k = 4; k < index; k++)
		{
			if ((cmp[k - 3] == 0x65 && cmp[k - 2] == 0x78 && cmp[k - 1] == 0x65 && cmp[k] == 0x63))
			{
				startin = k + 1;
				while (startin < index && (cmp[startin] == 0x0A || cmp[startin] == 0x0D))
				{
					startin++;
				}
				k = index;
			}
		}
		if (startin != -1)
		{
			// Looks for the eleven-byte end marker after the encrypted data and sets iii to the
			// last byte before it, stepping back over line breaks. When no end marker is found,
			// the data runs to the end of the array.
			for (k = startin; k < (index - 10); k++)
			{
				if (cmp[k] == 0x63 && cmp[k + 1] == 0x6C && cmp[k + 2] == 0x65 && cmp[k + 3] == 0x61 && cmp[k + 4] == 0x72 && cmp[k + 5] == 0x74 && cmp[k + 6] == 0x6F && cmp[k + 7] == 0x6D && cmp[k + 8] == 0x61 && cmp[k + 9] == 0x72 && cmp[k + 10] == 0x6B)
				{
					iii = k - 1;
					while (cmp[iii] == 0x0A || cmp[iii] == 0x0D)
					{
						iii--;
					}

					k = index;
				}
			}
		}
		if (iii == -1)
		{
			iii = index;
		}
		eend = 0xD971;
		int n = 4;

		for (ii = startin; ii >= 0 && ii < index && ii < startin + n * 2; ii++)
		{
			ch = (char)cmp[ii];
			if ((ch < '0' || ch > '9') && (ch < 'A' || ch > 'F') && (ch < 'a' || ch > 'f'))
				break;
		}

		if (startin != -1 && ii == startin + n * 2)
		{
			cmp = HexToBytes(cmp, startin, iii);
			startin = 0;
			iii = cmp.Length;
		}

		mem = new MemoryStream(iii - startin);

		if (startin != -1)
		{
			for (k = startin; k < iii; k++)// decrypt all bytes between 'eexec' and 'cleartomark'
			{
				// Each plain byte is the cipher byte XORed with the key's high byte. The key then
				// advances from the cipher byte, not the plain one, so the bytes must be processed
				// in order from startin. Bytes before startin + n only advance the key and are not
				// written.
				byte temp = (byte)(cmp[k] ^ (eend >> 8));
				eend = ((cmp[k] + eend) * 0xCE6D + 0x58BF) & 0xFFFF;
				if (k >= (startin + n))
				{
					mem.WriteByte(temp);
				}
			}

			// From here on cmp holds the decrypted section, so the searches below run on plain
			// text. When no start marker was found, cmp is left as it was and mem stays empty.
			cmp = mem.ToArray();
			mem.Position = 0;
		}
		sr = new StreamReader(mem);
		// A lenIV line in the decrypted text replaces the value that DecryptCharString will use.
		while ((data = sr.ReadLine()) != null)
		{
			if (data.StartsWith(StringResolver.Decode(-75517360)))
			{
				string[] strarr = data.Split(new string[] { StringResolver.Decode(-75665965) }, StringSplitOptions.RemoveEmptyEntries);
				lenIV = Convert.ToInt32(strarr[1]);
			}
		}
		sr.Dispose();

		jjj = -1;
		iii = -1;
		// Records where the twelve-byte pattern ends (iii) and the position just after the
		// six-byte pattern (jjj). The scan stops once both have been seen, and until then a later
		// match of either pattern overwrites the earlier one.
		for (j = 0; j < cmp.Length; j++)
		{
			if (j + 11 < cmp.Length && cmp[j] == 0x2f && cmp[j + 1] == 0x43 && cmp[j + 2] == 0x68 && cmp[j + 3] == 0x61 && cmp[j + 4] == 0x72 && cmp[j + 5] == 0x53 && cmp[j + 6] == 0x74 && cmp[j + 7] == 0x72 && cmp[j + 8] == 0x69 && cmp[j + 9] == 0x6e && cmp[j + 10] == 0x67 && cmp[j + 11] == 0x73)
			{
				iii = j + 11;
			}
			else if (j + 5 < cmp.Length && cmp[j] == 0x2F && cmp[j + 1] == 0x53 && cmp[j + 2] == 0x75 && cmp[j + 3] == 0x62 && cmp[j + 4] == 0x72 && cmp[j + 5] == 0x73)
			{
				jjj = j + 6;
			}
			if (jjj > -1 && iii > -1)
			{
				break;
			}
		}


		// When both patterns are found, both overloads run, and the second one reads from jjj and
		// stops at iii. Both return the charStrings field, so the final dict holds the entries
		// from both.
		Dictionary<string, byte[]> dict = new Dictionary<string, byte[]>();
		if (iii != -1)
		{
			dict = ReadCharStrings(lenIV, cmp, iii, sText, cmp.Length, sText1);
		}
		if (jjj > -1)
		{
			dict = ReadCharStrings(lenIV, cmp, jjj, iii, sText, cmp.Length, sText1);
		}
		return dict;
	}
	/// <summary>
	/// Reads a count token, then handles up to that many entries. For each one it scans to the end
	/// of the three-byte pattern, reads a name and a byte length, skips s1 plus one byte, and
	/// decrypts that many bytes. Reaching stop ends the loop early, and running out of input
	/// returns what has been collected. Example: with a length token of 5 and a two-byte s1, mm
	/// moves three bytes past the spaces, the next five bytes are decrypted, and mm then moves 5 +
	/// s2.Length further.
	/// </summary>
	private Dictionary<string, byte[]> ReadCharStrings(int num, byte[] decwi, int mm, int stop, string s1, int le, string s2)
	{
		int len = decwi.Length;
		while (mm < len && (decwi[mm] == 0x20 || decwi[mm] == 0x0A || decwi[mm] == 0x0D))
		{
			mm++;
		}
		int n;
		StringBuilder st = new StringBuilder();
		char k;
		while (true)
		{
			if (mm >= len)
				return charStrings;
			k = (char)decwi[mm];
			if (k == ' ')
			{
				break;
			}
			else
			{
				st.Append(k);
				mm++;
			}
		}

		n = Convert.ToInt32(st.ToString());
		int t = 0;
		while (t < n)
		{
			while (mm < le)
			{
				// This check reads decwi[mm - 2], so mm must be at least 2 here.
				if ((decwi[mm - 2] == 0x64 && decwi[mm - 1] == 0x75 && decwi[mm] == 0x70) | mm == stop)
				{
					break;
				}
				else
				{
					mm++;
				}
			}

			if (mm == stop || mm + 1 >= len)
			{
				t = n;
			}
			else
			{
				while (mm + 1 < len && decwi[mm + 1] == 0x20)
				{
					mm++;
				}


				// Names from this overload are stored with the fixed prefix this builder starts
				// with.
				StringBuilder istr = new StringBuilder(StringResolver.Decode(-75517439));
				char i;
				while (true)
				{
					mm++;
					if (mm >= len)
						return charStrings;
					i = (char)decwi[mm];
					if (i == ' ')
						break;
					istr.Append(i);
				}

				st = new StringBuilder();
				while (true)
				{
					mm++;
					if (mm >= len)
						return charStrings;
					char temp = (char)decwi[mm];
					if (temp == ' ')
					{
						break;
					}
					else
					{
						st.Append(temp);
					}
				}

				int oof = Convert.ToInt32(st.ToString());
				while (mm < len && decwi[mm] == 0x20)
				{
					mm++;
				}

				mm = mm + s1.Length + 1;
				// Rejects a negative length and any entry that would run past the buffer,
				// returning what has been collected so far.
				if (oof < 0 || mm > len || oof > len - mm)
					return charStrings;
				byte[] deombj = DecryptCharString(num, mm, oof, decwi);


				charStrings.Add(istr.ToString(), deombj);

				mm = mm + oof + s2.Length;

			}

			t++;
		}


		return charStrings;
	}
	/// <summary>
	/// Reads entries that each begin with '/' followed by a name, a byte length and the encrypted
	/// bytes, up to the end of the region found by the first loop. Names are stored without the
	/// leading '/' and without any prefix.
	/// </summary>
	private Dictionary<string, byte[]> ReadCharStrings(int N, byte[] buff, int mm, string s1, int le, string s2)
	{
		int uff = buff.Length;

		// Skip over header, find first "/"
		while (mm < uff && buff[mm] != 0x2F)
		{
			mm++;
		}

		int jj = mm;
		// Moves jj to the end of the entry region, while mm stays where it is. After each '/', jj
		// skips ahead to the byte pair that closes an entry. The loop stops when fewer than three
		// bytes remain or at the three-byte end pattern when it is not preceded by '/'.
		while (mm < le)
		{
			if (jj < uff && buff[jj] == 0x2F)
			{
				jj = jj + 2;
				while (jj < uff)
				{
					if ((buff[jj - 1] == 0x7C && ((buff[jj] == 0x2d || buff[jj] == 0x30) && jj + 1 < uff && (buff[jj + 1] == 0x0A || buff[jj + 1] == 0x0D))) ||
						(buff[jj - 1] == 0x4E && buff[jj] == 0x44))
					{
						break;
					}
					jj++;
				}
			}

			if (uff - jj < 3 || (buff[jj - 1] != 0x2F && buff[jj] == 0x65 && buff[jj + 1] == 0x6E && buff[jj + 2] == 0x64))
				break;

			jj++;
		}

		while (mm <= jj)
		{
			StringBuilder istr = new StringBuilder(20);
			char i;
			while (true)
			{
				mm++;
				if (mm >= uff)
					return charStrings;
				i = (char)buff[mm];
				if (i == ' ')
					break;
				istr.Append(i);
			}

			// Skips the space after the name, so the length token starts at mm.
			mm++;

			StringBuilder si = new StringBuilder();
			while (true)
			{
				if (mm >= uff)
					return charStrings;
				char temp = (char)buff[mm];
				if (temp == ' ')
					break;
				si.Append(temp);
				mm++;
			}

			int oof = Convert.ToInt32(si.ToString());
			while (mm < uff && buff[mm] == 0x20)
			{
				mm++;
			}

			mm = mm + s1.Length + 1;
			if (oof < 0 || mm > uff || oof > uff - mm)
				return charStrings;
			{
				byte[] deombj = DecryptCharString(N, mm, oof, buff);

				charStrings.Add(istr.ToString(), deombj);
			}
			mm = mm + oof + s2.Length;
			// Moves to the next '/', where the next entry's name begins.
			while (mm <= jj && buff[mm] != 0x2F)
			{
				mm++;
			}
		}
		return charStrings;
	}
	/// <summary>
	/// Decrypts olen bytes from start with a key that restarts at its own fixed value for each
	/// entry, and drops the first N plain bytes. A start outside the array or a negative length
	/// gives an empty array, and olen is clamped to the bytes that remain. Example: with N = 4 and
	/// olen = 10, six bytes are returned.
	/// </summary>
	private byte[] DecryptCharString(int N, int start, int olen, byte[] src)
	{
		MemoryStream stout = new MemoryStream();

		int eend = 0x10EA;

		if (start < 0 || start > src.Length || olen < 0)
			return stout.ToArray();
		olen = Math.Min(olen, src.Length - start);

		for (int i = 0; i < olen; i++)
		{
			byte tem = src[start + i];
			byte temp = (byte)(tem ^ (eend >> 8));
			eend = ((tem + eend) * 0xCE6D + 0x58BF) & 0xFFFF;
			if (i >= N)
				stout.WriteByte(temp);
		}
		return stout.ToArray();
	}

	private static byte[] HexToBytes(byte[] src, int start, int end)
	{
		MemoryStream outp = new MemoryStream();
		int hi = -1;
		for (int i = start; i < end && i < src.Length; i++)
		{
			int c = src[i];
			int v;
			if (c >= '0' && c <= '9') v = c - '0';
			else if (c >= 'A' && c <= 'F') v = c - 'A' + 10;
			else if (c >= 'a' && c <= 'f') v = c - 'a' + 10;
			else continue;
			if (hi < 0) hi = v;
			else { outp.WriteByte((byte)((hi << 4) | v)); hi = -1; }
		}
		return outp.ToArray();
	}

	#endregion
}
