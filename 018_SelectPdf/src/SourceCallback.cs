/// <summary>
/// A callback that is handed one positioned region.
/// </summary>
internal delegate void SourceCallback(PositionedRegion region);
