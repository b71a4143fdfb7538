/// <summary>
/// Line operator that turns pending operands into alternating horizontal and vertical segments. An
/// even count is read as dx,dy pairs starting horizontal; an odd count is read as one dx, then
/// dy,dx pairs. For [10, 20, 30] it adds H10, V20, H30, and the operand list is cleared afterwards.
/// </summary>
internal sealed class TrackEventReader : PathBuilder2
{
    public override void Draw( ContentInterpreter interpreter )
    {
        if ( interpreter.Pending().Count() % 2 == 0 )
        {
            while ( interpreter.Pending().Count() > 0 )
            {
                int dx = interpreter.Pending().Shift();
                int dy = interpreter.Pending().Shift();
                PathBuilder2.AddHorizontal( interpreter, dx );
                PathBuilder2.AddVertical( interpreter, dy );
            }
        }
        else
        {
            int first = interpreter.Pending().Shift();
            PathBuilder2.AddHorizontal( interpreter, first );
            while ( interpreter.Pending().Count() > 0 )
            {
                int dy = interpreter.Pending().Shift();
                int dx = interpreter.Pending().Shift();
                PathBuilder2.AddVertical( interpreter, dy );
                PathBuilder2.AddHorizontal( interpreter, dx );
            }
        }
        interpreter.Pending().Clear();
    }
}
