/*
 * Byte-backed identifiers for the motherboard and its daughter input sources.
 */
namespace SimCards
{
    public enum DaughterInputsID : byte
    {
        MotherBoard = 0,
        Inp64_1 = 1,
        Inp64_2 = 2,
        ADC11 = 3,
    }
}
