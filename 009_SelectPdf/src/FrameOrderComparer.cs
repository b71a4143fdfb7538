/*
 * Orders PlacedText items for reading: lower sort order first, then by bounds Y, then by bounds X.
 * Comparing any other object type throws.
 */
using System;
using System.Collections;

internal sealed class FrameOrderComparer : IComparer
{
  public int Compare(object x, object y)
  {
    if (!(x is PlacedText) || !(y is PlacedText))
      throw new Exception(StringResolver.Decode(-75732086));
    PlacedText first = (PlacedText) x;
    PlacedText second = (PlacedText) y;
    if (first.GetSortOrder() < second.GetSortOrder())
      return -1;
    if (first.GetSortOrder() > second.GetSortOrder())
      return 1;
    if (first.GetBounds().Y != second.GetBounds().Y)
      return first.GetBounds().Y.CompareTo(second.GetBounds().Y);
    return first.GetBounds().X != second.GetBounds().X ? first.GetBounds().X.CompareTo(second.GetBounds().X) : -1;
  }
}
