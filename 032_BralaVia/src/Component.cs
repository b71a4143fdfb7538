/*
 * Abstract base for simulated components: the constructor copies description, type, subtype and
 * ground pin from an msComponent record, and each subclass then fills PinsList and may overwrite
 * Type and Class. Lookup helpers search PinsList by pin number, Den or State.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

namespace BralaVia
{
    public abstract class Component
    {
        public event EventHandler NewCompEvent;

		public int Number { get; set; }
        public string Den { get; set; }
        public CompType Type { get; set; } 
        public byte SubType { get; set; } 
        public CompClass Class { get; set; } 

		public byte GndPin;

        protected string SimCardDen { get; set; }

        protected byte PinsQuant { get; set; } 

        public List<CompPin> PinsList { get; set; } 
        public List<SimCardPin> IOPinsList { get; set; } 

        public byte State { get; set; } 
        protected Image moPic;
		
//Constructor
        public Component(msComponent strComp)
        {
            // Number starts at 0 and is not taken from the record.
            Number = 0;
            Den = strComp.Den;
            Type = strComp.TypeId; 
            SubType = strComp.SubypeId; 
            GndPin = strComp.GndPin;
            IOPinsList = new List<SimCardPin>();
        }

        public Image Pic
        {
            get { return moPic; }
            set { moPic = value; }
        }


//metodos protegidos

        //agrega los pins de un comp existen en la BDD
        protected virtual void AddPins(byte iSubtype,byte iPinsQuant) { }

        //agrega un pin a la lista
        protected virtual void AddPin(byte iPinNo,  byte iType, string sFunc = "") { }

//metodos publicos

        public virtual void SetState() { }
        public virtual void SetState(string sVal) { }
        /// <summary>
        /// Sets State on the first pin whose Den matches; if none matches, Find returns null and
        /// the assignment throws NullReferenceException, so PinsList must already hold the pin.
        /// </summary>
        public virtual void SetPinState(byte iPinDen, bool bVal) { PinsList.Find(item => item.Den == iPinDen).State = bVal; }
         
		/// <summary>
		/// Returns null both when PinsList is null and when no pin has that number.
		/// </summary>
		public CompPin FindPin(byte iPin)
        {
                if (PinsList != null)
                    return PinsList.Find(item => item.PinNo == iPin);
                else
                    return null;
        }       

		public virtual bool IsON()
		{ return false; }

        /// <summary>
        /// A pin counts as ON here when its State is false; returns the first such pin.
        /// </summary>
        public CompPin FindPinON()
        {
                if (PinsList != null)
                    return PinsList.Find(item => item.State == false);
                else
                    return null;
        }

        public CompPin FindPinByDen(byte iPinDen)
        {
                if (PinsList != null)
                    return PinsList.Find(item => item.Den == iPinDen);
                else
                    return null;
        }

        /// <summary>
        /// Returns -1 when no pin has that number, and 0 when PinsList is null.
        /// </summary>
        public int FindPinIndex(byte iPin)
        {
                if (PinsList != null)
                    return PinsList.FindIndex(item => item.PinNo == iPin);
                else
                    return 0;
        }

        //EVENTOS

        protected void RaiseNewCompEvent(CompEventArgs ev)
        {
           
        }
	}
}
