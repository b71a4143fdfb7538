/// <summary>
/// An event callback in sender-and-arguments form that carries PageEventArgs.
/// </summary>
internal delegate void PageEventHandler( object sender, PageEventArgs e );
