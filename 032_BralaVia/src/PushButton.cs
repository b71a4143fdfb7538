/*
 * Push button component: a digital input with two pins, numbered 1 and 2.
 */
using System;
using System.Collections.Generic;

namespace BralaVia
{
    public class PushButton:Component
    {

        public event EventHandler PushButtonChangedEvent;

        public PushButton(msComponent strComp): base(strComp)
        {
            Type = CompType.PushButton;
            Class = CompClass.DigInputs;
            PinsQuant = 2;  

            PinsList = new List<CompPin>();

            byte uiPinNr = 1;
            PinsList.Add(new CompPin(uiPinNr++,1));
            PinsList.Add(new CompPin(uiPinNr++,5));
        }

        /// <summary>
        /// Delegates to the base, which sets State on the first pin whose Den equals iPinID.
        /// </summary>
        public override void SetPinState(byte iPinID, bool bVal)
        {
            base.SetPinState(iPinID,bVal);
        }
    }
}
