/*
 * Annunciator component: a digital output whose pin table depends on subtype, with two text lines
 * joined for display.
 */
using System;
using System.Collections.Generic;

namespace BralaVia
{
    public class Annunciator:Component
    {

        private string msTextLine1;
        private string msTextLine2;

//Constructor
        public Annunciator(msComponent strComp)
            : base(strComp)
        {
            Type = CompType.Led;
            Class = CompClass.DigOutputs;
            PinsQuant = 2;  

            // Only subtype 2 gets a third pin; any other subtype keeps two.
            switch (strComp.SubypeId)
            {
                case 2: // con common anode
                    PinsQuant = 3;
                    break;
            }

//creacion de la tabla de pins
            PinsList = new List<CompPin>();
            // Post-increment numbers pins from 1 in insertion order, so subtype 2 yields pins 1,
            // 2, 3.
            byte uiPinNr = 1;
			
            switch (strComp.SubypeId)
            {
                case 2: // con common anode
                    PinsList.Add(new CompPin(uiPinNr++, 9));
                    PinsList.Add(new CompPin(uiPinNr++, 10));
                    PinsList.Add(new CompPin(uiPinNr++, 9));
                    break;
                default:
                    PinsList.Add(new CompPin(uiPinNr++, 9));
                    PinsList.Add(new CompPin(uiPinNr++, 10));
                    break;
            }

        }


        public string GetText() 
        { 
            string result = "";
            result = msTextLine1;
            if (!string.IsNullOrEmpty(msTextLine2))
                result = result + " \n" +  msTextLine2;
            return result;
        }

    }
}
