internal sealed partial class CoverageCollector : IRecordStore {
    private readonly JsCoverageTracker _jsCoverage;
    private readonly CssCoverageTracker _cssCoverage;

    internal CoverageCollector(ApiClient a) {
        _jsCoverage = new JsCoverageTracker(a);
        _cssCoverage = new CssCoverageTracker(a);
    }

    /// <summary>
    /// Starts JavaScript coverage tracking, using default options when none are given;
    /// GetJsCoverageAsync stops it and returns the entries, so these two are called in that order.
    /// </summary>
    public System.Threading.Tasks.Task Delete(CoverageStartOptions a = null) => _jsCoverage.StartAsync((a ?? new CoverageStartOptions()));

    public System.Threading.Tasks.Task<ScriptCoverageEntry[]> GetJsCoverageAsync() => _jsCoverage.StopAsync();

    /// <summary>
    /// Starts CSS coverage tracking the same way; GetCssCoverageAsync stops it and returns its
    /// ranges.
    /// </summary>
    public System.Threading.Tasks.Task Save(CoverageStartOptions a = null) => _cssCoverage.StartAsync((a ?? new CoverageStartOptions()));

    public System.Threading.Tasks.Task<RangeRequest[]> GetCssCoverageAsync() => _cssCoverage.StopAsync();

    /// <summary>
    /// Flattens possibly nested spans with a sweep. Each span adds a start point (Type 0) and an
    /// end point (Type 1), the points are sorted, and a stack holds the Count of each open span.
    /// Each gap between consecutive offsets becomes a range only when the innermost open span's
    /// count is above zero. For example, an outer span [0,10) with count 1 around an inner span
    /// [2,4) with count 0 gives [0,2) and [4,10). An end point pops the most recent count, so ends
    /// of inner spans must sort before the ends of the spans around them.
    /// </summary>
    internal static TextRange[] ComputeRanges(System.Collections.Generic.IEnumerable<TextSpan2> a) {
        var points = new System.Collections.Generic.List<CoveragePoint>();
        foreach (var s in a) {
            points.Add(new CoveragePoint { Offset = s.StartOffset, Type = 0, Range = s });
            points.Add(new CoveragePoint { Offset = s.EndOffset, Type = 1, Range = s });
        }

        points.Sort();

        var c = new System.Collections.Generic.List<int>();
        var i = new System.Collections.Generic.List<TextRange>();
        var @as = 0;
        foreach (var e in points) {
            if (c.Count > 0 && @as < e.Offset && c[c.Count - 1] > 0) {
                var y = i.Count > 0 ? i[i.Count - 1] : null;
                // Touching ranges merge: when the previous range ends where this gap starts, its
                // End is moved instead of adding a new range.
                if (y != null && y.End == @as) {
                    y.End = e.Offset;
                }
                else {
                    i.Add(new TextRange { Start = @as, End = e.Offset });
                }
            }

            @as = e.Offset;
            if (e.Type == 0) {
                c.Add(e.Range.Count);
            }
            else {
                c.RemoveAt(c.Count - 1);
            }
        }

        // The predicate delegate is built once from the shared Instance and kept in a static
        // field, so later calls reuse it.
        return System.Linq.Enumerable.ToArray(System.Linq.Enumerable.Where(i, PredicateHolder.RangePredicate ?? (PredicateHolder.RangePredicate = new System.Func<TextRange, bool>(PredicateHolder.Instance.Matches))));
    }

    /// <summary>
    /// Switches both trackers to the given client.
    /// </summary>
    internal void ApplyCoverage(ApiClient a) {
        _jsCoverage.UpdateClient(a);
        _cssCoverage.UpdateClient(a);
    }

    [System.Serializable]
    private sealed partial class PredicateHolder {
        public static System.Func<TextRange, bool> RangePredicate;
        public static readonly PredicateHolder Instance = new PredicateHolder();
    }
}
