/// <summary>
/// Exposes the AttributeSet reached through lqq() as a typed key/value store. Every method first
/// turns the string key into an AttributeKey with KeyFactory2.tps. Setters store a wrapped value
/// with aagt, and getters fetch it with a typed lookup. Each change is followed by ujm() and
/// returns this, so calls can be chained. Getters return null when no entry is found for the key.
/// </summary>
public class PropertyBag : NodeBase3<AttributeSet> {

	/// <summary>
	/// Creates or modifies the string entry having the specified key.
	/// </summary>
	/// <param name="key">The key of the entry</param>
	/// <param name="value">The new string value</param>
	/// <returns>Returns the actual object</returns>
	public virtual PropertyBag SetString(string key, string value) {
		AttributeKey entryKey = KeyFactory2.tps(key);
		// The string is stored wrapped in an AttributeKey, the same type as the key itself, and
		// GetString reads it back through aagx and afpk().
		lqq().aagt(entryKey, new AttributeKey(value));
		// ujm() always runs after the set has changed; the other setters and Remove keep the same
		// order.
		ujm();
		return this;
	}

	/// <summary>
	/// Creates or modifies the text entry having the specified key.
	/// </summary>
	/// <param name="key">The key of the entry</param>
	/// <param name="value">The new text value</param>
	/// <returns>Returns the actual object</returns>
	public virtual PropertyBag SetEncodedString(string key, string value) {
		AttributeKey entryKey = KeyFactory2.tps(key);
		// The text is wrapped in a TextValue together with a fixed second argument from the string
		// table, and GetStringValue reads it back through aagy and lrw().
		lqq().aagt(entryKey, new TextValue(value, StringTable.qdu(-1703360842)));
		ujm();
		return this;
	}

	/// <summary>
	/// Creates or modifies the integer entry having the specified key.
	/// </summary>
	/// <param name="key">The key of the entry</param>
	/// <param name="value">The new integer value</param>
	/// <returns>Returns the actual object</returns>
	public virtual PropertyBag SetInt(string key, int value) {
		AttributeKey entryKey = KeyFactory2.tps(key);
		// Integer and float entries share the NumberValue type and are both read through aagw, so
		// the key alone decides which entry GetInt or GetFloat finds.
		lqq().aagt(entryKey, new NumberValue(value));
		ujm();
		return this;
	}

	/// <summary>
	/// Creates or modifies the floating point entry having the specified key.
	/// </summary>
	/// <param name="key">The key of the entry</param>
	/// <param name="value">The new floating point value</param>
	/// <returns>Returns the actual object</returns>
	public virtual PropertyBag SetFloat(string key, float value) {
		AttributeKey entryKey = KeyFactory2.tps(key);
		// The float is widened to double before it is wrapped, so 0.1f, for example, is stored as
		// 0.100000001490116..., not as 0.1.
		lqq().aagt(entryKey, new NumberValue((double) value));
		ujm();
		return this;
	}

	/// <summary>
	/// Retrieves the string entry having the specified key if it exists, <c>null</c> otherwise.
	/// </summary>
	/// <param name="key">The key of the wanted entry</param>
	/// <returns>The string entry if an entry having the specified key exists, <c>null</c> otherwise</returns>
	public virtual string GetString(string key) {
		AttributeKey entryKey = KeyFactory2.tps(key);
		AttributeKey entry = lqq().aagx(entryKey);
		if (entry == null) {
			return null;
		}
		return entry.afpk();
	}

	/// <summary>
	/// Retrieves the text entry having the specified key if it exists, <c>null</c> otherwise.
	/// </summary>
	/// <param name="key">The key of the wanted entry</param>
	/// <returns>The text entry if an entry having the specified key exists, <c>null</c> otherwise</returns>
	public virtual string GetStringValue(string key) {
		AttributeKey entryKey = KeyFactory2.tps(key);
		TextValue entry = lqq().aagy(entryKey);
		if (entry == null) {
			return null;
		}
		return entry.lrw();
	}

	/// <summary>
	/// Retrieves the integer entry having the specified key if it exists, <c>null</c> otherwise.
	/// </summary>
	/// <param name="key">The key of the wanted entry</param>
	/// <returns>The integer entry if an entry having the specified key exists, <c>null</c> otherwise</returns>
	public virtual int? GetInt(string key) {
		AttributeKey entryKey = KeyFactory2.tps(key);
		// A key set with SetFloat also holds a NumberValue, so GetInt returns a value for it,
		// produced by idc().
		NumberValue entry = lqq().aagw(entryKey);
		if (entry == null) {
			return null;
		}
		return entry.idc();
	}

	/// <summary>
	/// Retrieves the float entry having the specified key if it exists, <c>null</c> otherwise.
	/// </summary>
	/// <param name="key">The key of the wanted entry</param>
	/// <returns>The float entry if an entry having the specified key exists, <c>null</c> otherwise</returns>
	public virtual float? GetFloat(string key) {
		AttributeKey entryKey = KeyFactory2.tps(key);
		NumberValue entry = lqq().aagw(entryKey);
		if (entry == null) {
			return null;
		}
		return entry.ida();
	}

	/// <summary>
	/// Removes the entry having the specified key.
	/// </summary>
	/// <param name="key">The key of the entry to be removed</param>
	/// <returns>Returns the actual object</returns>
	public virtual PropertyBag Remove(string key) {
		AttributeKey entryKey = KeyFactory2.tps(key);
		// aagr is called whether or not the key is present, and ujm() still runs afterward.
		lqq().aagr(entryKey);
		ujm();
		return this;
	}

	#region for internal use

	/// <summary>
	/// Answers false for every instance unless a subclass overrides it.
	/// </summary>
	protected internal override bool fvf() {
		return false;
	}

	#endregion
}
