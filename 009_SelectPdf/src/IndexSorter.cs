/*
 * Sorts items indirectly. SortIndices lets a subclass capture the items through Initialize, then
 * quicksorts an array of positions 0 to count-1 using the subclass's Compare on those positions.
 * It returns the positions in sorted order, and the items themselves never move.
 */
using System.Diagnostics.CodeAnalysis;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.IO.Compression;
using System.Security;
using System.Security.Cryptography;
using System.Security.Policy;
using System.Web;
using Microsoft.Extensions.Logging;
using Microsoft.Win32;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using Newtonsoft.Json.Linq;

internal abstract class IndexSorter<T0>
{
  /// <summary>
  /// Indirect indexing is used for sorting to avoid large copies component during sorting
  /// </summary>
  internal abstract int Compare(
    int first,
    int second);

  /// <summary>Prepares the components that are sorted</summary>
  internal abstract void Initialize(
    T0[] items,
    int count);

  /// <summary>
  /// Partitions Hoare-style around the middle element's position. After each split it recurses into
  /// the smaller side and loops on the larger one, which keeps recursion depth logarithmic in the
  /// range size.
  /// </summary>
  private void QuickSort(int[] indices, int low, int high)
  {
    do
    {
      int index1 = low;
      int index2 = high;
      // The pivot is an item position copied out of the array, so later swaps cannot change it;
      // for low 0 and high 2 it is indices[1].
      int pivot = indices[index1 + (index2 - index1 >> 1)];
      while (true)
      {
        while (index1 < indices.Length && this.Compare(pivot, indices[index1]) > 0)
          ++index1;
        while (index2 >= 0 && this.Compare(pivot, indices[index2]) < 0)
          --index2;
        if (index1 > index2)
          break;
        if (index1 < index2)
        {
          int num = indices[index1];
          indices[index1] = indices[index2];
          indices[index2] = num;
        }
        ++index1;
        --index2;
        if (index1 > index2)
          break;
      }
      if (index2 - low > high - index1)
      {
        if (index1 < high)
          this.QuickSort(indices, index1, high);
        high = index2;
      }
      else
      {
        if (low < index2)
          this.QuickSort(indices, low, index2);
        low = index1;
      }
    }
    while (low < high);
  }

  internal int[] SortIndices(T0[] items, int count)
  {
    // Initialize must run first because Compare reads whatever it prepared.
    this.Initialize(items, count);
    int[] indices = new int[count];
    for (int index = 0; index < count; ++index)
      indices[index] = index;
    if (count > 1)
      this.QuickSort(indices, 0, count - 1);
    return indices;
  }
}
