/*
 * Contains two helpers. ByteTransformer derives a key in two base-class steps: wzh with a stream
 * that wwo builds from the dictionary, then wzh again with the generation value. FloatTolerance
 * supplies a 0.01 comparison tolerance and a 32760 upper limit, compares doubles using that
 * tolerance, and measures an iterator within those limits.
 */
using System;
using System.IO;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Runtime.CompilerServices;
using System.Security.Permissions;
using System.Security;
using System.Linq;

/// <summary>
/// Transforms bytes using a key derived from the given dictionary.
/// </summary>
internal sealed class ByteTransformer
    : ByteFilter
{
    public override byte[] Transform(
        byte[] key, AttributeKey id, Value generation,
        AttributeSet d)
    {
        // The stream built from d feeds the first wzh call in DeriveKey, and that call's output
        // becomes the input to the second wzh call.
        MemoryStream ms = this.wwo(d);
        byte[] V = // known as K
            wzh(ByteTransformer.DeriveKey(key, ms), generation);
        return V;
    }
    private static byte[] DeriveKey(byte[] V, MemoryStream ms)
    {
        return ByteFilter.wzh(V, true, ms);
    }
}
/// <summary>
/// Provides floating point tolerances and limits.
/// </summary>
internal sealed class FloatTolerance
{
    /// <summary>
    /// Returns the tolerance used for comparing values.
    /// </summary>
    public static float Tolerance()
    {
        return 1f / 100;
    }
    /// <summary>
    /// Returns maximal acceptable value.
    /// </summary>
    public static float MaxValue()
    {
        return 32760f;
    }
    private static float Scale()
    {
        return 1e6f;
    }
    /// <summary>
    /// Gets whether first and second values are equal, that is
    /// whether the module of their difference is less than
    /// the tolerance.
    /// </summary>
    public static bool AlmostEqual(double value1,
        double value2)
    {
        double v1 = value1, v2 = value2;
        // The tolerance is the float 0.01f, which is slightly below 0.01 once widened to double,
        // and the test is strict: 2.0 and 2.005 count as equal, while 2.0 and 2.02 do not.
        return Math.Abs(v1 - v2) < FloatTolerance.Tolerance();
    }
    /// <summary>
    /// Measures the given source within the maximal acceptable value.
    /// </summary>
    /// 
    /// <param name="sobj">
    /// The source to measure.
    /// </param>
    public static Dimension2 Measure(
        IIterator sobj)
    {
        // MaxValue and Scale are packed into the context passed to hrw. When pls() returns
        // anything other than 3, the result holds the target's xxi() value in its middle slot with
        // zeros on both sides; otherwise a default Dimension2 is returned.
        Candidate color = sobj.hrw(new ContextInfo(
            new CodedValue(1,
                new ElementContext(FloatTolerance.MaxValue(), FloatTolerance.Scale()))));
        if (color.pls() != 3)
            return new Dimension2(0, color.plt().GetTarget().xxi(),
                0);
        return new Dimension2();
    }
}
