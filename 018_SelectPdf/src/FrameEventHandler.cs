/// <summary>
/// An event callback in sender-and-arguments form that carries FrameEventArgs.
/// </summary>
internal delegate void FrameEventHandler( object sender, FrameEventArgs e );
