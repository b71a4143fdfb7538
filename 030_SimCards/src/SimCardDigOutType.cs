/*
 * Byte-backed selector for a digital output kind: plain outputs or displays.
 */
namespace SimCards
{
    public enum SimCardDigOutType : byte
    {
        DigOuts = 0,
        Displays = 1,
    }
}
