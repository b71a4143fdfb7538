/// <summary>
/// BuildHuffmanTree heaps the symbols with nonzero frequency, forcing at least two, repeatedly
/// merges the two least frequent nodes into a parent, then calls ComputeBitLengths and AssignCodes.
/// tree[n*2] holds the frequency, later the code, and tree[n*2+1] holds the parent, later the
/// length. ComputeBitLengths sets each length to its parent's plus one, clamps at the maximum and
/// moves leaves between lengths until the code is valid, updating the Deflater's cost totals.
/// AssignCodes numbers codes canonically, e.g. one length-1 and two length-2 leaves get 0, 10, 11,
/// stored bit-reversed because deflate emits codes low bit first.
/// </summary>
internal sealed class DeflateTree
{
	internal static readonly int[] LengthBase;
	internal static readonly int[] LengthExtraBits;
	internal static readonly int[] DistanceBase;
	internal static readonly byte[] BitReverseTable;

	/// <summary>
	/// Mapping from a distance to a distance code.
	/// </summary>
	/// <remarks>dist for distance &lt; 256, and 256+(dist>>7) for distance >= 256.</remarks>
	internal static readonly byte[] DistanceCodeTable;
	internal static readonly byte[] LengthCodeTable;
	internal static readonly int[] BitLengthOrder;
	internal static readonly int[] DistanceExtraBase;

	/// <summary>
	/// index by char code
	/// </summary>
	internal short[] tree;
	/// <summary>
	/// max code used
	/// </summary>
	internal int maxCode;
	internal rz treeDesc;

	internal static int GetDistanceCode(int dist)
	{
		if (dist < 256)
		{
			return DistanceCodeTable[dist];
		}
		else
		{
			return DistanceCodeTable[256 + ((dist) >> 7)];
		}
	}

	internal void ComputeBitLengths(Deflater s)
	{
		int h;              // heap index
		int n;              // iterates over tree elements
		int bits;           // bit counter
		int xbits;          // extra bits
		short f;              // frequency
		int overflow = 0;   // number of elements with bit length too large
		var tree = this.tree;
		var stree = treeDesc.iht;
		var extra = treeDesc.ihu;
		var base_0 = treeDesc.ihv;
		var max_length = treeDesc.ihx;

		// In a first pass, compute the optimal bit lengths (which may
		// overflow in the case of the bit length tree).

		for (bits = 0; bits <= 15; bits++)
		{
			s.tat[bits] = 0;
		}

		tree[s.tau[s.taw] * 2 + 1] = 0; // root of the heap
		for (h = s.taw + 1; h < 573; h++)
		{
			n = s.tau[h];
			bits = tree[tree[n * 2 + 1] * 2 + 1] + 1;
			if (bits > max_length)
			{
				bits = max_length; overflow++;
			}
			tree[n * 2 + 1] = (short)bits;
			// We overwrite tree[n*2+1] which is no longer needed

			if (n > maxCode)
				continue;  // not a leaf node

			s.tat[bits]++;
			xbits = 0;

			if (n >= base_0)
				xbits = extra[n - base_0];

			f = tree[n * 2];
			s.tbc += f * (bits + xbits);

			if (stree != null)
				s.tbd += f * (stree[n * 2 + 1] + xbits);
		}
		if (overflow == 0)
			return;

		// Find the first bit length which could increase:
		do
		{
			bits = max_length - 1;
			while (s.tat[bits] == 0)
				bits--;
			s.tat[bits]--;      // move one leaf down the tree
			s.tat[bits + 1] += 2; // move one overflow item as its brother
			s.tat[max_length]--;
			// The brother of the overflow item also moves one step up,
			// but this does not affect bl_count[max_length]
			overflow -= 2;
		}
		while (overflow > 0);

		// Now recompute all bit lengths, scanning in increasing frequency.
		// h is still equal to HEAP_SIZE. (It is simpler to reconstruct all
		// lengths instead of fixing only the wrong ones.)
		for (bits = max_length; bits != 0; bits--)
		{
			n = s.tat[bits];
			while (n != 0)
			{
				int m = s.tau[--h];
				if (m > maxCode)
					continue;
				if (tree[m * 2 + 1] != bits)
				{
					s.tbc += (int)(((long)bits - (long)tree[m * 2 + 1]) * tree[m * 2]);
					tree[m * 2 + 1] = (short)bits;
				}
				n--;
			}
		}
	}

