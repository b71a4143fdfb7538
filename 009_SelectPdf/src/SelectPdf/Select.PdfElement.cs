/*
 * Base class for drawable shapes. It collects colors, color space, transparency, blending,
 * gradient and line style, plus a transform built up by Translate, Scale, Rotate and Skew. The
 * transform calls go straight into the drawOptions object. The style values stay in fields until
 * ApplyStyle copies them all into that same object. Each subclass's Render calls ApplyStyle with
 * the page graphics and then draws using drawOptions. As a result, style changes take effect only
 * at render time, while transforms accumulate from the moment they are called.
 */
using System.Diagnostics;

namespace SelectPdf
{
    /// <summary>
    /// Base class for a PDF page element/shape.
    /// </summary>
    public abstract class PdfElement : PdfPageElement
    {
        /// <summary>
        /// Both colors start as PdfColor.Empty, and ApplyStyle passes their NativeColor whatever
        /// they hold.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        PdfColor backColor = PdfColor.Empty;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        PdfColor foreColor = PdfColor.Empty;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        PdfColorSpace colorSpace;
        /// <summary>
        /// These flags are set only after the matching transform call succeeds, and nothing in this
        /// class clears them. They therefore report whether a call was ever made, not the net
        /// transform.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        bool translated;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        bool rotated;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        bool skewed;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        bool scaled;
        /// <summary>
        /// Defaults to 100 and is handed unchanged to GetStateAtWithOptions in ApplyStyle. The
        /// setter applies no range check.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        int transparency = 100;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        PdfBlending blending;
        /// <summary>
        /// Created once per element in the constructor and shared with subclasses. It receives the
        /// transform steps as they are called and the style in ApplyStyle.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        internal TextDrawOptions drawOptions;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        PdfGradient gradient;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        PdfLineStyle lineStyle;

        /// <summary>
        /// Initializes a PdfElement.
        /// </summary>
        public PdfElement()
        {
            // Created up front because ApplyStyle reads LineStyle's members without a null check.
            // LineStyle must therefore stay non-null.
            this.lineStyle = new PdfLineStyle();
            // A failure while creating the graphics state is rethrown as a PdfDocumentException
            // with a catalog message, and the original exception is dropped.
            try
            {
                this.drawOptions =
                    PdfRenderContext.NewGraphicsState();
            }
            catch
            {
                throw new PdfDocumentException(
MessageCatalog.Decode(-75923002));
            }
        }

        /// <summary>
        /// Gets or sets the background color.
        /// </summary>
        public PdfColor BackColor
        {
            get { return backColor; }
            set { backColor = value; }
        }

        /// <summary>
        /// Gets or sets the foreground color.
        /// </summary>
        public PdfColor ForeColor
        {
            get { return foreColor; }
            set { foreColor = value; }
        }

        /// <summary>
        /// Gets or sets the color space.
        /// </summary>
        public PdfColorSpace ColorSpace
        {
            get { return colorSpace; }
            set { colorSpace = value; }
        }

        /// <summary>
        /// Gets or sets the transparency value.
        /// </summary>
        public int Transparency
        {
            get { return transparency; }
            set { transparency = value; }
        }

        /// <summary>
        /// Gets or sets the blending.
        /// </summary>
        public PdfBlending Blending 
        { 
            get { return blending; }
            set { blending = value; }
        }

        /// <summary>
        /// Gets or sets the line style.
        /// </summary>
        public PdfLineStyle LineStyle
        {
            get { return lineStyle; }
            set { lineStyle = value; }
        }

        /// <summary>
        /// Gets or sets the gradient.
        /// </summary>
        public PdfGradient Gradient
        {
            get { return gradient; }
            set { gradient = value; }
        }

        /// <summary>
        /// Translates the element.
        /// </summary>
        public void Translate(float tx, float ty)
        {
            // A transform failure surfaces as a PdfDocumentException and leaves the flag unset,
            // because the flag is assigned only after the try block. Scale, Rotate and Skew follow
            // the same pattern.
            try
            {
                this.drawOptions.__n8d1df3847bd84dd5784ded8e(tx, ty);
            }
            catch
            {
                throw new PdfDocumentException(
MessageCatalog.Decode(-75922959));
            }
            translated = true;
        }

