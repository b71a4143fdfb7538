/*
 * Holds the width, cap, join and dash settings for stroking lines, with defaults of width 1 and
 * Default for all three styles; every value can be replaced through its property.
 */
namespace SelectPdf
{
    using System.Diagnostics;

    public class PdfLineStyle
    {
        #region Fields

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        PdfLineCapStyle capStyle = PdfLineCapStyle.Default;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        PdfLineJoinStyle joinStyle = PdfLineJoinStyle.Default;

        /// <summary>
        /// Stored as given; nothing rejects a zero or negative width.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        float width = 1.0F;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        PdfLineDashStyle dashStyle = PdfLineDashStyle.Default;

        #endregion


        #region Constructors

        public PdfLineStyle()
        {
        }

        public PdfLineStyle(float lineWidth)
        {
            width = lineWidth;
        }

        public PdfLineStyle(PdfLineDashStyle lineDashStyle)
        {
            dashStyle = lineDashStyle;
        }

        /// <summary>
        /// Each constructor sets only the values it takes: new PdfLineStyle(2f, lineDashStyle)
        /// keeps Default cap and join.
        /// </summary>
        public PdfLineStyle(float lineWidth, PdfLineDashStyle lineDashStyle)
        {
            width = lineWidth;
            dashStyle = lineDashStyle;
        }

        /// <summary>
        /// No constructor sets all four values; here the dash style stays Default until
        /// LineDashStyle changes it.
        /// </summary>
        public PdfLineStyle(float lineWidth, PdfLineCapStyle lineCapStyle,
            PdfLineJoinStyle lineJoinStyle)
        {
            width = lineWidth;
            capStyle = lineCapStyle;
            joinStyle = lineJoinStyle;
        }

        #endregion


        #region Properties

        public float LineWidth
        {
            get
            {
                return width;
            }
            set
            {
                width = value;
            }
        }

        public PdfLineCapStyle LineCapStyle
        {
            get
            {
                return capStyle;
            }
            set
            {
                capStyle = value;
            }
        }

        public PdfLineJoinStyle LineJoinStyle
        {
            get
            {
                return joinStyle;
            }
            set
            {
                joinStyle = value;
            }
        }

        public PdfLineDashStyle LineDashStyle
        {
            get
            {
                return dashStyle;
            }
            set
            {
                dashStyle = value;
            }
        }

        #endregion
    }
}
