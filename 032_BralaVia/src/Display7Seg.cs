/*
 * Seven-segment display component whose pin table is chosen by subtype. The constructor sets the
 * pin count for known subtypes, creates an empty PinsList and then calls AddPins, which appends
 * pins numbered from 1 in a fixed per-subtype order. SetState keeps the latest display string in
 * msDisplayVal for subclasses or other members to read.
 */
using System;
using System.Collections.Generic;

namespace BralaVia
{
    public class Display7Seg:Component
    {

        /// <summary>
        /// Last value passed to SetState; null until SetState is first called.
        /// </summary>
        protected string msDisplayVal;

        public Display7Seg(msComponent strComp)
            : base(strComp)
        {
            Type = CompType.Display7S;
            Class = CompClass.Display;
            // This default of 10 holds for any subtype without its own assignment below, including
            // unlisted ones.
            PinsQuant = 10;

            // Subtypes 16 and 17 set 14, 12 sets 22, 22 sets 12 and 23 sets 16; cases with only a
            // break keep the default 10. For example, subtype 16 leaves the switch with PinsQuant
            // 14, which AddPins receives as iPinsQuant.
            switch (strComp.SubypeId)
            {
                case 4:
                case 8:
                case 11:
                case 20:
                case 21:
                    PinsQuant = 10;
                    break;
                case 16:
                    PinsQuant = 14;
                    break;
                case 17:
                    PinsQuant = 14;
                    break;
                case 12:
                    PinsQuant = 22;
                    break;
                case 9:
                    break;
                case 10:
                    break;
                case 13:
                    break;
                case 14:
                    break;
                case 15:
                    break;
                case 18:
                    break;
                case 19:
                    break;
                case 22:
                    PinsQuant = 12;
                    break;
                case 23:
                    PinsQuant = 16;
                    break;
            }

//creacion de la tabla de pins
            PinsList = new List<CompPin>();
            // PinsList must exist before this call, since AddPins only appends; being virtual, the
            // call also reaches any override in a further subclass.
            AddPins(strComp.SubypeId,PinsQuant);
        }

