/*
 * Keeps licence settings in static fields, so one value is shared by every compressor in the
 * application domain. Only the key is exposed as a readable and writable property.
 */
namespace SelectPdf.Extras
{    
    /// <summary>
    /// Global Properties. To remove the evaluation message please specify a valid license key.
    /// </summary>
    public class GlobalProperties
    {
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private static string licenseKey;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private static string licenseInfo;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private static string licenseOwner;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private static bool licenseValidated = false;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private static bool showEvaluationMessage = true;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private static bool licenseChecked = false;

        # region Global properties

        /// <summary>
        /// Gets or sets your license key.
        /// </summary>
        public static string LicenseKey 
        {
            get
            {
                return licenseKey; 
            }
            // The setter stores any string, including null, as it is; no validation and no locking
            // happen here.
            set
            { 
                licenseKey = value; 
            }
        
        }
        /// <summary>
        /// Internal - it is not important.
        /// </summary>
        public static string LFN { set { } }
        # endregion
    }
}
