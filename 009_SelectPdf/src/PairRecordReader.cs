 /// <summary>
 /// Reads two integers from Pending(), takes the first as Y and the second as X, and sets them as
 /// the current point.
 /// </summary>
 sealed class PairRecordReader: PathBuilder2
  {
    public override void Draw(ContentInterpreter state)
    {
      int Value01 = state.Pending().rjm();
      int Value02 = state.Pending().rjm();
      state.Pending().rjk();
      state.CurrentPoint(new PointD(Value02, Value01));
    }
  }
