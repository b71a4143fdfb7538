/// <summary>
/// Provides low-level building blocks for the library: a signed 128-bit integer made of two 64-bit
/// words, used for exact comparisons, sums and 64×64-bit products; a factory that wraps date values
/// in Timestamp objects and moves them between zones; a node type with a fixed ordinal; an
/// assembly-level tag attribute; a filter that encodes a bitmap into a buffer of whole bytes per
/// row and can invert it; and extension methods for range, removal and lookup on strings, lists and
/// dictionaries. None of these types share state, so their methods can be called in any order.
/// </summary>
internal struct Int128Value {
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private long high;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private ulong low;

	/// <summary>
	/// Sign-extends the value. The low word holds the raw 64 bits and the high word is all ones for
	/// negatives, so -1 becomes high -1 and low 0xFFFFFFFFFFFFFFFF.
	/// </summary>
	public Int128Value(long value) {
		low = (ulong)value;
		if (value < 0L) {
			high = -1L;
		} else {
			high = 0L;
		}
	}

	public Int128Value(long highPart, ulong lowPart) {
		low = lowPart;
		high = highPart;
	}

	public Int128Value(Int128Value other) {
		high = other.high;
		low = other.low;
	}

	public bool IsNegative() {
		return high < 0;
	}

	public static bool operator ==(Int128Value left, Int128Value right) {
		return left.high == right.high && left.low == right.low;
	}

	public static bool operator !=(Int128Value left, Int128Value right) {
		return !(left == right);
	}

	public override bool Equals(object obj) {
		if (obj == null || !(obj is Int128Value)) {
			return false;
		}
		Int128Value other = (Int128Value)obj;
		return other.high == high && other.low == low;
	}

	public override int GetHashCode() {
		return high.GetHashCode() ^ low.GetHashCode();
	}

	/// <summary>
	/// The high words are compared as signed longs and decide sign and magnitude. Only when they
	/// tie does the unsigned low word decide, so a value with high -1 is always below any value
	/// with a non-negative high word.
	/// </summary>
	public static bool operator >(Int128Value left, Int128Value right) {
		if (left.high == right.high) {
			return left.low > right.low;
		}
		return left.high > right.high;
	}

	public static bool operator <(Int128Value left, Int128Value right) {
		if (left.high == right.high) {
			return left.low < right.low;
		}
		return left.high < right.high;
	}

	/// <summary>
	/// Works on a copy of left, since structs pass by value, so the caller's operand is not
	/// changed.
	/// </summary>
	public static Int128Value operator +(Int128Value left, Int128Value right) {
		left.high += right.high;
		left.low += right.low;
		// The low sum can fall below an addend only through an unsigned wrap. For example,
		// 0xFFFFFFFFFFFFFFFF plus 1 gives 0, which is less than 1, so one is carried into the high
		// word.
		if (left.low < right.low) {
			left.high++;
		}
		return left;
	}

	public static Int128Value operator -(Int128Value left, Int128Value right) {
		return left + -right;
	}

	/// <summary>
	/// Two's-complement negation: invert both words, then add one to the low word.
	/// </summary>
	public static Int128Value operator -(Int128Value value) {
		// With a zero low word, ~0 + 1 wraps to 0 and carries into the high word, giving ~high +
		// 1, which is -high; that case is built directly.
		if (value.low == 0) {
			return new Int128Value(-value.high, 0uL);
		}
		return new Int128Value(~value.high, ~value.low + 1uL);
	}

	/// <summary>
	/// Scales the high word by 2 to the 64th and adds the low word. For negatives with a non-zero
	/// low word, a magnitude is formed from the complemented words and then negated.
	/// </summary>
	public static explicit operator double(Int128Value value) {
		if (value.high >= 0) {
			return (double)(value.low + value.high * 1.8446744073709552E+19);
		}
		if (value.low == 0) {
			return value.high * 1.8446744073709552E+19;
		}
		return -(double)(~value.low + ~value.high * 1.8446744073709552E+19);
	}