	internal void BuildHuffmanTree(Deflater s)
	{
		int n;              // iterates over heap elements
		int max_code = -1;  // largest code with non zero frequency
		int node;           // new node being created

		// Construct the initial heap, with least frequent element in
		// heap[1]. The sons of heap[n] are
		// heap[2*n] and heap[2*n+1]. heap[0] is not used.
		var tree = this.tree;
		var stree = treeDesc.iht;
		int elems = treeDesc.ihw;

		s.tav = 0;
		s.taw = 573;

		for (n = 0; n < elems; n++)
		{
			if (tree[n * 2] != 0)
			{
				s.tau[++s.tav] = max_code = n;
				s.tax[n] = 0;
			}
			else
			{
				tree[n * 2 + 1] = 0;
			}
		}

		// The pkzip format requires that at least one distance code exists,
		// and that at least one bit should be sent even if there is only one
		// possible code. So to avoid special checks later on we force at least
		// two codes of non zero frequency.
		while (s.tav < 2)
		{
			s.tau[++s.tav] = node = ((max_code < 2) ? ++max_code : 0);
			tree[node * 2] = 1;
			s.tax[node] = 0;
			s.tbc--;
			if (stree != null)
				s.tbd -= stree[node * 2 + 1];
		}

		maxCode = max_code;

		// The elements (s.heap_len/2 + 1) .. s.heap_len are leaves of the tree,
		// establish sub-heaps of increasing lengths:
		for (n = s.tav / 2; n >= 1; n--)
			s.tbi(tree, n);

		// Construct the Huffman tree by repeatedly combining the least two
		// frequent nodes.
		node = elems; // next internal node of the tree
		do
		{
			// n = node of least frequency
			n = s.tau[1];
			s.tau[1] = s.tau[s.tav--];
			s.tbi(tree, 1);

			int m = s.tau[1]; // m = node of next least frequency

			s.tau[--s.taw] = n; // keep the node in heap[--heap_max]
			s.tau[--s.taw] = m; // keep the node in heap[--heap_max]

			// Create a new node father of n and m
			tree[node * 2] = (short)(tree[n * 2] + tree[m * 2]);
			s.tax[node] = (byte)(
				(s.tax[n] > s.tax[m] ? s.tax[n] : s.tax[m]) + 1);
			tree[n * 2 + 1] = tree[m * 2 + 1] = (short)node;

			// and insert the new node in the heap
			s.tau[1] = node++;
			s.tbi(tree, 1);
		}
		while (s.tav >= 2);

		s.tau[--s.taw] = s.tau[1];


		/* At this point, the fields freq and dad are set. We can now
		 * generate the bit lengths.
		 */
		this.ComputeBitLengths(s);

		// The field len is now set, we can generate the bit codes
		AssignCodes(tree, max_code, s.tat);
	}

	// Generate the codes for a given tree and bit counts (which need not be
	// optimal).
	internal static void AssignCodes(short[] tree, int max_code, short[] bl_count)
	{
		int bits;                   // bit index
		int n;                      // bcode value
		short[] next_code = new short[16]; // next code value for each bit length
		short code = 0;                   // running bcode value

		// The distribution counts are first used to generate the code values
		// without bit reversal.
		for (bits = 1; bits <= 15; bits++)
		{
			next_code[bits] = code = (short)((code + bl_count[bits - 1]) << 1);
		}

		for (n = 0; n <= max_code; n++)
		{
			int len = tree[n * 2 + 1];
			if (len == 0)
				continue;
			// Now reverse the bits
			tree[n * 2] = (short)(ReverseBits((next_code[len]++), len));
		}
	}

	// Reverse the first len bits of a code, using straightforward code (a faster
	// method would use a table)
	// IN assertion: 1 <= len <= 15
	internal static int ReverseBits(int code, int len)
	{
		int res = 0;
		do
		{
			res |= code & 1;
			code >>= 1;
			res <<= 1;
		}
		while (--len > 0);
		return res >> 1;
	}
}
