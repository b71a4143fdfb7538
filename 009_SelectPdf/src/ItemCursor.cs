/// <summary>
/// Enumerator whose typed accessor casts the untyped current item to SourceWrapper.
/// </summary>
internal sealed class ItemCursor : CollectionEnumerator {
	public ImageSource GetCurrentItem2() {
		return (SourceWrapper)((System.Collections.IEnumerator)this).Current;
	}
}
