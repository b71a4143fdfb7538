/*
 * Event handler signature receiving the sender and a BufferSizeEventArgs argument.
 */
namespace Select.Pdf
{
    internal delegate void ItemChangedHandler(object sender, BufferSizeEventArgs e);
}