        /// <summary>
        /// Only the subtype chooses a branch; a subtype with no case, such as 9, 10, 14, 15, 18 or
        /// 19, adds nothing and leaves PinsList empty.
        /// </summary>
        protected override void AddPins(byte iSubtype, byte iPinsQuant)
        {
            // Starting at 1 here means every branch numbers its first pin 1, including subtype 23,
            // which sets no start value of its own.
            byte uiPinNr = 1;

    
            switch (iSubtype)
            {
                // Subtypes 4, 8, 11 and 13 share one layout of 10 pins, numbered 1 to 10.
                case 4:   //ce
                case 8:   //ce
                case 11:  //ce
                case 13:  //ce
				uiPinNr = 1;
                    // Each Add uses the current counter and then increments it, so A is pin 1, B
                    // pin 2, DP pin 8 and GND pin 10.
                    PinsList.Add(new CompPin(uiPinNr++,22));  // A
                    PinsList.Add(new CompPin(uiPinNr++,18));  // B
                    PinsList.Add(new CompPin(uiPinNr++,19));  // C
                    PinsList.Add(new CompPin(uiPinNr++,17));  // D
                    PinsList.Add(new CompPin(uiPinNr++,16));  // E
                    PinsList.Add(new CompPin(uiPinNr++,22));  // F
                    PinsList.Add(new CompPin(uiPinNr++,20));  // G
                    PinsList.Add(new CompPin(uiPinNr++,15));  // DP
                    PinsList.Add(new CompPin(uiPinNr++,14));  // COM + COL PUNTOS
                    PinsList.Add(new CompPin(uiPinNr++,13));  // GND
                    break;


                // Subtypes 20 and 21 share a second 10-pin layout with a different value order.
                case 20:
                case 21:
				uiPinNr = 1;
                    PinsList.Add(new CompPin(uiPinNr++,19));
                    PinsList.Add(new CompPin(uiPinNr++,18));
                    PinsList.Add(new CompPin(uiPinNr++,22));
                    PinsList.Add(new CompPin(uiPinNr++,17));
                    PinsList.Add(new CompPin(uiPinNr++,16));
                    PinsList.Add(new CompPin(uiPinNr++,20));
                    PinsList.Add(new CompPin(uiPinNr++,15));
                    PinsList.Add(new CompPin(uiPinNr++,22));
                    PinsList.Add(new CompPin(uiPinNr++,14));
                    PinsList.Add(new CompPin(uiPinNr++,13));
                    break;


                // Subtype 16 adds 13 pins, numbered 1 to 13.
                case 16:
				uiPinNr = 1;
                    PinsList.Add(new CompPin(uiPinNr++,17));
                    PinsList.Add(new CompPin(uiPinNr++,16));
                    PinsList.Add(new CompPin(uiPinNr++,20));
                    PinsList.Add(new CompPin(uiPinNr++,15));
                    PinsList.Add(new CompPin(uiPinNr++,19));
                    PinsList.Add(new CompPin(uiPinNr++,25));
                    PinsList.Add(new CompPin(uiPinNr++,26));
                    PinsList.Add(new CompPin(uiPinNr++,14));
                    PinsList.Add(new CompPin(uiPinNr++,24));
                    PinsList.Add(new CompPin(uiPinNr++,23));
                    PinsList.Add(new CompPin(uiPinNr++,18));
                    PinsList.Add(new CompPin(uiPinNr++,13));
                    PinsList.Add(new CompPin(uiPinNr++,22));
                    break;

                // Subtype 17 adds 14 pins, numbered 1 to 14.
                case 17:
				uiPinNr = 1;
                    PinsList.Add(new CompPin(uiPinNr++,22));
                    PinsList.Add(new CompPin(uiPinNr++,23));
                    PinsList.Add(new CompPin(uiPinNr++,24));
                    PinsList.Add(new CompPin(uiPinNr++,17));
                    PinsList.Add(new CompPin(uiPinNr++,16));
                    PinsList.Add(new CompPin(uiPinNr++,15));
                    PinsList.Add(new CompPin(uiPinNr++,20));
                    PinsList.Add(new CompPin(uiPinNr++,27));
                    PinsList.Add(new CompPin(uiPinNr++,26));
                    PinsList.Add(new CompPin(uiPinNr++,25));
                    PinsList.Add(new CompPin(uiPinNr++,19));
                    PinsList.Add(new CompPin(uiPinNr++,14));
                    PinsList.Add(new CompPin(uiPinNr++,13));
                    PinsList.Add(new CompPin(uiPinNr++,18));
                    break;

                // Subtype 12 adds 14 pins, numbered 1 to 14.
                case 12:
				uiPinNr = 1;
                    PinsList.Add(new CompPin(uiPinNr++,17));
                    PinsList.Add(new CompPin(uiPinNr++,23));
                    PinsList.Add(new CompPin(uiPinNr++,24));
                    PinsList.Add(new CompPin(uiPinNr++,16));
                    PinsList.Add(new CompPin(uiPinNr++,20));
                    PinsList.Add(new CompPin(uiPinNr++,27));
                    PinsList.Add(new CompPin(uiPinNr++,26));
                    PinsList.Add(new CompPin(uiPinNr++,18));
                    PinsList.Add(new CompPin(uiPinNr++,13));
                    PinsList.Add(new CompPin(uiPinNr++,25));
                    PinsList.Add(new CompPin(uiPinNr++,19));
                    PinsList.Add(new CompPin(uiPinNr++,15));
                    PinsList.Add(new CompPin(uiPinNr++,14));
                    PinsList.Add(new CompPin(uiPinNr++,22));
                    break;

                // Subtype 22 adds 11 pins, numbered 1 to 11.
                case 22:
				uiPinNr = 1;
                    // A gets pin 1 and G pin 7; DP3 becomes pin 8, MEX pin 9 and EEX pin 10.
                    PinsList.Add(new CompPin(uiPinNr++,17));  // A
                    PinsList.Add(new CompPin(uiPinNr++,16));  // B
                    PinsList.Add(new CompPin(uiPinNr++,20));  // C
                    PinsList.Add(new CompPin(uiPinNr++,15));  // D
                    PinsList.Add(new CompPin(uiPinNr++,19));  // E
                    PinsList.Add(new CompPin(uiPinNr++,14));  // F
                    PinsList.Add(new CompPin(uiPinNr++,24));  // G
                    PinsList.Add(new CompPin(uiPinNr++,23));  // DP3
                    PinsList.Add(new CompPin(uiPinNr++,18));  // MEX
                    PinsList.Add(new CompPin(uiPinNr++,13));  // EEX
                    PinsList.Add(new CompPin(uiPinNr++,22));
                    break;



                // Subtype 23 adds 13 pins, numbered 1 to 13 because the counter is still at its
                // starting value.
                case 23:
                    // A through G take pins 1 to 7, DP3 pin 8, ME pin 9 and EE pin 10.
                    PinsList.Add(new CompPin(uiPinNr++,22));  // A
                    PinsList.Add(new CompPin(uiPinNr++,23));  // B
                    PinsList.Add(new CompPin(uiPinNr++,16));  // C
                    PinsList.Add(new CompPin(uiPinNr++,17));  // D
                    PinsList.Add(new CompPin(uiPinNr++,24));  // E
                    PinsList.Add(new CompPin(uiPinNr++,20));  // F
                    PinsList.Add(new CompPin(uiPinNr++,25));  // G
                    PinsList.Add(new CompPin(uiPinNr++,18));  // DP3
                    PinsList.Add(new CompPin(uiPinNr++,18));  // ME
                    PinsList.Add(new CompPin(uiPinNr++,15));  // EE
                    PinsList.Add(new CompPin(uiPinNr++,13));
                    PinsList.Add(new CompPin(uiPinNr++,19));
                    PinsList.Add(new CompPin(uiPinNr++,14));
                    break;

            }
        }

        /// <summary>
        /// Stores the string as given, replacing any earlier value; no validation or pin update
        /// happens here.
        /// </summary>
        public override void SetState(string sVal)
        {
            msDisplayVal = sVal;
        }



   }
}
