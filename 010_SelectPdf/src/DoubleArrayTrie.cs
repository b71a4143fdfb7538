/*
 * Maps zero-terminated char strings to char values in a ternary search tree stored in four
 * parallel char arrays indexed by node number, where node 0 means "none". For a branch node,
 * labelArray holds the split character, baseArray the child for smaller characters, leftArray the
 * child for larger ones, and outputArray the child for the next character, or the stored value
 * when the label is 0. A label of 0xFFFF marks a tail node: the rest of its key sits in the shared
 * pool at offset baseArray, and its value is in outputArray. Insert and MatchAt walk down from
 * rootState by the same rules. Compact reinserts every word to rebalance the tree, and Rebuild
 * then stores identical tails only once.
 */
using System;
using System.Collections;

internal partial class DoubleArrayTrie
{
	/// <summary>
	/// For branch nodes, the child for characters below the label; for tail nodes, the pool offset
	/// of the remaining key.
	/// </summary>
	protected internal char[] baseArray;

	/// <summary>
	/// Child for characters above the label.
	/// </summary>
	protected internal char[] leftArray;

	/// <summary>
	/// For a node labelled 0 or a tail node, the stored value; otherwise the child for the next key
	/// character.
	/// </summary>
	protected internal char[] outputArray;

	/// <summary>
	/// Split character of each node; 0 ends a key and 0xFFFF marks a tail node.
	/// </summary>
	protected internal char[] labelArray;

	protected internal CharBuffer pool;

	protected internal char rootState;

	/// <summary>
	/// Next unused node index. It starts at 1 because 0 stands for no node, and because node
	/// indexes are chars the tree can address at most 65535 nodes.
	/// </summary>
	protected internal char nextFree;

	/// <summary>
	/// Incremented when a new node or a split tail stores a value; overwriting the value of an
	/// existing key leaves it unchanged.
	/// </summary>
	protected internal int entryCount;

	/// <summary>
	/// Deep copy: the arrays are cloned and the pool is copied through its constructor, so edits to
	/// the copy do not reach t's arrays.
	/// </summary>
	internal DoubleArrayTrie(DoubleArrayTrie t)
	{
		this.rootState = t.rootState;
		this.nextFree = t.nextFree;
		this.entryCount = t.entryCount;
		this.baseArray = (char[]) t.baseArray.Clone();
		this.leftArray = (char[]) t.leftArray.Clone();
		this.outputArray = (char[]) t.outputArray.Clone();
		this.labelArray = (char[]) t.labelArray.Clone();
		this.pool = new CharBuffer(t.pool);
	}

	/// <summary>
	/// Leaves an empty tree with 2048 slots in each array.
	/// </summary>
	protected internal virtual void Reset()
	{
		this.rootState = '\0';
		this.nextFree = '\x0001';
		this.entryCount = 0;
		this.baseArray = new char[0x800];
		this.leftArray = new char[0x800];
		this.outputArray = new char[0x800];
		this.labelArray = new char[0x800];
		this.pool = new CharBuffer();
	}

	/// <summary>
	/// s is copied into a zero-terminated buffer because the insert and compare routines stop at 0,
	/// not at a length. If nextFree plus the key length plus one would pass the array end, the
	/// arrays grow once by 2048 slots.
	/// </summary>
	public virtual void AddWord(string s, char val)
	{
		int pos = s.Length + 1;
		if ((this.nextFree + pos) > this.outputArray.Length)
		{
			this.Resize(this.outputArray.Length + 0x800);
		}
		char[] str = new char[pos];
		s.CopyTo(0, str, 0, pos - 1);
		str[pos - 1] = '\0';
		// Insert returns a new node only when the tree was empty; otherwise it returns the old
		// root, so rootState changes only on the first insert.
		this.rootState = this.Insert(new SearchState(this.rootState, str, 0, val));
	}

	/// <summary>
	/// The key is read from start up to its first 0, and its characters are referenced in place
	/// rather than copied into a new buffer.
	/// </summary>
	public virtual void AddSequence(char[] key, int start, char val)
	{
		int len = LengthAt(key, start) + 1;
		if ((this.nextFree + len) > this.outputArray.Length)
		{
			this.Resize(this.outputArray.Length + 0x800);
		}
		this.rootState = this.Insert(new SearchState(this.rootState, key, start, val));
	}

