/// <summary>
/// Reports a plain size directly, while full bounds need a DocumentEngine to compute them.
/// </summary>
internal interface ISizeProvider {
    System.Drawing.SizeF GetSize();
    IBoundsProvider GetBounds(DocumentEngine engine);
}
