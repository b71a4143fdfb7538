/// <summary>
/// Delegate for handlers that receive a BoundedItem along with its sender.
/// </summary>
internal delegate void MessageHandler2(object sender, BoundedItem e);
