/// <summary>
/// Value type for one path step. A Line keeps only its end point in ThirdPoint with the other two
/// zeroed, while a Bezier fills all three points. Being a struct, it is copied on assignment, so
/// changing a segment read out of a collection leaves the stored one unchanged unless it is written
/// back.
/// </summary>
internal struct PathSegment2 {
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Drawing.PointF firstPoint;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Drawing.PointF secondPoint;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Drawing.PointF thirdPoint;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PathPointType2 kind;
    public PathSegment2(System.Drawing.PointF first, System.Drawing.PointF second, System.Drawing.PointF third) {
        firstPoint = first;
        secondPoint = second;
        thirdPoint = third;
        kind = PathPointType2.Bezier;
    }
    /// <summary>
    /// This two-point form copies the second point into the third, so the curve ends on its second
    /// control point.
    /// </summary>
    public PathSegment2(System.Drawing.PointF first, System.Drawing.PointF second) {
        firstPoint = first;
        secondPoint = second;
        thirdPoint = second;
        kind = PathPointType2.Bezier;
    }
    /// <summary>
    /// This is the Line form: only the end point is kept, in ThirdPoint, and the first two points
    /// are set to zero.
    /// </summary>
    public PathSegment2(System.Drawing.PointF end) {
        firstPoint = new System.Drawing.PointF(0f, 0f);
        secondPoint = new System.Drawing.PointF(0f, 0f);
        thirdPoint = end;
        kind = PathPointType2.Line;
    }
    public PathSegment2(float x1, float y1, float x2, float y2, float x3, float y3) {
        firstPoint = new System.Drawing.PointF(x1, y1);
        secondPoint = new System.Drawing.PointF(x2, y2);
        thirdPoint = new System.Drawing.PointF(x3, y3);
        kind = PathPointType2.Bezier;
    }
    /// <summary>
    /// Works like the two-PointF form: (1, 2, 3, 4) yields first (1, 2) and both second and third
    /// (3, 4).
    /// </summary>
    public PathSegment2(float x1, float y1, float x2, float y2) {
        firstPoint = new System.Drawing.PointF(x1, y1);
        secondPoint = new System.Drawing.PointF(x2, y2);
        thirdPoint = new System.Drawing.PointF(x2, y2);
        kind = PathPointType2.Bezier;
    }
    public PathSegment2(float x, float y) {
        firstPoint = new System.Drawing.PointF(0f, 0f);
        secondPoint = new System.Drawing.PointF(0f, 0f);
        thirdPoint = new System.Drawing.PointF(x, y);
        kind = PathPointType2.Line;
    }
    /// <summary>
    /// Kind can be reassigned freely, and nothing here changes the points to match. A Line switched
    /// to Bezier therefore keeps zero first and second points.
    /// </summary>
    public PathPointType2 Kind {
        get {
            return kind;
        }
        set {
            kind = value;
        }
    }
    public System.Drawing.PointF FirstPoint {
        get {
            return firstPoint;
        }
        set {
            firstPoint = value;
        }
    }
    public System.Drawing.PointF SecondPoint {
        get {
            return secondPoint;
        }
        set {
            secondPoint = value;
        }
    }
    public System.Drawing.PointF ThirdPoint {
        get {
            return thirdPoint;
        }
        set {
            thirdPoint = value;
        }
    }
}
