/*
 * Keeps library-wide settings in static fields, so every caller in the application domain reads
 * the same values. The public properties only store and return them, except LogFileName, which is
 * write-only and passes the path straight to DiagnosticLog. IsRestrictedEngineAvailable combines
 * the two engine switches with an environment variable into one yes/no answer and logs each
 * outcome through DiagnosticLog.
 */
using System;
using System.Diagnostics;

namespace SelectPdf
{
    /// <summary>
    /// This class holds global properties for Select.Pdf library.
    /// </summary>
    public class GlobalProperties
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private static string licenseKey;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private static string htmlEngineFullPath;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private static string pdfToolsFullPath;

        /// <summary>
        /// Defaults are restricted engine off and fallback on, so by default
        /// IsRestrictedEngineAvailable depends only on the environment variable it reads.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private static bool enableRestrictedRenderingEngine = false;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private static bool enableFallbackToRestrictedRenderingEngine = true;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private static bool forceDenyLocalFileAccess = false;

        /// <summary>
        /// Sets the license key needed to run Select.Pdf library.
        /// </summary>
        public static string LicenseKey
        {
            get
            {
                return licenseKey;
            }
            set
            {
                licenseKey = value;
            }
        }

        /// <summary>
        /// Gets or sets the full path to html engine (including html engine file).
        /// </summary>
        public static string HtmlEngineFullPath
        {
            get
            {
                return htmlEngineFullPath;
            }
            set
            {
                htmlEngineFullPath = value;
            }
        }

        /// <summary>
        /// Gets or sets the full path to pdftools (including pdftools file).
        /// </summary>
        public static string PdfToolsFullPath
        {
            get
            {
                return pdfToolsFullPath;
            }
            set
            {
                pdfToolsFullPath = value;
            }
        }

        /// <summary>
        /// Sets the full path of the log file.
        /// </summary>
        public static string LogFileName
        {
            set
            {
                // Nothing is kept in this class, which is why there is no getter; each set goes
                // directly to DiagnosticLog.LogPath.
                DiagnosticLog.LogPath = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating wether to force denying Select.Pdf library access to local files. False by default.
        /// </summary>
        public static bool ForceDenyLocalFileAccess
        {
            get
            {
                return forceDenyLocalFileAccess;
            }
            set
            {
                forceDenyLocalFileAccess = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating wether to enable restricted rendering engine. False by default.
        /// </summary>
        public static bool EnableRestrictedRenderingEngine
        {
            get
            {
                return enableRestrictedRenderingEngine;
            }
            set
            {
                enableRestrictedRenderingEngine = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating wether to enable fallback to restricted rendering engine. This applies only if EnableRestrictedRenderingEngine
        /// property is false. By default it is true. 
        /// </summary>
        public static bool EnableFallbackToRestrictedRenderingEngine
        {
            get
            {
                return enableFallbackToRestrictedRenderingEngine;
            }
            set
            {
                enableFallbackToRestrictedRenderingEngine = value;
            }
        }

        /// <summary>
        /// Returns true when the restricted engine is enabled outright, or when the environment
        /// variable below is non-empty and fallback is enabled; otherwise, or on any exception,
        /// false. Example: with the defaults and the variable unset it returns false; any non-empty
        /// value makes it true.
        /// </summary>
        internal static bool IsRestrictedEngineAvailable()
        {
            bool retValue;

            try
            {
                // The explicit switch wins: when it is on, the fallback flag and the environment
                // variable are never consulted.
                if (enableRestrictedRenderingEngine)
                {
                    string script = StringResolver.Decode(-75753178);
                    DiagnosticLog.Write(script);

                    return true;
                }

				string variableName = StringResolver.Decode(-75753785);
				// The variable is read before the fallback flag is tested, so it is looked up even
				// when fallback is off; the fallback path logs the same message as the explicit
				// path.
				if (!String.IsNullOrEmpty(System.Environment.GetEnvironmentVariable(variableName)) && enableFallbackToRestrictedRenderingEngine)
                {
                    // fallback to restricted rendering mode
                    string script = StringResolver.Decode(-75753178);
                    DiagnosticLog.Write(script);
                    return true;
                }

                string script2 = StringResolver.Decode(-75753745);
                DiagnosticLog.Write(script2);
                retValue = false;
            }
            catch
            {
                // Any exception thrown in the try block, including from the lookup or the logger,
                // yields false, after one extra message is logged ahead of the usual failure
                // message.
                string script = StringResolver.Decode(-75753847);
                DiagnosticLog.Write(script);

                string script2 = StringResolver.Decode(-75753745);
                DiagnosticLog.Write(script2);

                retValue = false;
            }

            return retValue;
        }
    }
}
