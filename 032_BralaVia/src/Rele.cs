/*
 * Relay component classed as a digital input, with two pins numbered 1 and 2 whose values are 2
 * then 1.
 */
using System;
using System.Collections.Generic;

namespace BralaVia
{
	public class Rele:Component
	{
        public Rele(msComponent strComp): base(strComp)
        {
            Type = CompType.Rele;
            Class = CompClass.DigInputs;
            PinsQuant = 2;  
            PinsList = new List<CompPin>();
            byte uiPinNr = 1;
			
            PinsList.Add(new CompPin(uiPinNr++,2));
            PinsList.Add(new CompPin(uiPinNr++,1));
        }
    }
}
