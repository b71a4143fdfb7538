/// <summary>
/// Bundles a Triplet2 array with an entry count, a depth and a stride, each exposed only through
/// plain get and set methods that do no checks.
/// </summary>
internal sealed class FrameState2
{
  private Triplet2[] entries;
  private int entryCount;
  private int depth;
  private int stride;
  internal Triplet2[] GetEntries() => entries;
  internal void SetEntries(Triplet2[] value) => entries = value;
  internal int GetEntryCount() => entryCount;
  internal void SetEntryCount(int value) => entryCount = value;
  internal int GetDepth() => depth;
  internal void SetDepth(int value) => depth = value;
  internal int GetStride() => stride;
  internal void SetStride(int value) => stride = value;
}
