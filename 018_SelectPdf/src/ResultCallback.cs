/// <summary>
/// A callback that receives one LayoutItem and returns nothing.
/// </summary>
internal delegate void ResultCallback(LayoutItem item);
