/*
 * Stores and reads per-user application settings as string values under
 * HKEY_CURRENT_USER\Software\<ProductName>\, optionally nested under a subkey, and registers
 * file-type associations for the application. Every settings path is built from the public static
 * ProductName, so changing that field moves where all later reads and writes go. Typed helpers for
 * bool and int settings go through the string load and save methods: booleans are stored as
 * "1"/"0" and integers as their decimal text. Most registry failures are caught and turned into
 * defaults or silent no-ops rather than exceptions.
 */
using Microsoft.Win32;
using System;
using System.Windows.Forms;

namespace SYTAREX.Services
{
    public static partial class sytarexRegistry
    {
        /// <summary>
        /// Full path form expected by Registry.GetValue and Registry.SetValue; for ProductName
        /// "Foo" it yields "HKEY_CURRENT_USER\Software\Foo\". It is rebuilt on every read, so it
        /// follows any later change to ProductName.
        /// </summary>
        private static string SettingsRootKey
        {
            get
            {
                var output = string.Empty;
                try
                {
                    output = @"HKEY_CURRENT_USER\Software\" + ProductName + @"\";
                }
                catch (Exception ex)
                {
                }

                return output;
            }
        }

        /// <summary>
        /// These public fields are captured from Application once, when the class is first used,
        /// and can be reassigned by callers.
        /// </summary>
        public static string ProductName = Application.ProductName;
        public static string ProductVersion = Application.ProductVersion;
        public static string ExecutablePath = Application.ExecutablePath;
        public static string CompanyName = Application.CompanyName;
        public static string StartupPath = Application.StartupPath;

        /// <summary>
    /// Gets the setting key.
    /// </summary>
    /// <param name="SubKey">The sub key.</param>
    /// <returns>RegistryKey.</returns>
        public static RegistryKey GetSettingKey(string SubKey)
        {
            // Uses a relative path under CurrentUser rather than SettingsRootKey, because
            // OpenSubKey does not accept the hive-prefixed form. OpenSubKey opens read-only and
            // returns null if the key is absent, so callers must check for null.
            RegistryKey output = Registry.CurrentUser;
            string strKey = @"Software\" + ProductName + @"\";

            if (SubKey.Length > 0)
                strKey += SubKey + @"\";
            output = output.OpenSubKey(strKey);
            return output;
        }

        /// <summary>
    /// Loads the setting.
    /// </summary>
    /// <param name="Name">Name of setting</param>
    /// <param name="DefaultValue">Default value.</param>
    /// <returns>The saved setting associated with the name. Return default value if not exists.</returns>
        public static string LoadSetting(string Name, string DefaultValue)
        {
            return LoadSetting(Name, DefaultValue, string.Empty);
        }

        /// <summary>
    /// Loads the setting.
    /// </summary>
    /// <param name="Name">Name of setting</param>
    /// <param name="DefaultValue">Default value.</param>
    /// <param name="SubKey">Sub key</param>
    /// <returns>The saved setting associated with the name. Return default value if not exists.</returns>
        public static string LoadSetting(string Name, string DefaultValue, string SubKey)
        {
            // SubKey is read with .Length outside the try, so callers pass string.Empty, not null,
            // when no subkey is wanted. With ProductName "Foo" and SubKey "Window" the path
            // becomes "HKEY_CURRENT_USER\Software\Foo\Window\".
            string strRootKey = SettingsRootKey;
            if (SubKey.Length > 0)
                strRootKey += SubKey + @"\";
            string output = null;

            try
            {
                // GetValue returns null when the key is missing and DefaultValue when only the
                // value is missing; a non-string value such as a DWORD fails the cast, is caught,
                // and leaves output null.
                output = (string)Registry.GetValue(strRootKey, Name, DefaultValue);
            }
            catch (Exception arg)
            {
            }

            // Covers both the missing-key case and the failed cast, so the caller always gets
            // DefaultValue back instead of null.
            if (output is null)
                output = DefaultValue;
            return output;
        }

