using System;
using System.Collections.Generic;
using System.Text;

namespace SYTAREX.Services
{//class
    /// <summary>
    /// Dictionary of setting names to values, used to build a single Set command for the local
    /// service. Keys are unique, so adding a name twice throws.
    /// </summary>
    public class IWDictionary : Dictionary<string, string>
    {//class start

        //constructor that initializes dictionary and 
        //imports from an array
        public IWDictionary(params string[] Variables) 
        {//constructor start
            // Arguments come as name, value pairs, so an odd count means a name with no value.
            if (Variables.Length % 2 != 0)
            {//then
                throw new Exception("Variable pairing mismatch.");
            }//then

            for (int p = 0; p < Variables.Length / 2; p++)
            {//loop 
                // Pair p uses slots 2p and 2p+1; for ("A","1","B","2") this adds A=1 and B=2.
                Add(Variables[p * 2], Variables[(p * 2) + 1]);
            }//loop
        }//constructor end

        //creates the SET command
        public string SetCommand(bool Response = false) 
        {//method start
            StringBuilder Items = new StringBuilder();

            foreach (string key in Keys)
            {//loop
                // Keys and values are written as they are, with nothing escaped, so a value that
                // contains a comma or brace changes the command text.
                Items.Append(String.Format(", {0} = {1}", key, this[key]));
            }//loop

            string SetItem = "";
            if (!Response) 
            {//then
                SetItem = "/nr";                
            }//then

            // Each item already starts with ", ", so two entries give "{Set /nr, A = 1, B = 2}";
            // with Response true the flag is dropped and the result is "{Set , A = 1, B = 2}".
            return String.Format("{{Set {1}{0}}}", Items, SetItem);           
        }//method end




        public void Debug() 
        {//method start
            int LongestKeyLength = 0;
            foreach (string key in Keys)
            {//loop
                if (key.Length > LongestKeyLength) 
                {//then
                        LongestKeyLength = key.Length;
                }//then
            }//loop

            foreach (string key in Keys)
            {//loop
            }//loop
        }//method end


    }//class end
}