	/// <summary>
	/// Multiplies the magnitudes and restores the sign at the end. The sign flips only when exactly
	/// one operand is negative: -3 × 4 negates 12, while -3 × -4 does not.
	/// </summary>
	public static Int128Value MultiplyLongs(long left, long right) {
		bool negate = left < 0 != right < 0;
		if (left < 0) {
			left = -left;
		}
		if (right < 0) {
			right = -right;
		}
		// Each magnitude is split into 32-bit halves so every partial product fits in an unsigned
		// 64-bit word.
		long leftHigh = (long)((ulong)left >> 32);
		ulong leftLow = (ulong)(left & 4294967295L);
		ulong rightHigh = (ulong)right >> 32;
		ulong rightLow = (ulong)(right & 4294967295L);
		ulong highProduct = (ulong)leftHigh * rightHigh;
		ulong lowProduct = leftLow * rightLow;
		// Both cross products carry weight 2 to the 32nd. Their upper 32 bits go to the high word,
		// and their lower 32 bits are shifted into the low word.
		ulong middle = (ulong)leftHigh * rightLow + leftLow * rightHigh;
		long resultHigh = (long)highProduct + (long)(middle >> 32);
		ulong resultLow = (middle << 32) + lowProduct;
		// A wrap when adding the shifted middle to lowProduct means a carry into the high word.
		// Trace 2^32 × 2^32: both high halves are 1 and both low halves 0, so highProduct is 1 and
		// the rest is 0, giving high 1, low 0, which is 2 to the 64th.
		if (resultLow < lowProduct) {
			resultHigh++;
		}
		Int128Value result = new Int128Value(resultHigh, resultLow);
		if (negate) {
			return -result;
		}
		return result;
	}
}
/// <summary>
/// Every method returns a new Timestamp. The field-by-field builders start from an empty Timestamp
/// and set each part through IDateValue, from year downward.
/// </summary>
internal sealed class DateFactory {
	public static IDateValue FromNative(ZonedDateTime value) {
		return new Timestamp(value);
	}

	public static IDateValue CreateEmpty() {
		return new Timestamp();
	}

	public static IDateValue FromYmd(int year, int month, int day) {
		Timestamp timestamp = new Timestamp();
		((IDateValue)timestamp).Year(year);
		((IDateValue)timestamp).Month(month);
		((IDateValue)timestamp).Day(day);
		return timestamp;
	}

	public static IDateValue FromFields(int year, int month, int day, int hour, int minute, int second, int millisecond) {
		Timestamp timestamp = new Timestamp();
		((IDateValue)timestamp).Year(year);
		((IDateValue)timestamp).Month(month);
		((IDateValue)timestamp).Day(day);
		((IDateValue)timestamp).Hour(hour);
		((IDateValue)timestamp).Minute(minute);
		((IDateValue)timestamp).Second(second);
		((IDateValue)timestamp).Millisecond(millisecond);
		return timestamp;
	}

	public static IDateValue Parse(string text) {
		return new Timestamp(text);
	}

	public static IDateValue CreateDefault() {
		return new Timestamp();
	}

	/// <summary>
	/// Takes the ZonedDateTime from Kind, sets its zone to the machine's local zone and wraps it in
	/// a new Timestamp.
	/// </summary>
	public static IDateValue ToLocal(IDateValue value) {
		ZonedDateTime zoned = value.Kind();
		zoned.SetTimeZone(System.TimeZoneInfo.Local);
		return new Timestamp(zoned);
	}

	/// <summary>
	/// Keeps only the tick count from Kind and places it in a fresh ZonedDateTime, so no zone set
	/// on the input is carried over. ToOffset below follows the same steps.
	/// </summary>
	public static IDateValue ToUtc(IDateValue value) {
		long ticks = value.Kind().GetTicks();
		ZonedDateTime zoned = new ZonedDateTime();
		zoned.SetTicks(ticks);
		return new Timestamp(zoned);
	}

	public static IDateValue ToOffset(IDateValue value) {
		long ticks = value.Kind().GetTicks();
		ZonedDateTime zoned = new ZonedDateTime();
		zoned.SetTicks(ticks);
		return new Timestamp(zoned);
	}
}
public sealed class ResolvedNode : ContextNode {
	/// <summary>
	/// Every ResolvedNode reports -1 as its ordinal, whatever its content.
	/// </summary>
	public override int Ordinal() {
		return -1;
	}