        public static bool LoadSettingBool(string Name, bool DefaultValue, string SubKey = "")
        {
            // Loading with an empty default lets a missing or empty value be told apart from
            // stored text, so DefaultValue is used only in that case.
            string value = LoadSetting(Name, string.Empty, SubKey);
            if (value.Length == 0)
                return DefaultValue;
            return SafeDataCaster.ToBool(value, false);
        }

        public static int LoadSettingInt(string Name, int DefaultValue, string SubKey = "")
        {
            // An empty string comes back when the value is missing, and that is handed to the
            // caster together with DefaultValue.
            return SafeDataCaster.ToInt(LoadSetting(Name, string.Empty, SubKey), DefaultValue);
        }

        /// <summary>
    /// Saves the setting.
    /// </summary>
    /// <param name="Name">Name of setting</param>
    /// <param name="Value">Value</param>
        public static void SaveSetting(string Name, string Value)
        {
            SaveSetting(Name, Value, string.Empty);
        }

        public static void SaveSetting(string Name, bool Value)
        {
            SaveSetting(Name, (Value ? "1" : "0"), string.Empty);
        }

        /// <summary>
    /// Saves the setting.
    /// </summary>
    /// <param name="Name">Name of setting</param>
    /// <param name="Value">Value</param>
    /// <param name="SubKey">Sub key</param>
        public static void SaveSetting(string Name, string Value, string SubKey)
        {
            // A setting without a name is dropped silently rather than written to the key's
            // default value.
            if (string.IsNullOrEmpty(Name))
                return;
            // A null Value is stored as an empty string, which LoadSettingBool later treats as
            // missing.
            if (string.IsNullOrEmpty(Value))
                Value = string.Empty;
            string strRootKey = SettingsRootKey;
            if (!string.IsNullOrEmpty(SubKey))
                strRootKey += SubKey + @"\";

            // SetValue creates any missing keys along the path; unlike the load methods,
            // exceptions here are not caught and reach the caller.
            Registry.SetValue(strRootKey, Name, Value);
        }

        public static void SaveSetting(string Name, int Value, string SubKey = "")
        {
            // Stored as decimal text, e.g. 42 becomes "42", so LoadSettingInt can read it back.
            SaveSetting(Name, Value.ToString(), SubKey);
        }

        public static void SaveSetting(string Name, bool Value, string SubKey = "")
        {
            // Same "1"/"0" encoding as SaveSettingBool, which keeps LoadSettingBool able to read
            // either.
            SaveSetting(Name, (Value ? "1" : "0"), SubKey);
        }

        public static void SaveSettingBool(string Name, bool Value, string SubKey = "")
        {
            SaveSetting(Name, (Value ? "1" : "0"), SubKey);
        }

        public static void SaveSettingInt(string Name, int Value, string SubKey = "")
        {
            SaveSetting(Name, Value.ToString(), SubKey);
        }

        /// <summary>
    /// Determines whether the specified setting name is exitst.
    /// </summary>
    /// <param name="Name">Name of setting</param>
    /// <param name="SubKey">Sub key</param>
    /// <returns><c>true</c> if the specified setting name is exitst; otherwise, <c>false</c>.</returns>
        public static bool SettingExists(string Name, string SubKey)
        {
            string strRootKey = SettingsRootKey;
            if (SubKey.Length > 0)
                strRootKey += SubKey + @"\";

            try
            {
                // A null default makes a missing key and a missing value both return null, so true
                // means a value of any type is present.
                var output = Registry.GetValue(strRootKey, Name, null);
                return output != null;
            }
            catch (Exception ex)
            {
            }

            return false;
        }

        public static sytarexRegistryFormSettings FormSetting
        {
            get
            {
                // A new object is created on every read; nothing is cached here.
                return new sytarexRegistryFormSettings();
            }
        }