	/// <summary>
	/// Returns a node only when data.head is 0, meaning the walk has reached an empty link; null
	/// tells the caller to keep walking. A new node with characters left becomes a tail node with
	/// them copied into the pool; with none left it is a node labelled 0 holding only the value.
	/// Example: inserting "ab" into an empty tree makes node 1 a tail node whose pool text is "ab"
	/// followed by 0.
	/// </summary>
	private char? TryCreateNode(SearchState data)
	{
		char node = data.head;
		char[] key = data.text;
		int keyStart = data.index;
		char nodeVal = data.code;
		int sr = LengthAt(key, keyStart);
		if (node == 0)
		{
			node = this.nextFree++;
			this.outputArray[node] = nodeVal;
			this.entryCount++;
			this.leftArray[node] = '\0';
			if (sr > 0)
			{
				this.labelArray[node] = '\uFFFF';
				this.baseArray[node] = (char) this.pool.Reserve(sr + 1);
				CopyString(this.pool.GetBuffer(), this.baseArray[node], key, keyStart);
			}
			else
			{
				this.labelArray[node] = '\0';
				this.baseArray[node] = '\0';
			}
			return node;
		}
		return null;
	}

	/// <summary>
	/// Walks in a loop rather than by recursion, carrying the next step in current until
	/// TryCreateNode fills an empty link. A tail node met on the way is first split: its first pool
	/// character becomes the node's label and the rest moves to a new node. Example: the tree holds
	/// tail "ab" and "ac" is inserted; the node gets label 'a' and the new node holds tail "b";
	/// then 'a' matches, the walk moves there with "c", which splits again to label 'b', and since
	/// 'c' is above 'b' a right child with tail "c" is created.
	/// </summary>
	private char InsertFrom(SearchState data)
	{
		char root = data.head;
		SearchState current = data;
		while (current != null)
		{
			char node = current.head;
			char[] key = current.text;
			int keyStart = current.index;
			char nodeVal = current.code;
			int sr = LengthAt(key, keyStart);
			current = null;
			if (this.labelArray[node] == 0xffff)
			{
				char added = this.nextFree++;
				this.baseArray[added] = this.baseArray[node];
				this.outputArray[added] = this.outputArray[node];
				this.baseArray[node] = '\0';
				if (sr > 0)
				{
					this.labelArray[node] = this.pool.CharAt(this.baseArray[added]);
					this.outputArray[node] = added;
					this.baseArray[added]++;
					// If the tail had only one character, the new node becomes a plain end node
					// labelled 0 that keeps the old value.
					if (this.pool.CharAt(this.baseArray[added]) == 0)
					{
						this.baseArray[added] = '\0';
						this.labelArray[added] = '\0';
						this.leftArray[added] = '\0';
					}
					else
					{
						this.labelArray[added] = '\uFFFF';
					}
				}
				else
				{
					// The new key has no characters left, so this node becomes an end node
					// labelled 0 holding nodeVal. Its old tail moves whole to the new node as the
					// right child, since every character sorts above 0, and the loop ends here.
					this.labelArray[added] = '\uFFFF';
					this.leftArray[node] = added;
					this.labelArray[node] = '\0';
					this.outputArray[node] = nodeVal;
					this.entryCount++;
					break;
				}
			}
			char s = key[keyStart];
			// Smaller characters go to baseArray, larger ones to leftArray, and an equal character
			// advances one key position through outputArray.
			if (s < this.labelArray[node])
			{
				SearchState ncd = new SearchState(this.baseArray[node], key, keyStart, nodeVal);
				char? newNode = this.TryCreateNode(ncd);
				if (!newNode.HasValue)
				{
					current = ncd;
				}
				else
				{
					this.baseArray[node] = newNode.Value;
				}
			}
			else if (s == this.labelArray[node])
			{
				if (s != '\0')
				{
					SearchState ncd = new SearchState(this.outputArray[node], key, keyStart + 1, nodeVal);
					char? newNode = this.TryCreateNode(ncd);
					if (!newNode.HasValue)
					{
						current = ncd;
					}
					else
					{
						this.outputArray[node] = newNode.Value;
					}
				}
				else
				{
					// The key is already present, so its value is replaced and entryCount is not
					// changed.
					this.outputArray[node] = nodeVal;
				}
			}
			else
			{
				SearchState ncd = new SearchState(this.leftArray[node], key, keyStart, nodeVal);
				char? newNode = this.TryCreateNode(ncd);
				if (!newNode.HasValue)
				{
					current = ncd;
				}
				else
				{
					this.leftArray[node] = newNode.Value;
				}
			}
		}
		return root;
	}