	public override AttributeSet GetDocument() {
		return base.GetDocument();
	}

	public AttributeSet GetDefaultValue() {
		return ((AttributeSet)(object)lqq()).aagu(AttributeKey.afbu);
	}
}
[System.AttributeUsage(System.AttributeTargets.Assembly)]
internal sealed class AssemblyTagAttribute : System.Attribute {
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private string tag;

	/// <summary>
	/// Stores the given tag unchanged for GetTag. The attribute applies only to assemblies and can
	/// be fetched with GetFirstAttribute.
	/// </summary>
	internal AssemblyTagAttribute(string value) {
		SetTag(value);
	}

	internal string GetTag() {
		return tag;
	}

	private void SetTag(string value) {
		tag = value;
	}
}
internal sealed class EncodeBitmapData : ICipherTransform {
	/// <summary>
	/// Reads the image size from the stream dictionary, encodes data into a new buffer and returns
	/// it. If parameters is null or not an AttributeSet, every option keeps its default.
	/// </summary>
	public byte[] Encrypt(byte[] data, AttributeKey key, Value parameters, AttributeSet dictionary) {
		NumberValue widthValue = dictionary.aagw(AttributeKey.afoj);
		NumberValue heightValue = dictionary.aagw(AttributeKey.aewc);
		// Both sizes are required, since the output buffer length is computed from them.
		if (widthValue == null || heightValue == null) {
			throw new CryptoException4(StringTable.qdu(-1702930835));
		}
		int width = widthValue.idc();
		int height = heightValue.idc();
		AttributeSet options = parameters as AttributeSet;
		int mode = 0;
		bool skipInversion = false;
		bool alignFlag = false;
		if (options != null) {
			NumberValue modeValue = options.aagw(AttributeKey.aext);
			if (modeValue != null) {
				mode = modeValue.idc();
			}
			BooleanValue flagValue = options.aagz(AttributeKey.aemf);
			if (flagValue != null) {
				skipInversion = flagValue.pkt();
			}
			flagValue = options.aagz(AttributeKey.aery);
			if (flagValue != null) {
				alignFlag = flagValue.pkt();
			}
		}
		// Each row is rounded up to whole bytes. For example, width 10 and height 3 give (10 + 7)
		// / 8 = 2 bytes per row, 6 bytes in all.
		byte[] encoded = new byte[(width + 7) / 8 * height];
		BinaryCoder coder = new BinaryCoder();
		// A mode of zero or more uses BinaryCoder, with option bit 1 set for a positive mode and
		// bit 4 set by the align flag. A negative mode uses RegionParams, which takes only the
		// align bit.
		if (mode >= 0) {
			int coderOptions = mode > 0 ? 1 : 0;
			coderOptions |= alignFlag ? 4 : 0;
			coder.fsn(1, 3, coderOptions, 0);
			coder.fsn(encoded, data, width, height);
			// When the first pass leaves frn above zero, a second pass with 2 in place of 3 writes
			// into a separate buffer. That result replaces the first only if it leaves a smaller
			// frn.
			if (coder.frn > 0) {
				byte[] alternative = new byte[(width + 7) / 8 * height];
				int previousLength = coder.frn;
				coder.fsn(1, 2, coderOptions, 0);
				coder.fsn(alternative, data, width, height);
				if (coder.frn < previousLength) {
					encoded = alternative;
				}
			}
		} else {
			long regionOptions = 0L;
			regionOptions |= alignFlag ? 4 : 0;
			new RegionParams(1, width, height).odl(encoded, data, 0, height, regionOptions);
		}
		// Unless told to skip, every output byte is XORed with 0xFF, reversing each bit: 0x0F
		// becomes 0xF0.
		if (!skipInversion) {
			for (int i = 0; i < encoded.Length; i++) {
				encoded[i] ^= byte.MaxValue;
			}
		}
		return encoded;
	}
}
internal static class GeneralExtensions {
	/// <summary>
	/// End is exclusive, so ("hello", 1, 3) returns "el". The StringBuilder and CopyRangeTo helpers
	/// below use the same start/end convention.
	/// </summary>
	public static string SubstringRange(this string text, int start, int end) {
		return text.Substring(start, end - start);
	}

