/*
 * Keeps settings in one static dictionary in front of sytarexRegistry, which loads and saves them.
 * Reads look in the cache first and go to the store only on a miss, caching what they get; writes
 * update the cache and save at once. A key holds whatever type was cached for it, a string from
 * Get or a Color from GetColor, and GetBool and GetInt build on Get.
 */
using System;
using System.Drawing;
using System.Collections.Generic;

namespace SYTAREX.Services
{
    public static class StaticAppSettings
    {
        private static Dictionary<string, object> _options = new Dictionary<string, object>();

        public static string Get(string key, string defaultValue = "")
        {
            if (_options.ContainsKey(key)) 
            {
                return SafeDataCaster.ToString(_options[key]);
            }

            // On a miss the result is cached, even when it is a default used because nothing was
            // stored, so later calls for that key return it even if they pass a different
            // defaultValue.
            string value = sytarexRegistry.LoadSetting(key, defaultValue);

            if (String.IsNullOrEmpty(value)) 
            { value = defaultValue; }

            _options.Add(key, value);

            return value;
        }

        public static bool GetBool(string key, bool defaultValue = false)
        {
            return SafeDataCaster.ToBool( Get(key), defaultValue );
        }

        public static Color GetColor(string key)
        {
            if (_options.ContainsKey(key))
            {
                return (Color)_options[key];
            }

            string value = sytarexRegistry.LoadSetting(key, string.Empty);

            // An empty value is not cached, so each later call reads the store again until
            // something is saved.
            if (String.IsNullOrEmpty(value) ) { return Color.Empty; };

            // The stored integer is read as ARGB, the same form Set(string, Color) saves through
            // ToArgb, so colors round-trip.
            Color color = Color.FromArgb(SafeDataCaster.ToInt(value));

            _options.Add(key, color);

            return color;
        }
        public static Color GetColor(string key, Color defaultValue)
        {
            if (_options.ContainsKey(key))
            {
                return (Color)_options[key];
            }

            string value = sytarexRegistry.LoadSetting(key, string.Empty);

            if (String.IsNullOrEmpty(value)) { return defaultValue; };

            Color color = Color.FromArgb(SafeDataCaster.ToInt(value));

            _options.Add(key, color);

            return color;
        }
        public static int GetInt(string key, int defaultValue = 0)
        {
            return SafeDataCaster.ToInt(Get(key), defaultValue);
        }

        public static void Set(string key, object value)
        {
            if (_options.ContainsKey(key))
            {
                _options[key] = value;
            }
            else
            {
                _options.Add(key, value);
            }

            // The cache keeps the object as given, while the store gets bool and int through their
            // own calls and everything else as text.
            if (value is bool)
            {
                sytarexRegistry.SaveSettingBool(key, (bool)value);
            }
            else if (value is int)
            {
                sytarexRegistry.SaveSettingInt(key, (int)value);
            }
            else
            {
                sytarexRegistry.SaveSetting(key, SafeDataCaster.ToString(value));
            }
        }
        public static void Set(string key, Color value)
        {
            if (_options.ContainsKey(key))
            {
                _options[key] = value;
            }
            else
            {
                _options.Add(key, value);
            }

            sytarexRegistry.SaveSettingInt(key, value.ToArgb());
        }
    }
}