        /// <summary>
        /// Gets the registered organization.
        /// </summary>
        /// <returns>String.</returns>
        public static string WindowsRegisteredOrganization
        {
            get
            {
                // Reads the machine-wide hive; a missing value gives an empty string, but a
                // missing key gives null.
                return (string)Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion", "RegisteredOrganization", string.Empty);
            }
        }

        /// <summary>
        /// Gets the registered owner.
        /// </summary>
        /// <returns>String.</returns>
        public static string WindowsRegisteredOwner
        {
            get
            {
                return (string)Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion", "RegisteredOwner", string.Empty);
            }
        }

        /// <summary>
        /// Creates an association to <paramref name="Extension" /> file type.
        /// </summary>
        /// <param name="ApplicationPath">The application path.</param>
        /// <param name="IconPath">The icon path.</param>
        /// <param name="ApplicationName">Name of the application.</param>
        /// <param name="Description">The description.</param>
        /// <param name="Extension">The extension.</param>
        public static void CreateAssociation(string ApplicationPath, string IconPath, string ApplicationName, string Description, string Extension)
        {
            // Normalizes the extension, e.g. "txt" becomes ".txt", and the ProgID becomes
            // "txt_auto_file".
            if (!Extension.StartsWith("."))
                Extension = "." + Extension;
            string extensionName = Extension.Replace(".", string.Empty) + "_auto_file";
            // Quotes both the executable path and the %1 placeholder so paths with spaces reach
            // the application as one argument each.
            string command = @"""" + ApplicationPath + @""" ""%1""";
            string applicationRegisterName = ApplicationPath;
            // Keeps only the file name, e.g. "C:\App\a.exe" becomes "a.exe", for the OpenWithList
            // entry.
            if (applicationRegisterName.Contains(@"\"))
                applicationRegisterName = applicationRegisterName.Substring(applicationRegisterName.LastIndexOf(@"\") + 1);
            string fileDescription = ApplicationPath;
            if (fileDescription.Contains("."))
                fileDescription = fileDescription.Substring(0, fileDescription.LastIndexOf(".") - 1);
            try
            {
                // Writes the association under HKEY_CLASSES_ROOT and again under the per-user
                // Software\Classes. Each SetRegistryValue call swallows its own failure, so a
                // denied write does not stop the later ones.
                SetRegistryValue(Registry.ClassesRoot, Extension, null, extensionName);
                SetRegistryValue(Registry.ClassesRoot, extensionName, null, Description);
                SetRegistryValue(Registry.ClassesRoot, extensionName + @"\DefaultIcon", null, IconPath + ",0");
                SetRegistryValue(Registry.ClassesRoot, extensionName + @"\shell\open\command", null, command);
                SetRegistryValue(Registry.CurrentUser, @"Software\Classes\" + Extension, null, extensionName);
                SetRegistryValue(Registry.CurrentUser, @"Software\Classes\" + extensionName, null, Description);
                SetRegistryValue(Registry.CurrentUser, @"Software\Classes\" + extensionName + @"\shell\open\command", null, command);
                // Adds the application as entry "a" in Explorer's per-user OpenWithList and makes
                // MRUList "a" so that entry is listed first.
                SetRegistryValue(Registry.CurrentUser, @"Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\" + Extension + @"\OpenWithList", "a", applicationRegisterName);
                SetRegistryValue(Registry.CurrentUser, @"Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\" + Extension + @"\OpenWithList", "MRUList", "a");
            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
    /// Sets the registry value.
    /// </summary>
    /// <param name="Name">The name.</param>
    /// <param name="Value">The value.</param>
        private static void SetRegistryValue(RegistryKey root, string Path, string Name, string Value)
        {
            try
            {
                // CreateSubKey opens the key, creating it if absent, and the key is disposed after
                // the write. A null Name sets the key's unnamed default value.
                using (RegistryKey key = root.CreateSubKey(Path))
                    key.SetValue(Name, Value);
            }
            catch (Exception ex)
            {
            }
        }
    }
}
