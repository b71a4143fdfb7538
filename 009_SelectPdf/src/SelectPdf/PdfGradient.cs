/*
 * Wraps a linear gradient brush that the document layer creates from two colours and a direction.
 * Every property reads or writes straight through to that brush, converting PdfColor to and from
 * System.Drawing.Color and PdfGradientDirection to and from the brush's gradient mode. The class
 * keeps no other state, and the brush field is internal so code in the same assembly can reach it.
 */
using System.Drawing;
using System.Diagnostics;

namespace SelectPdf
{
    /// <summary>
    /// Gradient container.
    /// </summary>
    public class PdfGradient
    {
        /// <summary>
        /// Internal object for gradient
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        internal global::IGradientBrush gradient;

        /// <summary>
        /// Alt constructor
        /// </summary>
        /// <param name="direction">gradient direction</param>
        /// <param name="start">start color</param>
        /// <param name="end">end color</param>
        public PdfGradient(PdfGradientDirection direction, PdfColor start, PdfColor end)
        {
            // The direction is converted to a linear gradient mode before the brush is created;
            // the brush is the only state this object holds.
            this.gradient = global::Document2.CreateGradient((Color)start, (Color)end, global::PdfEnumConverter.ToLinearGradientMode(direction));
        }

        /// <summary>
        /// Get or set the gradient start color
        /// </summary>
        public PdfColor StartColor
        {
            get { return (PdfColor)this.gradient.StartColor; }
            set { this.gradient.StartColor = (Color)value; }
        }

        /// <summary>
        /// Get or set the gradient end color
        /// </summary>
        public PdfColor EndColor
        {
            get { return (PdfColor)this.gradient.EndColor; }
            set { this.gradient.EndColor = (Color)value; }
        }

        /// <summary>
        /// Get or set the gradient direction
        /// </summary>
        public PdfGradientDirection GradientDirection
        {
            // PdfEnumConverter handles both directions, so the value read back comes from the
            // brush's current mode, not from a stored copy of the enum.
            get { return global::PdfEnumConverter.ToPdfGradientDirection(this.gradient.GradientMode); }
            set { this.gradient.GradientMode = global::PdfEnumConverter.ToLinearGradientMode(value); }
        }
    }
}
