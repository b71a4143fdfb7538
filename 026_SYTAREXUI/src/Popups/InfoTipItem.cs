/*
 * Holds one caption/value row of an info tip, either as a fixed string or as a float with a unit
 * kind and unit system. The numeric constructor calls UpdateUnitState, which caches a divisor, a
 * number format and a unit label. ScaleValue then converts the stored value through that divisor,
 * or through a Fahrenheit formula for temperature, and ValueString formats the result. If Units or
 * System change after construction, UpdateUnitState must be called again so the cached fields
 * match.
 */
using System;
using System.Drawing;
using SYTAREX.Services;
using SYTAREX.UI.Services;


namespace SYTAREX.UI.Popups
{
    internal class InfoTipItem
    {
        float _fltScaleFactor;
        string _format;
        bool _isString;
        string _strUnits;

        /// <summary>
        /// For a string row, UpdateUnitState is not run, so the unit label stays null and the
        /// divisor stays 0; ValueString returns StringValue unchanged.
        /// </summary>
        public InfoTipItem(string Caption, string Value, Bitmap Image = null)
        {
            this.Caption = Caption;
            StringValue = Value;
            this.Image = Image;
            _isString = true;
        }

        /// <summary>
        /// Value is the stored base value: ScaleValue divides it to get the displayed figure. For
        /// example, 50.8 with Length and Imperial displays as 2.00 IN.
        /// </summary>
        public InfoTipItem(string Caption, float Value, UnitModes Units, UnitsSystems System = UnitsSystems.Metric, Bitmap Image = null)
        {
            this.Caption = Caption;
            this.Value = Value;
            this.Units = Units;
            this.System = System;
            this.Image = Image;
            UpdateUnitState();
        }

        public Bitmap Image;
        public string Caption = string.Empty;
        public UnitsSystems System;
        public UnitModes Units;
        public float Value;
        public String StringValue = string.Empty;

        /// <summary>
        /// A Units value that matches none of the branches leaves the cached divisor, format and
        /// label as they were.
        /// </summary>
        public void UpdateUnitState()
        {
            if (Units == UnitModes.Length)
            {
                if (System == UnitsSystems.Imperial)
                {
                    // 25.4 mm per inch, so a stored 12.7 shows as 0.50 IN.
                    _fltScaleFactor = 25.4f;
                    _format = "0.00";
                    _strUnits = "IN";
                }
                else
                {
                    _fltScaleFactor = 1;
                    _format = "0.00";
                    _strUnits = "mm";
                }
            }
            else
            if (Units == UnitModes.Velocity)
            {
                if (System == UnitsSystems.Imperial)
                {
                    // Velocity uses the same length divisor: 25.4 mm/µs shows as 1.000 IN/µs.
                    _fltScaleFactor = 25.4f;
                    _format = "0.000";
                    _strUnits = "IN/µs";
                }
                else
                {
                    _fltScaleFactor = 1;
                    _format = "0.000";
                    _strUnits = "mm/µs";
                }
            }
            else
            if (Units == UnitModes.Percent)
            {
                _fltScaleFactor = 1;
                _format = "0.00";
                _strUnits = "%";
            }
            else
            if (Units == UnitModes.Time)
            {
                _fltScaleFactor = 1;
                _format = "0";
                _strUnits = "µs";
            }
            else
            if (Units == UnitModes.Temperature)
            {
                if (System == UnitsSystems.Imperial)
                {
                    _fltScaleFactor = 25.4f;
                    _format = "0.0";
                    _strUnits = "°F";
                }
                else
                {
                    _fltScaleFactor = 1;
                    _format = "0.0";
                    _strUnits = "°C";
                }
            }
            else
            if (Units == UnitModes.Frequency)
            {
                _fltScaleFactor = 1;
                // The "#" places drop trailing zeros, so 5 shows as "5" and 2.5 as "2.5".
                _format = "0.##";
                _strUnits = "MHz";
            }
            else
            if (Units == UnitModes.Angle)
            {
                _fltScaleFactor = 1;
                _format = "0.00";
                _strUnits = "°";
            }
            else
            if (Units == UnitModes.Quantity)
            {
                // Quantities are shown as whole numbers with an empty unit label.
                _fltScaleFactor = 1;
                _format = "0";
                _strUnits = string.Empty;
            }
        }

        /// <summary>
        /// For temperature, the Fahrenheit formula is used when System is Imperial, or when it is
        /// None and the global StaticLocalization setting is Imperial; 100 becomes 212. Every other
        /// case divides by the cached factor.
        /// </summary>
        public float ScaleValue
        {
            get
            {
                if (Units == UnitModes.Temperature)
                {
                    if (this.System == UnitsSystems.Imperial || (this.System == UnitsSystems.None && StaticLocalization.UnitSystem == UnitsSystems.Imperial))
                    {
                        return (Value * 9 / 5) + 32;
                    }
                }
                return Value / _fltScaleFactor;
            }
            // Inverts the getter: with Fahrenheit in effect, 212 is stored as 100; otherwise the
            // value is multiplied back, so 2 with Imperial length stores 50.8.
            set
            {
                if (Units == UnitModes.Temperature)
                {
                    if (this.System == UnitsSystems.Imperial || (this.System == UnitsSystems.None && StaticLocalization.UnitSystem == UnitsSystems.Imperial))
                    {
                        Value = (value - 32) * (5f / 9f);
                        return;
                    }
                }

                Value = value * _fltScaleFactor;
            }
        }

        public string UnitString
        {
            get { return _strUnits; }
        }

        public string ValueString
        {
            get
            {
                if (_isString)
                {
                    return StringValue;
                }
                // Formats with the cached pattern under the current culture; 3.14159 with Angle
                // gives "3.14".
                return ScaleValue.ToString(_format);
            }
        }
    }
}
