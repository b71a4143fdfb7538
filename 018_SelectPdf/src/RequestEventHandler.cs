/// <summary>
/// An event callback in sender-and-arguments form that carries RequestEventArgs.
/// </summary>
internal delegate void RequestEventHandler( object sender, RequestEventArgs e );
