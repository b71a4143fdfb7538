/*
 * Collects error and warning messages as a list of ErrorItem, each pairing a level with text.
 * Callers add items through the Add overloads, which return the new item, then read the list back
 * through ContainsErrors, ToStringWarnings and IsEmpty.
 */
using System;
using System.Collections.Generic;
using System.Text;

namespace SYTAREX.Services
{
    public class ErrorList : List<ErrorItem>
    {
        public ErrorList() { }

        /// <summary>
        /// Wraps the text in an ErrorItem whose Level keeps the enum's default value; returning the
        /// item lets the caller change it after it has been added.
        /// </summary>
        public ErrorItem Add(String text)
        {
            ErrorItem ei = new ErrorItem(text);
            this.Add(ei);
            return ei;
        }

        public ErrorItem Add(ErrorLevels level, String text)
        {
            ErrorItem ei = new ErrorItem(level, text);
            this.Add(ei);
            return ei;
        }   

        /// <summary>
        /// Joins warning texts with a line break between them and none before the first; with no
        /// warnings the result is "".
        /// </summary>
        public String ToStringWarnings()
        {
            StringBuilder output = new StringBuilder();

            foreach (ErrorItem ei in this)
            {
                if (ei.Level == ErrorLevels.Warning)
                {
                    if (output.Length != 0) { output.AppendLine(); }
                    output.Append(ei.Text);                    
                }
            }

            return output.ToString();
        }

        /// <summary>
        /// Only items at ErrorLevels.Error count, so a list holding only warnings gives false.
        /// </summary>
        public bool ContainsErrors
        {
            get
            {

                foreach (ErrorItem ei in this)
                {
                    if (ei.Level == ErrorLevels.Error)
                    {
                        return true;
                    }
                }

                return false;
            }
        }

        public bool IsEmpty
        {
            get
            {
                return (Count == 0);
            }
        }

    }

    public class ErrorItem
    {
        public ErrorLevels Level;

        public string Text = string.Empty;

        public ErrorItem(string text)
        {
            Text = text;
        }

        public ErrorItem(ErrorLevels level, string text) 
        {
            Level = level;
            Text = text;
        }
    }
}
