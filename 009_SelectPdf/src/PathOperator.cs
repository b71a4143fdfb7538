/// <summary>
/// Reads seven integers in order from the interpreter's pending source and calls rjk on it. It then
/// issues two AddCurve calls, the first with the first four values and the second with the last
/// three and the negated third value, so the end returns to the starting height, with zeros in the
/// remaining argument slots.
/// </summary>
internal sealed class PathOperator : PathBuilder2
{
    public override void Draw(ContentInterpreter annotation)
    {
        int action = annotation.Pending().rjp();

        int fObjects = annotation.Pending().rjp(),
            bObjects = annotation.Pending().rjp(),
            fLinks = annotation.Pending().rjp(),

            fHTML = annotation.Pending().rjp(),
            bHTML = annotation.Pending().rjp(),
            fFonts = annotation.Pending().rjp();

        annotation.Pending().rjk();

        AddCurve(annotation, action, 0, fObjects, bObjects, fLinks, 0);

        AddCurve(annotation, fHTML, 0, bHTML, -bObjects, fFonts, 0);
    }
}