	private char Insert(SearchState data)
	{
		char? nnode = this.TryCreateNode(data);
		if (nnode.HasValue)
		{
			return nnode.Value;
		}
		else
		{
			return this.InsertFrom(data);
		}
	}

	/// <summary>
	/// Compares two zero-terminated strings and returns 0 when they match up to and including the
	/// terminator, otherwise the difference of the first pair of characters that differ.
	/// </summary>
	public static int CompareAt(char[] ptr1, int pos1, char[] ptr2, int pos2)
	{
		while (ptr1[pos1] == ptr2[pos2++])
		{
			if (ptr1[pos1++] == 0)
			{
				return 0;
			}
		}
		return ptr1[pos1] - ptr2[pos2 - 1];
	}

	/// <summary>
	/// s has no terminator. When s is a proper prefix of the text at pos1, the result is minus the
	/// next text character, so it is negative.
	/// </summary>
	public static int CompareString(string s, char[] ptr1, int pos1)
	{
		int i;
		int n;
		int len = s.Length;
		i = 0;
		while (i < len)
		{
			n = s[i] - ptr1[pos1 + i];
			if (n != 0)
			{
				return n;
			}
			if (ptr1[pos1 + i] == 0)
			{
				return n;
			}
			i++;
		}
		if (ptr1[pos1 + i] != '\0')
		{
			return -ptr1[pos1 + i];
		}
		return 0;
	}

	/// <summary>
	/// Copies up to and including the terminator, so sPtr needs room for length plus one, which the
	/// callers reserve.
	/// </summary>
	public static void CopyString(char[] sPtr, int si, char[] tPtr, int ti)
	{
		while (tPtr[ti] != 0)
		{
			sPtr[si++] = tPtr[ti++];
		}
		sPtr[si] = '\0';
	}

	/// <summary>
	/// Counts characters from start up to the first 0 or the end of the array, so a key without a
	/// terminator is measured to its end.
	/// </summary>
	public static int LengthAt(char[] key, int start)
	{
		int len = 0;
		for (int i = start; (i < key.Length) && (key[i] != 0); i++)
		{
			len++;
		}
		return len;
	}

	public static int Length(char[] key)
	{
		return LengthAt(key, 0);
	}

	public virtual int IndexOfWord(string str)
	{
		int len = str.Length;
		char[] sPtr = new char[len + 1];
		str.CopyTo(0, sPtr, 0, len);
		sPtr[len] = '\0';
		return this.MatchAt(sPtr, 0);
	}

	/// <summary>
	/// Returns the stored value for the key at start, or -1 when it is absent. Reaching a tail node
	/// ends the walk: the rest of the key must equal its pool text exactly.
	/// </summary>
	public virtual int MatchAt(char[] key, int start)
	{
		int diff;
		char node = this.rootState;
		int pos = start;
		while (node != 0)
		{
			if (this.labelArray[node] == 0xffff)
			{
				if (CompareAt(key, pos, this.pool.GetBuffer(), this.baseArray[node]) == 0)
				{
					return this.outputArray[node];
				}
				return -1;
			}
			char c = key[pos];
			diff = c - this.labelArray[node];
			if (diff == 0)
			{
				if (c == 0)
				{
					return this.outputArray[node];
				}
				pos++;
				node = this.outputArray[node];
			}
			else if (diff < 0)
			{
				node = this.baseArray[node];
			}
			else
			{
				node = this.leftArray[node];
			}
		}
		return -1;
	}

	public virtual bool Contains(string str)
	{
		return this.IndexOfWord(str) >= 0;
	}

	private void Resize(int size)
	{
		int len = (size < this.baseArray.Length) ? size : this.baseArray.Length;
		char[] tmpptr = new char[size];
		Array.Copy(this.baseArray, 0, tmpptr, 0, len);
		this.baseArray = tmpptr;
		tmpptr = new char[size];
		Array.Copy(this.leftArray, 0, tmpptr, 0, len);
		this.leftArray = tmpptr;
		tmpptr = new char[size];
		Array.Copy(this.outputArray, 0, tmpptr, 0, len);
		this.outputArray = tmpptr;
		tmpptr = new char[size];
		Array.Copy(this.labelArray, 0, tmpptr, 0, len);
		this.labelArray = tmpptr;
	}

