/*
 * Event handler signature receiving the sender and a PageRangeEventArgs argument.
 */
namespace Select.Pdf
{
    internal delegate void ItemActivatedHandler(object sender, PageRangeEventArgs e);
}
