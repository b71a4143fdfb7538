/// <summary>
/// A callback that takes a single RequestArgs and no sender parameter, unlike the other event
/// delegates.
/// </summary>
internal delegate void ResponseHandler( RequestArgs args );
