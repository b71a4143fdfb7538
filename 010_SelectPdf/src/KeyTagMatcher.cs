/*
 * Accepts only values whose icx() is JO_NAME and whose afmm entry equals aeud; a null value always
 * fails.
 */
using System;

internal sealed class KeyTagMatcher : IValidator {
	#region IValidator Members

	public bool Validate(Value obj) {
		if (obj == null || obj.icx() != bpv.JO_NAME) {
			return false;
		}
		AttributeSet dict = (AttributeSet) obj;
		return AttributeKey.aeud.Equals(dict.tja(AttributeKey.afmm));
	}

	#endregion
}
