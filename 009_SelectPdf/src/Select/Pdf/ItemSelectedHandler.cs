/*
 * Event handler signature receiving the sender and a ValueChangedEventArgs argument.
 */
namespace Select.Pdf
{
    internal delegate void ItemSelectedHandler(object sender, ValueChangedEventArgs e);
}
