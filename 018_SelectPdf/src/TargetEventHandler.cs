/// <summary>
/// An event callback in sender-and-arguments form that carries TargetEventArgs.
/// </summary>
internal delegate void TargetEventHandler( object sender, TargetEventArgs e );
