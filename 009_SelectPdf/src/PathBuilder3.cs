/// <summary>
/// Base for glyph outline commands that work on a shared ContentParser2. Its helpers turn integer
/// offsets into absolute points by moving the parser's current point, then add lines or curves to
/// the current object or start a new object in the element list. Because each helper moves the
/// current point, the order of calls decides where every later point lands. RestoreState takes an
/// optional extra operand from the operand stack.
/// </summary>
internal abstract class PathBuilder3
{
    public abstract void Execute(ContentParser2 parser);
    /// <summary>
    /// Moves the parser's current point and returns a separate copy, so the returned value and the
    /// parser's point are not the same object.
    /// </summary>
    internal static PointD MoveBy(ContentParser2 parser, int dx, int dy)
    {
        PointD current = parser.GetCurrentPoint();
        double x = current.GetX() + dx;
        double y = current.GetY() + dy;
        parser.SetCurrentPoint(new PointD(x, y));
        PointD result = new PointD(parser.GetCurrentPoint().GetX(), parser.GetCurrentPoint().GetY());
        return result;
    }

    internal static void MoveHorizontal(ContentParser2 parser, int dx)
    {
        AddMove(parser, dx, 0);
    }

    internal static void MoveVertical(ContentParser2 parser, int dy)
    {
        AddMove(parser, 0, dy);
    }

    internal static void AddMove(ContentParser2 parser, int dx, int dy)
    {
        LineSegment segment = new LineSegment();
        segment.SetState(MoveBy(parser, dx, dy));
        parser.GetCurrentObject().GetItems().Add(segment);
    }

    /// <summary>
    /// Each control point is taken relative to the previous one: from (10,10), the offsets (5,0),
    /// (0,5) and (5,5) give (15,10), (15,15) and (20,20), and the current point ends at (20,20).
    /// </summary>
    internal static void AddCurve(ContentParser2 parser, int dx1, int dy1, int dx2, int dy2, int dx3, int dy3)
    {
        BorderStyles curve = new BorderStyles();
        curve.Primary = MoveBy(parser, dx1, dy1);
        curve.Secondary = MoveBy(parser, dx2, dy2);
        curve.Tertiary = MoveBy(parser, dx3, dy3);
        parser.GetCurrentObject().GetItems().Add(curve);
    }

    /// <summary>
    /// Starts a new object at the moved point and appends it to the elements. Later lines and
    /// curves are added to this object.
    /// </summary>
    internal static void AddPathSegment(ContentParser2 parser, int dx, int dy)
    {
        parser.SetCurrentObject(new RenderState());
        parser.GetCurrentObject().SetIsEnabled(true);
        parser.GetCurrentObject().SetIsLocked(true);
        parser.GetCurrentObject().SetStyle(MoveBy(parser, dx, dy));
        parser.GetElements().Add(parser.GetCurrentObject());
    }

    /// <summary>
    /// The count is read only once. If the stack holds exactly count+1 operands, the extra
    /// bottom-most one is popped as the count, for example count 2 with 3 operands. Otherwise the
    /// count is 0.
    /// </summary>
    internal static void RestoreState(ContentParser2 parser, int count)
    {
        if (parser.GetPendingCount().HasValue)
        {
            return;
        }
        if (parser.GetOperandStack().GetCount() == count + 1)
        {
            parser.SetPendingCount(parser.GetOperandStack().Pop());
        }
        else
        {
            parser.SetPendingCount(0);
        }
    }
}
