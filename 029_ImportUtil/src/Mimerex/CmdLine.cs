using System;
using System.Collections.Generic;


namespace Mimerex
{
    /// <summary>
    /// Parses and stores the command line parameters
    /// </summary>
    /// <remarks>
    /// To use the CmdLine, the client is required to perform the following steps:
    /// 1...Add all acceptable parameters (AddParam)
    /// 2...Parse the cmd line with Parse()
    /// 3...Use the indexer[] and acces the cmdline params/values
    /// 4...Call Dispose
    /// </remarks>
    public class CmdLine : IDisposable
    {
        /// <summary>
        /// Hashtable saving the params order
        /// </summary>
        private Dictionary<int, CmdLineParameter> _cmdLineParams = new Dictionary<int, CmdLineParameter>();

        /// <summary>
        /// Addt an acceptable cmd-param
        /// </summary>
        public void AddParam(string param, int cmd)
        {
            // check if the param already exists...
            foreach (KeyValuePair<int, CmdLineParameter> pair in _cmdLineParams)
            {
                // if not, throw an exc.
                CmdLineParameter sttParam = pair.Value;
                // Both the numeric id and the name must be unique; reusing either throws before
                // anything is stored, so the dictionary never holds a half-registered entry.
                if (pair.Key.Equals(cmd) || sttParam.Name.CompareTo(param) == 0)
                {
                    // throw a cmdline-exc
                    throw new InvalidOperationException();
                }
            }
            // store the param
            CmdLineParameter obj = new CmdLineParameter();
            obj.Name = param;
            // The int id is the dictionary key, so IsPresent, GetStringValue and the indexer throw
            // KeyNotFoundException for an id never passed to AddParam.
            _cmdLineParams.Add(cmd, obj);
        }

        /// <summary>
        /// parses the command line
        /// </summary>
        public void Parse(string[] cmdline)
        {
            // because of the params without names and only values, I need a parser-state-info
            CmdLineParameter last = null;
            // we'll have to parse the string array ourself... stupid life ;)
            foreach (string param in cmdline)
            {
                // An empty argument skips the switch test and falls through to value binding, so
                // it can become a parameter's value or raise "unbound value".
                if (param.Length > 0)
                {
                    // Any argument starting with '-' or '/' is treated as a switch, so a value
                    // such as a negative number or a path beginning with '/' is rejected as an
                    // unknown parameter.
                    if (param[0] == '-' || param[0] == '/')
                    {
                        bool bOk = false;
                        // Matching is exact and case-sensitive after dropping the one prefix char:
                        // "-Input" or "--input" do not match "input".
                        string parseParam = param.Substring(1);
                        foreach (CmdLineParameter icmd in _cmdLineParams.Values)
                        {
                            if (parseParam.CompareTo(icmd.Name) == 0)
                            {
                                // A switch may appear only once; a second occurrence throws
                                // instead of overwriting the first value.
                                if (icmd.IsPresent)
                                    throw new CmdLineException(string.Format("Error: multiple definition of '{0}'", parseParam));
                                icmd.IsPresent = true;
                                // Remember the switch so the next non-switch argument binds to it;
                                // a following switch simply leaves the earlier one without a
                                // value.
                                last = icmd;
                                bOk = true;
                                break;
                            }
                        }
                        if (bOk)
                            continue;
                        throw new CmdLineException(string.Format("Error: unknown parameter '{0}'", parseParam));
                    }
                }

                // lets do some proteckt ;)
                if (last != null)
                {
                    // Each switch takes at most one value; clearing "last" makes a second
                    // consecutive value an unbound-value error.
                    last.Value = param;
                    last = null;
                }
                else
                    throw new CmdLineException(string.Format("Error: unbound value '{0}'", param));
            } // foreach
        } // Parse()

        /// <summary>
        /// returns true/false if the parameter was spezified by the client
        /// </summary>
        public bool IsPresent(int cmd)
        {
            // Throws KeyNotFoundException for an id that was never registered.
            return _cmdLineParams[cmd].IsPresent;
        }

        /// <summary>
        /// returns a string value for a spezified command
        /// </summary>
        public string GetStringValue(int cmd)
        {
            return _cmdLineParams[cmd].Value;
        }

        #region Properties

        public CmdLineParameter this[int cmd]
        {
            get
            {
                return _cmdLineParams[cmd];
            }
        }

        #endregion

        #region structures

        /// <summary>
        /// Per-switch parse state; Value stays null when the switch was given without a following
        /// value, which callers use to detect a missing argument.
        /// </summary>
        public class CmdLineParameter
        {
            public string Name = "";
            public bool IsPresent = false;
            public string Value = null;

            /// <summary>
            /// Internal constructor so only CmdLine creates entries through AddParam.
            /// </summary>
            internal CmdLineParameter() { }
        }

        #endregion Structures


        #region IDisposable Members

        /// <summary>
        /// Holds no unmanaged resources; calling it releases nothing.
        /// </summary>
        public void Dispose()
        {
        }

        #endregion
    }

    /// <summary>
    /// Thrown by Parse for duplicate, unknown or unbound arguments; the message is meant to be
    /// shown to the user as is.
    /// </summary>
    public class CmdLineException : Exception
    {
        #region ctor

        public CmdLineException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }

        public CmdLineException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        public CmdLineException(string message)
            : base(message)
        {
        }

        public CmdLineException()
            : base()
        {
        }

        #endregion
    }
}
