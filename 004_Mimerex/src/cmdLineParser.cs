/*
 * Parses command-line switches. Callers register each switch name under an integer key. Parse then
 * marks each switch it sees and binds the following non-switch argument as that switch's value.
 * Indexers return the per-switch record. Registration must finish before Parse, because Parse only
 * recognises names already added.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Mimerex
{
    public class CmdLine : IDisposable
    {
        /// <summary>
        /// Keyed by the caller's integer, with one record per registered switch.
        /// </summary>
        private Dictionary<int, CmdLineParameter> _cmdLineParams = new Dictionary<int, CmdLineParameter>();
        public class CmdLineParameter
        {
            public string Name = "";
            public bool IsPresent;
            public string Value;
            internal CmdLineParameter() { ; }
        }

        public CmdLine()
        {
        }

        /// <summary>
        /// Throws InvalidOperationException for a duplicate key or an exact-case duplicate name,
        /// although Parse compares names without regard to case.
        /// </summary>
        public void AddParam(string param, int cmd)
        {
            foreach (KeyValuePair<int, CmdLineParameter> kvp in _cmdLineParams)
            {
                if (kvp.Key == cmd || kvp.Value.Name.CompareTo(param) == 0)
                {
                    throw new InvalidOperationException();
                }
            }

            var newCmd = new CmdLineParameter();
            newCmd.Name = param;
            _cmdLineParams.Add(cmd, newCmd);
        }

        /// <summary>
        /// "/csv out.csv /where" sets csv to "out.csv" and marks where present with a null Value. A
        /// second value in a row, or a value before any switch, throws "unbound value". Any
        /// argument starting with '-' or '/' is taken as a switch, so such text cannot be a value.
        /// </summary>
        public void Parse(string[] cmdline)
        {
            CmdLineParameter currentToBind = null;
            foreach (var arg in cmdline)
            {
                if (arg.Length > 0 && (arg[0] == '-' || arg[0] == '/'))
                {
                    bool ok = false;
                    string argname = arg.Substring(1).ToLower();
                    foreach (CmdLineParameter p in _cmdLineParams.Values)
                    {
                        if (argname.ToLower() == p.Name.ToLower())
                        {
                            if (p.IsPresent)
                            {
                                throw new CmdLineException(string.Format("Error: multiple definition of '{0}'", argname));
                            }
                            p.IsPresent = true;
                            currentToBind = p;
                            ok = true;
                            break;
                        }
                    }

                    if (ok)
                    {
                        continue;
                    }

                    throw new CmdLineException(string.Format("Error: unknown parameter '{0}'", argname));
                }

                // Each switch takes at most one value; clearing currentToBind makes any further
                // bare argument an error.
                if (currentToBind != null)
                {
                    currentToBind.Value = arg;
                    currentToBind = null;
                }
                else throw new CmdLineException(string.Format("Error: unbound value '{0}'", arg));
            }
        }

        /// <summary>
        /// Reading an unregistered key throws KeyNotFoundException from the dictionary.
        /// </summary>
        public bool IsPresent(int cmd)
        {
            return _cmdLineParams[cmd].IsPresent;
        }

        public string GetStringValue(int cmd)
        {
            return _cmdLineParams[cmd].Value;
        }

        public CmdLineParameter this[int cmd]
        {
            get
            {
                return _cmdLineParams[cmd];
            }
        }

        public void Dispose()
        {
        }
    }

    /// <summary>
    /// Thrown by Parse for unknown, repeated or unbound arguments; Main prints its Message and the
    /// help text.
    /// </summary>
    public class CmdLineException : Exception
    {
        public CmdLineException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }

        public CmdLineException(string message, Exception innerException) : base(message, innerException)
        {
        }

        public CmdLineException(string message) : base(message)
        {
        }

        public CmdLineException()
        {
        }
    }
}
