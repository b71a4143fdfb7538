/// <summary>
/// Enumerator whose CurrentItem casts GetCurrentItem's value to NativeBookmark.
/// </summary>
internal sealed class ItemEnumerator4 : CollectionEnumerator, IItemSource, System.Collections.IEnumerator
{
  [System.Runtime.CompilerServices.SpecialName]
  public NativeBookmark CurrentItem() => (NativeBookmark) this.GetCurrentItem();
}
