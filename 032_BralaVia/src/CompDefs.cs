namespace BralaVia
{
    public enum CompType : byte { Rele, Pot, PushButton, Led, Display7S }

    public enum CompClass : byte { DigInputs, AnalogInps, DigOutputs, Display }

    /// <summary>
    /// The record a Component is built from.
    /// </summary>
    public struct msComponent
    {
        public string Den;
        public CompType TypeId;
        public byte SubypeId;
        public byte GndPin;
    }

    /// <summary>
    /// A pin of a component. Pins are active low (FindPinON looks for State false), so a new pin
    /// starts off.
    /// </summary>
    public class CompPin
    {
        public byte PinNo;
        public byte Den;
        public bool State = true;

        public CompPin(byte iPinNo, byte iDen)
        {
            PinNo = iPinNo;
            Den = iDen;
        }
    }

    /// <summary>
    /// A simulator card pin wired to a component (Component.IOPinsList); no member of it is used.
    /// </summary>
    public class SimCardPin
    {
    }
}
