/// <summary>
/// A callback that is handed a FlagHolder during layout.
/// </summary>
internal delegate void LayoutCallback(FlagHolder holder);
