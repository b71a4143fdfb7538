/*
 * Display object that carries one IntPoint. The two-argument constructor takes height before width
 * but passes width first to IntPoint.
 */
using System.Runtime.CompilerServices;

internal sealed class TraceReport : DisplayBase
{

    public IntPoint tracer;

    public TraceReport()
    {
        tracer = new IntPoint();
    }

    public TraceReport(int height, int width)
    {
        tracer = new IntPoint(width, height);
    }

    public override string ToString()
    {
        return base.ToString() + StringResolver.Decode(-75499155) + (tracer == null ? null : tracer.ToString());
    }
}
