/*
 * Registers named command-line options under integer ids, then reads an argument array in which
 * each token starting with '-' or '/' turns on a registered option and the next plain token
 * becomes its value. All state lives in one dictionary of CmdLineParameter objects that Parse
 * changes in place. For that reason, AddParam calls must come before Parse, and IsPresent,
 * GetStringValue and the indexer read the results afterwards. Parse never clears earlier flags, so
 * a second Parse on the same instance treats any option it saw before as a repeat.
 */
using System.Collections.Generic;

namespace Mimerex
{
    using System;

    public class CmdLine : IDisposable
    {
        #region

        public class CmdLineParameter
        {
            public string Name = "";
            public bool IsPresent;
            public string Value;

            internal CmdLineParameter()
            {
            }
        }

        #endregion

        #region Variables

        /// <summary>
        /// Keyed by the caller's id; AddParam also keeps each Name distinct within the map.
        /// </summary>
        Dictionary<int, CmdLineParameter> _cmdLineParams = new Dictionary<int, CmdLineParameter>();

        #endregion

        #region Construction

        public CmdLine()
        {
        }

        #endregion

        #region Methods

        public void AddParam(string param, int cmd)
        {
            // Scans every entry and throws InvalidOperationException if either the id or the exact
            // name is already registered.
            foreach (KeyValuePair<int, CmdLineParameter> p in _cmdLineParams)
            {
                if (p.Key == cmd || p.Value.Name.CompareTo(param) == 0)
                {
                    throw new InvalidOperationException();
                }
            }

            CmdLineParameter cmdLineParameter = new CmdLineParameter();
            cmdLineParameter.Name = param;

            _cmdLineParams.Add(cmd, cmdLineParameter);
        }

        public void Parse(string[] cmdline)
        {
            CmdLineParameter current = null;

            foreach (string arg in cmdline)
            {
                // An empty token, or one without a '-' or '/' prefix, goes to the value branch.
                if (arg.Length > 0 && (arg[0] == '-' || arg[0] == '/'))
                    // запись параметра
                {
                    bool bFound = false;

                    // Drops the prefix and lowercases, so "/PageSettings" matches a registration
                    // named "pagesettings".
                    string paramName = arg.Substring(1).ToLower();
                    foreach (CmdLineParameter cmdLineParam in _cmdLineParams.Values)
                    {
                        if (paramName.ToLower() == cmdLineParam.Name.ToLower())
                        {
                            if (cmdLineParam.IsPresent)
                            {
                                throw new CmdLineException(string.Format("Error: multiple definition of '{0}'", paramName));
                            }

                            cmdLineParam.IsPresent = true;
                            // Remembers the option that is waiting for a value; if another option
                            // comes next, this one stays present with a null Value.
                            current = cmdLineParam;
                            bFound = true;
                            break;
                        }
                    }

                    if (!bFound)
                    {
                        throw new CmdLineException(string.Format("Error: unknown parameter '{0}'", paramName));
                    }
                }
                else
                {
                    if (current != null)
                    {
                        current.Value = arg;
                        // Clearing current allows one value per option; a second plain token in a
                        // row is reported as unbound.
                        current = null;
                    }
                    else
                    {
                        throw new CmdLineException(string.Format("Error: unbound value '{0}'", arg));
                    }
                }
            }
        }

        /// <summary>
        /// Throws KeyNotFoundException for an id that was never passed to AddParam; the same holds
        /// for GetStringValue and the indexer.
        /// </summary>
        public bool IsPresent(int cmd)
        {
            return _cmdLineParams[cmd].IsPresent;
        }

        public string GetStringValue(int cmd)
        {
            return _cmdLineParams[cmd].Value;
        }

        #endregion

        public CmdLineParameter this[int cmd] => _cmdLineParams[cmd];

        #region IDisposable Members
        public void Dispose()
        {
        }
        #endregion
    }
}
