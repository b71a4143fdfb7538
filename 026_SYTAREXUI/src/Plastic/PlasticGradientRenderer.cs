using System.Drawing.Drawing2D;
using SYTAREX.UI.Extensions;

namespace SYTAREX.UI
{
    /// <summary>
    /// Which sides of a button get a border: Start leaves the end side open, End the start side.
    /// </summary>
    public enum ButtonBorders { None, Start, End, Full }

    /// <summary>
    /// The two fill colours (top and bottom) and the border colour of one button state.
    /// </summary>
    public class GradientItemColors
    {
        public Color Fill1, Fill2, Border;

        public GradientItemColors(Color fill1, Color fill2, Color border)
        {
            Fill1 = fill1;
            Fill2 = fill2;
            Border = border;
        }
    }

    /// <summary>
    /// Paints the "plastic" button backgrounds of the tool strips and buttons.
    /// </summary>
    public static class PlasticGradientRenderer
    {
        public static GradientItemColors ColorsEnabledNormal = new GradientItemColors(Color.FromArgb(252, 252, 252), Color.FromArgb(228, 230, 234), Color.FromArgb(170, 174, 180));
        public static GradientItemColors ColorsSelected = new GradientItemColors(Color.FromArgb(255, 244, 204), Color.FromArgb(255, 214, 120), Color.FromArgb(194, 162, 90));
        public static GradientItemColors ColorsPressed = new GradientItemColors(Color.FromArgb(252, 190, 110), Color.FromArgb(248, 158, 60), Color.FromArgb(160, 116, 60));
        public static GradientItemColors ColorsChecked = new GradientItemColors(Color.FromArgb(255, 236, 180), Color.FromArgb(252, 204, 120), Color.FromArgb(194, 150, 80));
        public static GradientItemColors ColorsCheckPress = new GradientItemColors(Color.FromArgb(248, 176, 96), Color.FromArgb(240, 140, 50), Color.FromArgb(150, 100, 50));
        public static GradientItemColors ColorsDisabled = new GradientItemColors(Color.FromArgb(240, 240, 240), Color.FromArgb(226, 226, 226), Color.FromArgb(190, 190, 190));

        public static void DrawGradientRectangle(Graphics g, Rectangle rect, GradientItemColors colors, ButtonBorders borders)
        {
            if (rect.Width <= 0 || rect.Height <= 0)
                return;
            using (var brush = new LinearGradientBrush(rect, colors.Fill1, colors.Fill2, 90f))
                g.FillRectangle(brush, rect);
            if (borders == ButtonBorders.None)
                return;
            var border = new Rectangle(rect.X, rect.Y, rect.Width - 1, rect.Height - 1);
            using (var pen = new Pen(colors.Border))
            {
                g.DrawTop(pen, border);
                g.DrawBottom(pen, border);
                if (borders != ButtonBorders.End)
                    g.DrawLeft(pen, border);
                if (borders != ButtonBorders.Start)
                    g.DrawRight(pen, border);
            }
        }

        /// <summary>
        /// Paints the background for a button state; colors, when given, replace the state's colours.
        /// </summary>
        public static void PaintBackground(Graphics g, Rectangle rect, bool enabled, bool isChecked, bool selected, bool pressed, ButtonBorders borders, GradientItemColors colors)
        {
            if (colors == null)
            {
                if (!enabled) colors = ColorsDisabled;
                else if (pressed) colors = isChecked ? ColorsCheckPress : ColorsPressed;
                else if (selected) colors = ColorsSelected;
                else if (isChecked) colors = ColorsChecked;
                else colors = ColorsEnabledNormal;
            }
            DrawGradientRectangle(g, rect, colors, borders);
        }
    }

    /// <summary>
    /// Rounded paths and string formats for the controls' own painting.
    /// </summary>
    public static class GraphicsHelper
    {
        public static GraphicsPath GetRoundedRect(RectangleF rect, float radius)
        {
            var path = new GraphicsPath();
            float d = Math.Min(radius * 2, Math.Min(rect.Width, rect.Height));
            if (d <= 0)
            {
                path.AddRectangle(rect);
                return path;
            }
            path.AddArc(rect.X, rect.Y, d, d, 180, 90);
            path.AddArc(rect.Right - d, rect.Y, d, d, 270, 90);
            path.AddArc(rect.Right - d, rect.Bottom - d, d, d, 0, 90);
            path.AddArc(rect.X, rect.Bottom - d, d, d, 90, 90);
            path.CloseFigure();
            return path;
        }

        public static StringFormat FormatFromContentAlignment(ContentAlignment alignment)
        {
            string name = alignment.ToString();
            return new StringFormat
            {
                Alignment = name.EndsWith("Left") ? StringAlignment.Near : name.EndsWith("Right") ? StringAlignment.Far : StringAlignment.Center,
                LineAlignment = name.StartsWith("Top") ? StringAlignment.Near : name.StartsWith("Bottom") ? StringAlignment.Far : StringAlignment.Center,
            };
        }
    }

    /// <summary>
    /// Shared string formats named by RectAlignment (vertical then horizontal).
    /// </summary>
    public static class ContentFormat
    {
        public static readonly StringFormat CC = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center };
    }
}
