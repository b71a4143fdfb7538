using SYTAREX.Services;
using System;
using System.Linq;
using System.Windows.Forms;

namespace SYTAREX.Services
{
    public static partial class sytarexRegistry
    {
        /// <summary>
        /// Manages application settings stored in the Windows registry.
        /// </summary>
        /// <remarks>The AppSetting class provides methods to save, load, and check the existence of
        /// application settings such as strings, integers, and booleans. Settings can be organized using optional
        /// subkeys, allowing for hierarchical configuration storage under the "Settings" key. This class is intended
        /// for use by Windows desktop applications that require persistent configuration storage.</remarks>
        public static class AppSetting
        {
            /// <summary>
            /// Every member builds the same key path: "Settings" alone, or "Settings\&lt;subKey&gt;"
            /// when subKey is non-empty, so null and "" both address the root. Example: subKey "Grid"
            /// gives "Settings\Grid".
            /// </summary>
            public static bool SettingExists(string Name, string subKey = "")
            {
                string tempSubKey = AppSetting.sytarexRegistrySettings;
                if (!string.IsNullOrEmpty(subKey))
                {
                    // The backslash is the registry path separator, so a subKey such as "A\B" nests
                    // two levels deep.
                    tempSubKey += @"\" + subKey;
                }

                return sytarexRegistry.SettingExists(Name, tempSubKey);
            }

            /// <summary>
            /// Root key for every value this class reads or writes. Changing it leaves earlier values
            /// unread, and the loads fall back to their defaults.
            /// </summary>
            const string sytarexRegistrySettings = @"Settings";

            /// <summary>
            /// Store any settings as text in the applications registry
            /// </summary>
            /// <param name="Name"></param>
            /// <param name="Value"></param>
            /// <param name="subKey"></param>
            public static void Save(string Name, string Value, string subKey = "")
            {
                string tempSubKey = AppSetting.sytarexRegistrySettings;
                if (!string.IsNullOrEmpty(subKey))
                {
                    tempSubKey += @"\" + subKey;
                }

                sytarexRegistry.SaveSetting(Name, Value, tempSubKey);
            }

            /// <summary>
            /// Loads the specified settings from the registers only works with text settings
            /// </summary>
            /// <param name="Name"></param>Name of the setting
            /// <param name="DefaultValue"></param>if not found default to this
            /// <param name="subKey"></param> subfolder with the registry to put the settings in
            /// <returns>resulting string</returns>
            public static string Load(string Name, string DefaultValue, string subKey = "")
            {
                string tempSubKey = AppSetting.sytarexRegistrySettings;
                if (!string.IsNullOrEmpty(subKey))
                {
                    tempSubKey += @"\" + subKey;
                }
                return sytarexRegistry.LoadSetting(Name, DefaultValue, tempSubKey);
            }

            public static void SaveBool(string Name, Boolean Value, string subKey = "")
            {
                string tempSubKey = AppSetting.sytarexRegistrySettings;
                if (!string.IsNullOrEmpty(subKey))
                {
                    tempSubKey += @"\" + subKey;
                }

                sytarexRegistry.SaveSettingBool(Name, Value, tempSubKey);
            }

            /// <summary>
            /// Returns false when the value is absent. Use the overload below for another default.
            /// </summary>
            public static Boolean LoadBool(string Name, string subKey = "")
            {
                string tempSubKey = AppSetting.sytarexRegistrySettings;
                if (!string.IsNullOrEmpty(subKey))
                {
                    tempSubKey += @"\" + subKey;
                }
                return sytarexRegistry.LoadSettingBool(Name, false, tempSubKey);
            }

            public static Boolean LoadBool(string Name, Boolean Default, string subKey = "")
            {
                string tempSubKey = AppSetting.sytarexRegistrySettings;
                if (!string.IsNullOrEmpty(subKey))
                {
                    tempSubKey += @"\" + subKey;
                }
                return sytarexRegistry.LoadSettingBool(Name, Default, tempSubKey);
            }

            /// <summary>
            /// Default is handed to the registry read as the fallback value.
            /// </summary>
            public static int LoadInt(string Name, int Default = 0, string subKey = "")
            {
                string tempSubKey = AppSetting.sytarexRegistrySettings;
                if (!string.IsNullOrEmpty(subKey))
                {
                    tempSubKey += @"\" + subKey;
                }
                return sytarexRegistry.LoadSettingInt(Name, Default, tempSubKey);
            }

            public static void SaveInt(string Name, int Value, string subKey = "")
            {
                string tempSubKey = AppSetting.sytarexRegistrySettings;
                if (!string.IsNullOrEmpty(subKey))
                {
                    tempSubKey += @"\" + subKey;
                }
                sytarexRegistry.SaveSettingInt(Name, Value, tempSubKey);
            }
        }
    }
}
