using System;

namespace SYTAREX.Services
{//class start
    public class IWVariable
    {//class start
        public string Name;
        public string Value;


        public IWVariable() 
        {//constructor start
            Name = "";
            Value = "";
        }//constructor end

        public IWVariable(string name, string value) 
        {//constructor start
            Name = name;
            Value = value;
        }//constructor end

        public string Join() 
        {//method start
            // The spacing matches what SetCommand writes for each item.
            return Name + " = " + Value;
        }//method end

        /// <summary>
        /// Splits at the first "=", so "a = b = c" gives Name "a" and Value "b = c".
        /// </summary>
        public void Split(string item) 
        {//split string into two pieces
            int Index = item.IndexOf("=");
            // When there is no "=" or it is the first character, Name and Value stay as they were.
            if (Index > 0) 
            {//split string into two pieces
                Name = item.Substring(0,Index).Trim();
                Value = item.Substring(Index + 1).Trim();
            }//split string into two pieces
        }//method end
    }//class end
}
