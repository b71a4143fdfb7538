/*
 * A key holding six BigNumber values beside the two passed, with true, to the RsaKey base.
 * GetFirst to GetSixth return them in constructor parameter order. Equals and GetHashCode cover
 * all eight values, with the base ones reached through trv() and tru().
 */
using System;

internal sealed class SixPartKey : RsaKey {
	private readonly BigNumber m_radiusX;
	private readonly BigNumber m_radiusY;
	private readonly BigNumber m_centerX;
	private readonly BigNumber m_centerY;
	private readonly BigNumber m_angleDelta;
	private readonly BigNumber m_angleStart;

	public SixPartKey(BigNumber radius, BigNumber radiusX, BigNumber center, BigNumber radiusY,
		BigNumber centerX, BigNumber centerY, BigNumber angleDelta, BigNumber angleStart)
		: base(true, radius, center) {
		// Checks run in parameter order, so the first bad value stops construction before any
		// field is set.
		checkNull(radiusX, StringTable.qdu(-1703176590), StringTable.qdu(-1703176699));
		checkNull(radiusY, StringTable.qdu(-1703211999), StringTable.qdu(-1703176682));
		checkNull(centerX, StringTable.qdu(-1703193747), StringTable.qdu(-1703176672));
		checkNull(centerY, StringTable.qdu(-1703176654), StringTable.qdu(-1703176759));
		checkNull(angleDelta, StringTable.qdu(-1703176742), StringTable.qdu(-1703176751));
		checkNull(angleStart, StringTable.qdu(-1703176734), StringTable.qdu(-1703176705));

		m_radiusX = radiusX;
		m_radiusY = radiusY;
		m_centerX = centerX;
		m_centerY = centerY;
		m_angleDelta = angleDelta;
		m_angleStart = angleStart;
	}

	public BigNumber GetFirst() {
		return m_radiusX;
	}

	public BigNumber GetSecond() {
		return m_radiusY;
	}

	public BigNumber GetThird() {
		return m_centerX;
	}

	public BigNumber GetFourth() {
		return m_centerY;
	}

	public BigNumber GetFifth() {
		return m_angleDelta;
	}

	public BigNumber GetSixth() {
		return m_angleStart;
	}

	public override bool Equals(object obj) {
		SixPartKey o;
		if (obj == this) {
			return true;
		}
		if ((o = obj as SixPartKey) == null) {
			return false;
		}
		// The order of comparison does not change the result, because all eight values, including
		// the trv() and tru() results, must match.
		return o.GetFourth().Equals(m_centerY)
			&& o.GetFifth().Equals(m_angleDelta)
			&& o.trv().Equals(trv())
			&& o.tru().Equals(this.tru())
			&& o.GetSecond().Equals(m_radiusY)
			&& o.GetThird().Equals(m_centerX)
			&& o.GetFirst().Equals(m_radiusX)
			&& o.GetSixth().Equals(m_angleStart);
	}

	public override int GetHashCode() {
		// XOR of all eight hash codes, which agrees with Equals; swapping values between two
		// fields gives the same hash.
		return (GetFourth().GetHashCode()
			^ GetFifth().GetHashCode())
			^ trv().GetHashCode()
			^ tru().GetHashCode()
			^ GetSecond().GetHashCode()
			^ GetThird().GetHashCode()
			^ GetFirst().GetHashCode()
			^ GetSixth().GetHashCode();
	}

	private static void checkNull(BigNumber radiusX, string display, string s) {
		if (radiusX == null) {
			throw new ArgumentNullException(display);
		}
		// A value whose jjw() is 0 or negative is refused; the first string names the parameter
		// and the second string is appended to a fixed message prefix.
		if (radiusX.jjw() <= 0) {
			throw new ArgumentException(StringTable.qdu(-1703176830) + s, display);
		}
	}
}
