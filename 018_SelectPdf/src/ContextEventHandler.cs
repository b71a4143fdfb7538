/// <summary>
/// An event handler in the sender/arguments form that receives SessionEventArgs.
/// </summary>
internal delegate void ContextEventHandler(object sender, SessionEventArgs e);
