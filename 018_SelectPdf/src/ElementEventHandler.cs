/// <summary>
/// An event handler in the sender/arguments form that receives ElementEventArgs.
/// </summary>
internal delegate void ElementEventHandler(object sender, ElementEventArgs e);
