/*
 * Holds an int bit set that subclasses restrict with GetValidMask and label through GetFlagLabel.
 * The constructor and SetValue both go through Validate. GetNames builds a readable list of the
 * set bits, caching each bit's label.
 */
using System.Collections;
using System.Text;

public abstract class BitFlags {
	protected internal abstract int GetValidMask();
	protected internal abstract string GetFlagLabel(int p0);
	private int value;
	private IDictionary labelCache;
	public BitFlags(int value) { Validate(value); SetValue(value); }
	public virtual void Clear() { value = 0; }
	public virtual bool HasValue(int expected) { return GetValue() == expected; }
	public virtual bool HasAllFlags(int flags) { return (GetValue() & flags) == flags; }
	public virtual bool HasAnyFlag(int flags) { return (GetValue() & flags) != 0; }
	protected internal virtual bool TestFlag(int flags) { return (value & flags) != 0; }
	public virtual void SetFlag(int flags, bool on) { value = on ? value | flags : value & ~flags; }
	public virtual int GetValue() { return value; }
	public virtual void SetValue(int value) { Validate(value); this.value = value; }
	public override bool Equals(object obj) { BitFlags other = obj as BitFlags; return other != null && GetValue() == other.GetValue(); }
	/// <summary>
	/// Uses the value itself as the hash, which matches Equals, since Equals compares only values.
	/// </summary>
	public override int GetHashCode() { return GetValue(); }
	public virtual string GetNames() {
		if (value != 0) {
			// remaining & (remaining - 1) clears the lowest set bit, and XOR with remaining
			// isolates it. For example, 0b1010 yields 0b0010 and then 0b1000, with a separator
			// only between labels.
			StringBuilder builder = new StringBuilder(); for (int remaining = value; remaining != 0;) { int rest = remaining & remaining - 1; int flag = remaining ^ rest; string label = GetLabel(flag); builder.Append(label); if (rest != 0) { builder.Append(StringTable.Get(-1702888151));} remaining = rest; }
			return builder.ToString();
		}
		// A zero value returns a fixed string.
		return StringTable.Get(-1702888153);
	}
	public override string ToString() { return StringTable.Get(-1702888142) + DataHelper.Int32ToHexString(value); }
	protected internal virtual void OnValueSet(int value) { }
	private void Validate(int value) {
		// Any bit outside the mask throws with code 103 and the offending bits in hex; for
		// example, mask 0x0F and value 0x13 give invalid 0x10. OnValueSet runs only for valid
		// values, before the field is stored.
		int invalid = value & ~GetValidMask();
		if (invalid == 0) {
			OnValueSet(value);
			return;
		}
		throw new RecordException(StringTable.Get(-1702888247) + DataHelper.Int32ToHexString(invalid) + StringTable.Get(-1702888234), 103);
	}
	/// <summary>
	/// Labels are cached under the flag; a null from GetFlagLabel is not cached, so it is asked
	/// again next time and a fallback string is returned instead.
	/// </summary>
	private string GetLabel(int flag) { Hashtable cache = GetLabelCache(); int? key = (int?) flag; string label = null; if (cache.Contains(key)) { label = (string) cache[key]; } else { label = GetFlagLabel(flag); if (label != null) { Extensions.SetValueIfNotNull((IDictionary) cache, key, label); } else { label = StringTable.Get(-1702888198); } } return label; }
	private Hashtable GetLabelCache() { if (labelCache == null) { labelCache = new Hashtable(); } return (Hashtable) labelCache; }
}
