/// <summary>
/// Reads a count-prefixed table of 16-bit offsets, then parses one entry at this table's offset
/// plus each value, but only on the first GetEntries call.
/// </summary>
internal sealed class EntryTable : DocumentElement
{
  private ushort[] _offsets;
  private PatternMatcher[] _entries;
  public PatternMatcher[] GetEntries()
  {
    if (_entries == null)
    {
      // GetEntries must follow ReadFrom, which sets _offsets.
      _entries = new PatternMatcher[_offsets.Length];
      for (int i = 0; i < _entries.Length; i++)
      {
        _entries[i] = ReadEntry(GetSource(), _offsets[i]);
      }
    }
    return _entries;
  }
  private PatternMatcher ReadEntry(BinaryPacketReader _R, ushort _Offset)
  {
    // Saving and restoring the position lets a lazy read leave the shared reader unmoved.
    _R.PushPosition();
    long offset = Offset() + _Offset;
    _R.Seek(offset, System.IO.SeekOrigin.Begin);
    PatternMatcher entry = new PatternMatcher(GetOwner());
    entry.ReadFrom(_R);
    entry.Offset(offset);
    _R.PopPosition();
    return entry;
  }
  /// <summary>
  /// Reads this instance from reader.
  /// </summary>
  /// <param name="_R">The reader from which data should be read.</param>
  public override void ReadFrom(BinaryPacketReader _R)
  {
    ushort n = _R.ReadUInt16();
    _offsets = new ushort[n];
    for (int i = 0; i < n; i++)
    {
      _offsets[i] = _R.ReadUInt16();
    }
  }
}
