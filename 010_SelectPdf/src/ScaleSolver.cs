/*
 * Fits a curve segment to given bounds, using a scale cached in a search context under key 55 and
 * probing the node for candidates at the segment's start and end. MeasureAt turns each probe into
 * an offset and reuses the known target when the position already matches it. Whenever the scale
 * is missing or the start probe yields nothing, the original bounds come back unchanged.
 */
using System.Collections.Generic;

internal sealed partial class ScaleSolver
{
    public static Dimension2 FitToBounds(Dimension2 bounds, NodeBase node)
    {
        ScaleSolver.SearchContext context = new ScaleSolver.SearchContext(node);
        CurveSegment segment;
        float scale;
        // fti(55) is called before every return below, after the value is read here.
        System.Nullable<float> cachedScale = context.ftg(55);
        if (cachedScale.HasValue) {
            scale = cachedScale.Value;
            float probe = bounds.wzo() + FloatTolerance.Tolerance();
            Candidate candidate = node.hrw(new ContextInfo(new CodedValue(1, new ElementContext(probe, 1000000f))));
            if (candidate.plt() != null) {
                ElementContext target = candidate.plt().GetTarget();
                // When wzp and wzo of the bounds agree within tolerance, both result components
                // are the offset and the third is 0.
                if (FloatTolerance.AlmostEqual((double)bounds.wzp(), (double)bounds.wzo())) {
                    context.fti(55);
                    float offset = (float)CurveSegment.ComputeOffset(target, (double)scale);
                    return new Dimension2(offset, offset, 0f);
                }
                else {
                    double area = candidate.plt().GetTarget().xxi() * candidate.plt().GetTarget().xxj();
                    segment = CurveSegment.CreateSegment((double)scale, area, bounds);
                    System.Nullable<float> start = MeasureAt(node, (float)segment.StartAngle(), target, (double)scale);
                    if (start.HasValue) {
                        // Example: with a start probe of 12 and a segment wzo of 10, the start
                        // becomes 12 and the end is measured. An end of 15 goes to wzm, while 11
                        // or a missing end gives wzm the start value 12. With a start of 8, only
                        // the start is set and no end probe is made.
                        if (start > segment.wzo()) {
                            segment.wzl(start.Value);
                            System.Nullable<float> end = MeasureAt(node, (float)segment.EndAngle(), target, (double)scale);
                            if (end.HasValue) {
                                if (end > start) {
                                    segment.wzm(end.Value);
                                }
                                else {
                                    segment.wzm(start.Value);
                                }
                            }
                            else {
                                segment.wzm(start.Value);
                            }
                        }
                        else {
                            segment.wzl(start.Value);
                        }
                        context.fti(55);
                        return segment;
                    }
                }
            }
        }
        context.fti(55);
        return bounds;
    }

    private static System.Nullable<float> MeasureAt(NodeBase node, float position, ElementContext target, double scale)
    {
        // A position matching the target's xxi within tolerance reuses that target, saving a probe
        // on the node.
        if (FloatTolerance.AlmostEqual((double)position, (double)target.xxi())) {
            return (float)CurveSegment.ComputeOffset(target, scale);
        }
        Candidate candidate = node.hrw(new ContextInfo(new CodedValue(1, new ElementContext(position + FloatTolerance.Tolerance(), 1000000f))));
        if (candidate.plt() != null) {
            return (float)CurveSegment.ComputeOffset(candidate.plt().GetTarget(), scale);
        }
        // Null makes FitToBounds return the original bounds for the start probe, or use the start
        // value for the end probe.
        return null;
    }

    private sealed partial class SearchContext
    {
        private NodeBase root;
        private System.Collections.Generic.Dictionary<int, SearchContext.CacheEntry> cache = new System.Collections.Generic.Dictionary<int, SearchContext.CacheEntry>();
        public SearchContext(NodeBase root)
        {
            this.root = root;
        }
        internal sealed class CacheEntry
        {
            private object value;
            private bool complete;
            public CacheEntry(object value, bool complete)
            {
                this.value = value;
                this.complete = complete;
            }
        }
    }
}