	public virtual int GetEntryCount()
	{
		return this.entryCount;
	}

	/// <summary>
	/// Inserts the middle element first, then each half recursively, so sorted input gives a
	/// balanced tree. Example: count 5 at offset 0 inserts index 2, then 1 and 0, then 4 and 3.
	/// </summary>
	protected internal virtual void AddWordsRange(string[] key, char[] val, int offset, int count)
	{
		if (count < 1)
		{
			return;
		}
		int midpt = count >> 1;
		this.AddWord(key[midpt + offset], val[midpt + offset]);
		this.AddWordsRange(key, val, offset, midpt);
		this.AddWordsRange(key, val, midpt + offset + 1, count - midpt - 1);
	}

	/// <summary>
	/// Collects every word and value through WordEnumerator, clears the tree and reinserts them
	/// median-first; this balances the tree when the enumerator yields the keys in sorted order.
	/// </summary>
	public virtual void Compact()
	{
		int p = 0;
		int l = this.entryCount;
		string[] keys = new string[l];
		char[] vals = new char[l];
		WordEnumerator iter = new WordEnumerator(this);
		while (iter.MoveNext())
		{
			vals[p] = iter.adwn();
			keys[p++] = (string) iter.Current;
		}
		this.Reset();
		this.AddWordsRange(keys, vals, 0, l);
	}

	/// <summary>
	/// After Compact the arrays shrink to nextFree, then tail strings are copied into a fresh pool,
	/// using a second tree as an index so that identical tails are stored once. One character of
	/// the new pool is reserved before any tail is added.
	/// </summary>
	public virtual void Rebuild()
	{
		this.Compact();
		this.Resize(this.nextFree);
		CharBuffer strs = new CharBuffer();
		strs.Reserve(1);
		DoubleArrayTrie randomtree = new DoubleArrayTrie();
		this.CompactNode(strs, randomtree, this.rootState);
		this.pool = strs;
		this.pool.TrimExcess();
	}

	/// <summary>
	/// For a tail node, looks up its text in newtree, whose values are offsets into str, and either
	/// reuses that offset or appends the text and records it. The middle child is followed only for
	/// a nonzero label, because under label 0 outputArray holds a value, not a node.
	/// </summary>
	private void CompactNode(CharBuffer str, DoubleArrayTrie newtree, char nd)
	{
		if (nd == 0)
		{
			return;
		}
		if (this.labelArray[nd] == 0xffff)
		{
			int foundat = newtree.MatchAt(this.pool.GetBuffer(), this.baseArray[nd]);
			if (foundat < 0)
			{
				foundat = str.Reserve(DoubleArrayTrie.LengthAt(this.pool.GetBuffer(), this.baseArray[nd]) + 1);
				DoubleArrayTrie.CopyString(str.GetBuffer(), foundat, this.pool.GetBuffer(), this.baseArray[nd]);
				newtree.AddSequence(str.GetBuffer(), foundat, (char) foundat);
			}
			this.baseArray[nd] = (char) foundat;
			return;
		}
		this.CompactNode(str, newtree, this.baseArray[nd]);
		if (this.labelArray[nd] != '\0')
		{
			this.CompactNode(str, newtree, this.outputArray[nd]);
		}
		this.CompactNode(str, newtree, this.leftArray[nd]);
	}

	/// <summary>
	/// Returns an enumerator which can be used to iterate over
	/// all strings in the tree.
	/// </summary>
	public virtual IEnumerator GetWordEnumerator()
	{
		return new WordEnumerator(this);
	}

	/// <summary>
	/// One step of an insert walk: head is the node to compare at, text and index are the key and
	/// the current position in it, and code is the value to store.
	/// </summary>
	private sealed class SearchState
	{
		internal char head;

		internal char[] text;

		internal int index;

		internal char code;

		public SearchState(char head, char[] text, int index, char code)
		{
			this.head = head;
			this.text = text;
			this.index = index;
			this.code = code;
		}
	}
}