        /// <summary>
        /// True if the element has been translated.
        /// </summary>
        public bool Translated
        {
            get { return translated; }
        }

        /// <summary>
        /// Scales the element.
        /// </summary>
        public void Scale(float sx, float sy)
        {
            try
            {
                this.drawOptions.__nada73f94f59e20098064ee22(sx, sy);
            }
            catch
            {
                throw new PdfDocumentException(
MessageCatalog.Decode(-75923034));
            }
            scaled = true;
        }

        /// <summary>
        /// True if the element has been scaled.
        /// </summary>
        public bool Scaled
        {
            get { return scaled; }
        }

        /// <summary>
        /// Rotates the element.
        /// </summary>
        public void Rotate(float angle)
        {
            try
            {
                this.drawOptions.__nbd951a15415ff836f76be66d(angle);
            }
            catch
            {
                throw new PdfDocumentException(
MessageCatalog.Decode(-75923117));
            }
            rotated = true;
        }

        /// <summary>
        /// True if the element has been rotated.
        /// </summary>
        public bool Rotated
        {
            get { return rotated; }
        }

        /// <summary>
        /// Skews the element.
        /// </summary>
        public void Skew(float angleX, float angleY)
        {
            try
            {
                this.drawOptions.__n56b628bfce0337391856a796(angleX, angleY);
            }
            catch
            {
                throw new PdfDocumentException(
MessageCatalog.Decode(-75923187));
            }
            skewed = true;
        }

        /// <summary>
        /// True if the element has been skewed.
        /// </summary>
        public bool Skewed
        {
            get { return skewed; }
        }

        /// <summary>
        /// Pushes the element's style into drawOptions in a fixed sequence: back color, fore color,
        /// gradient (null when none is set), line join, line cap, line width, dash pattern, color
        /// space, and finally a state built by the target graphics from transparency and blending.
        /// </summary>
        internal void ApplyStyle(PdfGraphics graphics)
        {
            this.drawOptions.__n8d1df3847bd84dd5784ded8e
(this.BackColor.NativeColor);
            this.drawOptions.__nada73f94f59e20098064ee22
(this.ForeColor.NativeColor);
            drawOptions.__n8d1df3847bd84dd5784ded8e
((Gradient == null) ? null : (IGradientBrush2)this.Gradient.gradient);
            drawOptions.__n8d1df3847bd84dd5784ded8e(PdfAlignmentConverter.ToLocalLineJoinStyle
(this.LineStyle.LineJoinStyle));
            drawOptions.__n8d1df3847bd84dd5784ded8e(PdfAlignmentConverter.ToLocalLineCapStyle
(this.LineStyle.LineCapStyle));
            drawOptions.__n70fc16313d7b77a741720175
(this.LineStyle.LineWidth);
            // A dash pattern is built only for non-default styles. It is derived from both the
            // dash style and the line width, so changing the width changes the pattern. With
            // Default, no pattern call is made.
            if (LineStyle.LineDashStyle != PdfLineDashStyle.Default)
            {
                drawOptions.__n8d1df3847bd84dd5784ded8e(DashPattern.CreateFromStyle
(PdfAlignmentConverter.ToDashStyle(this.LineStyle.LineDashStyle), 
LineStyle.LineWidth));
            }
            drawOptions.__n8d1df3847bd84dd5784ded8e(PdfAlignmentConverter.ToLocalColorSpace(ColorSpace));
            // This state is obtained from the graphics passed in, which is why ApplyStyle needs
            // the render target and cannot run at construction.
            drawOptions.__n8d1df3847bd84dd5784ded8e(graphics.GetStateAtWithOptions
(transparency, PdfAlignmentConverter.ToLocalBlending(blending)));
        }
    }
}
