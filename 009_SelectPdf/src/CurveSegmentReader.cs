/// <summary>
/// Draws curves from the interpreter's pending operands.
/// </summary>
internal sealed class CurveSegmentReader : PathBuilder2
{
    /// <summary>
    /// Adds a curve for each group of six pending operands, then clears the operands.
    /// </summary>
    /// <param name="dchtPostscriptOperatorsStream">The content interpreter.</param>
    public override void Draw(ContentInterpreter dchtPostscriptOperatorsStream) {
		// Operands pushed before the curve operator.
		ObjectDeque dchtEnumerator = dchtPostscriptOperatorsStream.Pending();

        // Loops while at least six operands remain and pops six integers in queue order for each
        // curve. With 14 operands it draws two curves and leaves 2.
        while (dchtEnumerator.GetCount() / 6 > 0)
		    PathBuilder2.AddCurve(dchtPostscriptOperatorsStream, 
			    dchtEnumerator.PopFirstInt(),
			    dchtEnumerator.PopFirstInt(),
			    dchtEnumerator.PopFirstInt(),
			    dchtEnumerator.PopFirstInt(),
                dchtEnumerator.PopFirstInt(),
                dchtEnumerator.PopFirstInt()
		    );

        // Discards any fewer than six leftover operands so they do not carry into the next
        // operator.
        dchtEnumerator.Clear();
    }
}
