/*
 * Potentiometer component: an analog input with three pins numbered 1 to 3 in insertion order,
 * carrying the values 1, 12 and 2.
 */
using System;
using System.Collections.Generic;

namespace BralaVia
{
    public class Potenciometer:Component
    {
		public Potenciometer(msComponent strComp)
			:base(strComp)
        {
			Type = CompType.Pot;
			Class = CompClass.AnalogInps;
			PinsQuant = 3;
            PinsList = new List<CompPin>();
            byte uiPinNr = 1;
            PinsList.Add(new CompPin(uiPinNr++,1));
			PinsList.Add(new CompPin(uiPinNr++,12));
			PinsList.Add(new CompPin(uiPinNr++,2));
		}
    }
}