	public static string BuilderSubstring(this System.Text.StringBuilder builder, int start, int end) {
		return builder.ToString(start, end - start);
	}

	public static bool EqualsIgnoreCase(this string text, string other) {
		return string.Equals(text, other, System.StringComparison.OrdinalIgnoreCase);
	}

	public static void CopyRangeTo(this string text, int start, int end, char[] destination, int destinationIndex) {
		text.CopyTo(start, destination, destinationIndex, end - start);
	}

	public static void SetCharAt(this System.Text.StringBuilder builder, int index, char value) {
		builder[index] = value;
	}

	/// <summary>
	/// Returns default(TValue) when the key is absent; the Remove call then does nothing.
	/// </summary>
	public static TValue RemoveAndGet<TKey, TValue>(this System.Collections.Generic.IDictionary<TKey, TValue> dictionary, TKey key) {
		TValue value;
		dictionary.TryGetValue(key, out value);
		dictionary.Remove(key);
		return value;
	}

	public static void AddRange<T>(this System.Collections.Generic.ICollection<T> collection, System.Collections.Generic.IEnumerable<T> items) {
		foreach (T item in items) {
			collection.Add(item);
		}
	}

	public static void MergeFrom<TKey, TValue>(this System.Collections.Generic.IDictionary<TKey, TValue> target, System.Collections.Generic.IDictionary<TKey, TValue> source) {
		foreach (System.Collections.Generic.KeyValuePair<TKey, TValue> entry in source) {
			target[entry.Key] = entry.Value;
		}
	}

	/// <summary>
	/// Inserting back to front at a fixed index keeps the items' order. Inserting [a, b] at 1 in
	/// [x, y] first gives [x, b, y], then [x, a, b, y].
	/// </summary>
	public static void InsertRange<T>(this System.Collections.Generic.IList<T> list, int index, System.Collections.Generic.IList<T> items) {
		for (int i = items.Count - 1; i >= 0; i--) {
			list.Insert(index, items[i]);
		}
	}

	public static bool RemoveWhereContained<T>(this System.Collections.Generic.IList<T> list, System.Collections.Generic.ICollection<T> other) {
		return FilterByMembership(list, other, false);
	}

	public static bool RetainWhereContained<T>(this System.Collections.Generic.IList<T> list, System.Collections.Generic.ICollection<T> other) {
		return FilterByMembership(list, other, true);
	}

	/// <summary>
	/// Compacts in place: each element whose membership in other equals keepContained moves to the
	/// next kept slot, then the leftover tail is removed. Returns true only if some element was
	/// dropped.
	/// </summary>
	private static bool FilterByMembership<T>(System.Collections.Generic.IList<T> list, System.Collections.Generic.ICollection<T> other, bool keepContained) {
		bool result = false;
		int kept = 0;
		for (int i = 0; i < list.Count; i++) {
			if (other.Contains(list[i]) == keepContained) {
				list[kept++] = list[i];
			}
		}
		if (kept != list.Count) {
			result = true;
			// Removing from the end keeps the remaining indices valid and avoids shifting
			// elements.
			for (int i = list.Count - 1; i >= kept; i--) {
				list.RemoveAt(i);
			}
		}
		return result;
	}

	public static void InsertAt<T>(this System.Collections.Generic.IList<T> list, int index, T item) {
		list.Insert(index, item);
	}

	/// <summary>
	/// An empty items collection returns true; the scan stops at the first item that collection
	/// lacks.
	/// </summary>
	public static bool ContainsAll<T>(this System.Collections.Generic.ICollection<T> collection, System.Collections.Generic.ICollection<T> items) {
		T current = default(T);
		using (System.Collections.Generic.IEnumerator<T> enumerator = items.GetEnumerator()) {
			while (enumerator.MoveNext()) {
				current = enumerator.Current;
				if (!collection.Contains(current)) {
					return false;
				}
			}
		}
		return true;
	}

	public static bool IsEmpty<T>(this System.Collections.Generic.ICollection<T> collection) {
		return collection.Count == 0;
	}

	public static bool IsEmptyNonGeneric(this System.Collections.ICollection collection) {
		return collection.Count == 0;
	}

