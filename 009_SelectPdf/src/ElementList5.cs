/// <summary>
/// Keeps an ordered list of ViewBounds and answers which of them contain a given box. Entries stay
/// in the order Append added them, which matters for FindHits.
/// </summary>
internal sealed class ElementList5 {
    private System.Collections.ArrayList items = new System.Collections.ArrayList();
    public ElementList5() {
    }
    public void Append(ViewBounds bounds) {
        items.Add(bounds);
    }
    public ViewBounds[] ToArray() {
        ViewBounds[] result = new ViewBounds[items.Count];
        items.CopyTo(result);
        return result;
    }
    public int Count {
        get {
            return items.Count;
        }
    }
    public bool ContainsHit(double x1, double y1, double x2, double y2) {
        foreach (ViewBounds bounds in items) {
            if (bounds.Contains(x1, y1, x2, y2)) {
                return true;
            }
        }
        return false;
    }
    /// <summary>
    /// Returns only the first unbroken run of matching entries, because after a match the first
    /// non-match ends the scan. For items miss, hit, hit, miss, hit, the result holds the middle
    /// two and never the last one.
    /// </summary>
    public ViewBounds[] FindHits(double x1, double y1, double x2, double y2) {
        System.Collections.ArrayList hits = new System.Collections.ArrayList();
        bool found = false;
        ViewBounds[] result;
        foreach (ViewBounds bounds in items) {
            if (bounds.Contains(x1, y1, x2, y2)) {
                hits.Add(bounds);
                found = true;
            }
            else if (found) {
                break;
            }
        }
        result = new ViewBounds[hits.Count];
        hits.CopyTo(result);
        return result;
    }
}
