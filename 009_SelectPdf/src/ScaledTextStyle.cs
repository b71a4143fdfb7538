/*
 * Fixed Arial metrics scaled by the font size, with character widths from a lookup table; at 12
 * points the line height is 12.66, the ascent 9.66 and the descent -3.
 */
using System.Drawing;

internal sealed class ScaledTextStyle : FontBase
{
        public override float LineHeight => 1.0550001f * FontSize;

        public override int[] GetCharWidths() => LookupTables3.ArialWidths;

        public override string GetDefaultName() => "Arial";

        protected internal override float Ascent() => 0.805f * FontSize;

        protected internal override float Descent() => -0.25f * FontSize;

        protected internal override float Spacing() => 0f;

        public override Font CreateFont()
        {
                string faceName = "Arial";
                return new Font(faceName, FontSize, FontStyle.Regular);
        }
}
