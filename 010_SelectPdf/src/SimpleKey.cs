/*
 * A parameter object holding three required BigNumber values and an alo mode. The constructor
 * throws ArgumentNullException for whichever BigNumber is null first, and it does not check the
 * mode. Equals compares only the three numbers through MatchesKey, so two keys that differ only in
 * mode are equal.
 */
using System;

internal sealed class SimpleKey : CipherParameter {
	private readonly BigNumber m_first;
	private readonly BigNumber m_second;
	private readonly BigNumber m_third;
	private readonly alo m_mode;

	public SimpleKey(BigNumber first, BigNumber second, BigNumber third, alo mode) {
		if (first == null) {
			throw new ArgumentNullException(StringTable.qdu(-1703177444));
		}
		if (second == null) {
			throw new ArgumentNullException(StringTable.qdu(-1703177431));
		}
		if (third == null) {
			throw new ArgumentNullException(StringTable.qdu(-1703177434));
		}

		m_first = first;
		m_second = second;
		m_third = third;
		m_mode = mode;
	}

	public BigNumber GetFirst() {
		return m_first;
	}

	public BigNumber GetSecond() {
		return m_second;
	}

	public BigNumber GetThird() {
		return m_third;
	}

	public alo GetMode() {
		return m_mode;
	}

	public override bool Equals(object obj) {
		SimpleKey o;
		if (obj == this) {
			return true;
		}
		if ((o = obj as SimpleKey) == null) {
			return false;
		}

		return MatchesKey(o);
	}

	protected bool MatchesKey(SimpleKey o) {
		return m_first.Equals(o.GetFirst()) && m_second.Equals(o.GetSecond()) && m_third.Equals(o.GetThird())
			? true : false;
	}

	/// <summary>
	/// The mode is left out here, as it is in Equals, so equal keys always hash alike.
	/// </summary>
	public override int GetHashCode() {
		return (m_first.GetHashCode() ^ m_second.GetHashCode()) ^ m_third.GetHashCode();
	}
}
