/*
 * Event handler signature receiving the sender and a SourceCursor argument.
 */
namespace Select.Pdf
{
    internal delegate void ItemEventHandler(object sender, SourceCursor e);
}
