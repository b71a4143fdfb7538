/*
 * Exposes app-wide preferences as static properties, each reading and writing a named entry in
 * StaticAppSettings, so every change is cached there and saved at once. The diagnostic log level
 * is the one property that keeps its own copy: it is read from settings on first access and served
 * from that copy afterwards. LastException is plain in-memory state with no storage behind it.
 */
using System;

namespace SYTAREX.Services
{
    public static class GlobalUnits
    {
        /// <summary>
        /// This starting value is never returned: the first get replaces it with the stored value,
        /// and a set replaces it directly.
        /// </summary>
        private static DiagLogLevel _logLeveL = DiagLogLevel.Debugging;
        private static bool _logLevelLoaded = false;
        public static DiagLogLevel DiagLogLevel
        {
            get 
            {
                if (!_logLevelLoaded)
                {
                    // A missing setting comes back from GetInt as 0, so the level becomes
                    // (DiagLogLevel)0.
                    _logLeveL = (DiagLogLevel)StaticAppSettings.GetInt("DiagLogLevel");
                    _logLevelLoaded = true;
                }
                return _logLeveL;
            }
            set 
            {
                StaticAppSettings.Set("DiagLogLevel", (int)value);
                _logLeveL = value;
                _logLevelLoaded = true;
            }
        }

        public static Exception LastException { get; set; }

        public static int MouseWheelDirection
        {
            get
            {
                return StaticAppSettings.GetInt("MouseWheelDirection", 1);
            }
            set
            {
                StaticAppSettings.Set("MouseWheelDirection", value);
            }
        }

        public static UnitsSystems System
        {
            get
            {
                // Any stored value other than "M" reads as Imperial, while an unset entry falls
                // back to "M" and so to Metric.
                string value = StaticAppSettings.Get("GlobalUnitsSystem", "M");
                if (value == "M")
                {
                    return UnitsSystems.Metric;
                }
                else
                {
                    return UnitsSystems.Imperial;
                }
            }
            set
            {
                if (value == UnitsSystems.Metric)
                {
                    StaticAppSettings.Set("GlobalUnitsSystem", "M");
                }
                else
                {
                    StaticAppSettings.Set("GlobalUnitsSystem", "I");
                }
            }
        }

        public static bool SystemTabletMode
        {
            get
            {
                return StaticAppSettings.GetBool("SystemTabletMode");
            }
            set
            {
                StaticAppSettings.Set("SystemTabletMode", value);
            }
        }

        public static bool Use24HourTime
        {
            get
            {
                return StaticAppSettings.GetBool("Use24HourTime");
            }
            set
            {
                StaticAppSettings.Set("Use24HourTime", value);
            }
        }
    }
}
