/// <summary>
/// Handler signature receiving the sender and a StyledElement, returning nothing.
/// </summary>
internal delegate void StyledElementEventHandler(object sender, StyledElement element);