	/// <summary>
	/// Returns the first entry whose key is strictly greater than key, by the dictionary's
	/// comparer. With keys 1, 3, 5: key 3 is found at 1 and moves to 2, giving 5. Key 4 is missing,
	/// and ~index gives its insertion point 2, also 5. Key 5 moves to 3, which equals the count, so
	/// null is returned. The keys are copied to a list on every call.
	/// </summary>
	public static System.Nullable<System.Collections.Generic.KeyValuePair<K, V>> FindNextEntry<K, V>(this System.Collections.Generic.SortedDictionary<K, V> dictionary, K key) {
		System.Collections.Generic.List<K> keys = System.Linq.Enumerable.ToList<K>((System.Collections.Generic.IEnumerable<K>)dictionary.Keys);
		int index = keys.BinarySearch(key, dictionary.Comparer);
		index = ((index >= 0) ? (index + 1) : (~index));
		if (index == keys.Count) {
			return null;
		}
		return new System.Collections.Generic.KeyValuePair<K, V>(keys[index], dictionary[keys[index]]);
	}

	public static T TakeAt<T>(this System.Collections.Generic.IList<T> list, int index) {
		T result = list[index];
		list.RemoveAt(index);
		return result;
	}

	/// <summary>
	/// A null key skips the lookup and returns default(TValue).
	/// </summary>
	public static TValue GetValueOrDefault<TKey, TValue>(this System.Collections.Generic.IDictionary<TKey, TValue> dictionary, TKey key) {
		TValue value = default(TValue);
		if (key != null) {
			dictionary.TryGetValue(key, out value);
		}
		return value;
	}

	/// <summary>
	/// For a ListWrapper the bounds are not a range: start 0 with end at least 1 returns a copy of
	/// the whole list, and anything else returns an empty list. Any other list must be a
	/// List&lt;T&gt;, or the cast throws.
	/// </summary>
	public static System.Collections.Generic.List<T> SliceList<T>(this System.Collections.Generic.IList<T> list, int start, int end) {
		if (list is ListWrapper<T>) {
			if (start == 0 && end >= 1) {
				return new System.Collections.Generic.List<T>(list);
			}
			return new System.Collections.Generic.List<T>();
		}
		return ((System.Collections.Generic.List<T>)(object)list).GetRange(start, end - start);
	}

	public static string[] SplitBy(this string text, string separators) {
		return text.Split(separators.ToCharArray());
	}

	/// <summary>
	/// An empty list has a null First, so this throws before anything is removed.
	/// </summary>
	public static T DequeueFirst<T>(this System.Collections.Generic.LinkedList<T> list) {
		T value = list.First.Value;
		list.RemoveFirst();
		return value;
	}

	/// <summary>
	/// When target is large enough, the elements are copied into it and the slot after the last one
	/// is set to default(T). For example, 2 items in a 4-slot array fill slots 0 and 1 and clear
	/// slot 2. A too-small target is left untouched and a new array is returned.
	/// </summary>
	public static T[] ToArrayInto<T>(this System.Collections.Generic.ICollection<T> collection, T[] target) {
		T[] result;
		if (collection.Count <= target.Length) {
			collection.CopyTo(target, 0);
			if (collection.Count != target.Length) {
				target[collection.Count] = default(T);
			}
			result = target;
		} else {
			result = new T[collection.Count];
			collection.CopyTo(result, 0);
		}
		return result;
	}

	public static T[] ToArrayCopy<T>(this System.Collections.Generic.ICollection<T> collection) {
		T[] array = new T[collection.Count];
		collection.CopyTo(array, 0);
		return array;
	}

	public static System.Reflection.Assembly GetAssembly(this System.Type type) {
		return type.Assembly;
	}

	/// <summary>
	/// Inherited attributes are not searched; returns null when the assembly has no attribute of
	/// the requested type.
	/// </summary>
	public static System.Attribute GetFirstAttribute(this System.Reflection.Assembly assembly, System.Type attributeType) {
		object[] customAttributes = assembly.GetCustomAttributes(attributeType, false);
		if (customAttributes.Length != 0 && customAttributes[0] is System.Attribute) {
			return customAttributes[0] as System.Attribute;
		}
		return null;
	}
}
