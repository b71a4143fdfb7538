/*
 * Holds one colour as an engine colour object built from a System.Drawing colour, a gray level,
 * RGB bytes or CMYK floats. Every component property reads or writes that single native object, so
 * the RGB, gray and CMYK values are all views of the same stored colour. Construction and
 * conversion back to System.Drawing.Color wrap engine errors in PdfDocumentException. The
 * component properties let engine errors pass through unchanged. Implicit conversions let the type
 * stand in for System.Drawing.Color in assignments and arguments.
 */
using System;
using System.Diagnostics;
using System.Drawing;

namespace SelectPdf
{
	/// <summary>
	/// The PdfColor class stores color values.
	/// </summary>
	public class PdfColor
	{
		#region Fields

        /// <summary>
        /// The only colour state; every constructor creates it and every property delegates to it.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        internal NativeColor nativeColor;

		#endregion

		#region Constructors

		/// <summary>
		/// Initializes a new member of the SelectPdf.PdfColor class with a System.Drawing.Color structure.
		/// </summary>
		/// <param name="color">The RGB color to use.</param>
		public PdfColor(Color color)
		{
			try
			{
				// An engine rejection is rethrown with InvalidColorValueMessage formatted with the
				// engine's own message; every constructor below follows the same pattern.
				nativeColor = new NativeColor(color);
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format(PdfDocumentException.PdfColorType.InvalidColorValueMessage, ex.Message));
			}
		}

        /// <summary>
        /// Initializes a new member of the SelectPdf.PdfColor class with a gray value.
        /// </summary>
        /// <param name="gray">The gray level (interval [0.0f, 1.0f]).</param>
        public PdfColor(float gray)
        {
            try
            {
                // A single float selects this gray constructor, so new PdfColor(0.5f) gives a gray
                // level rather than an RGB or CMYK colour.
                nativeColor = new NativeColor(gray);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(PdfDocumentException.PdfColorType.InvalidColorValueMessage, ex.Message));
            }
        }

		/// <summary>
		/// Initializes a new member of the SelectPdf.PdfColor class with RGB values.
		/// </summary>
		/// <param name="red">The red value.</param>
		/// <param name="green">The green value.</param>
		/// <param name="blue">The blue value.</param>
		public PdfColor(byte red, byte green, byte blue)
		{
			try
			{
				nativeColor = new NativeColor(red, green, blue);
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format(PdfDocumentException.PdfColorType.InvalidColorValueMessage, ex.Message));
			}
		}

		/// <summary>
		/// Initializes a new member of the SelectPdf.PdfColor class with CMYK values.
		/// </summary>
		/// <param name="cyan">The cyan value (interval [0.0f, 1.0f]).</param>
		/// <param name="magenta">The magenta value (interval [0.0f, 1.0f]).</param>
		/// <param name="yellow">The yellow value (interval [0.0f, 1.0f]).</param>
		/// <param name="key">The key value (interval [0.0f, 1.0f]).</param>
		public PdfColor(float cyan, float magenta, float yellow, float key)
		{
            try
            {
                // Four floats select the CMYK constructor; the values are handed to the engine
                // without checks here, so any range rule is enforced there and reported as
                // PdfDocumentException.
                nativeColor = new NativeColor(cyan, magenta, yellow, key);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(PdfDocumentException.PdfColorType.InvalidColorValueMessage, ex.Message));
            }
		}

		#endregion

        #region Public properties

        /// <summary>
        /// Created once when the type is first used and then shared; the component setters mutate
        /// the underlying native colour, so changing a component on Empty changes it for every
        /// later reader.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private static PdfColor m_empty = new PdfColor((Color)NativeColor.GetEmpty());
        /// <summary>
        /// Gets a null color.
        /// </summary>
        public static PdfColor Empty
        {
            get { return m_empty; }
        }

        /// <summary>
        /// Gets or sets the RGB red component value.
        /// </summary>
        public byte Red
        {
            // The component accessors have no try block, so engine exceptions from these getters
            // and setters reach the caller unwrapped.
            get { return nativeColor.GetRed(); }
            set { nativeColor.SetRed(value); }
        }

        /// <summary>
        /// Gets or sets the RGB blue component value.
        /// </summary>
        public byte Blue
        {
            get { return nativeColor.GetBlue(); }
            set { nativeColor.SetBlue(value); }
        }

        /// <summary>
        /// Gets or sets the RGB green component value.
        /// </summary>
        public byte Green
        {
            get { return nativeColor.GetGreen(); }
            set { nativeColor.SetGreen(value); }
        }

        /// <summary>
        /// Gets or sets the gray level (interval [0.0f, 1.0f]).
        /// </summary>
        public float Gray
        {
            get { return nativeColor.GetGray(); }
            set { nativeColor.SetGray(value); }
        }

        /// <summary>
        /// Gets or sets the cyan value (interval [0.0f, 1.0f]).
        /// </summary>
        public float Cyan
        {
            get { return nativeColor.GetCyan(); }
            set { nativeColor.SetCyan(value); }
        }

        /// <summary>
        /// Gets or sets the magenta value (interval [0.0f, 1.0f]).
        /// </summary>
        public float Magenta
        {
            get { return nativeColor.GetMagenta(); }
            set { nativeColor.SetMagenta(value); }
        }

        /// <summary>
        /// Gets or sets the yellow value (interval [0.0f, 1.0f]).
        /// </summary>
        public float Yellow
        {
            get { return nativeColor.GetYellow(); }
            set { nativeColor.SetYellow(value); }
        }

        /// <summary>
        /// Gets or sets the key value (interval [0.0f, 1.0f]).
        /// </summary>
        public float Key
        {
            get { return nativeColor.GetKey(); }
            set { nativeColor.SetKey(value); }
        }
        #endregion

        #region Operators

        /// <summary>
        /// Lets a System.Drawing.Color be passed where a PdfColor is expected, going through the
        /// Color constructor and its error handling.
        /// </summary>
        public static implicit operator PdfColor(Color color)
		{
			return new PdfColor(color);
		}

        public static implicit operator System.Drawing.Color(PdfColor color)
        {
            // Opaque black placeholder that is never returned, since a failed conversion throws.
            System.Drawing.Color wColor = System.Drawing.Color.FromArgb(0, 0, 0);
            try
            {
                // A null PdfColor fails on .nativeColor inside the try, so it is reported as
                // PdfDocumentException with CannotConvertColorTypeToColorMessage rather than as a
                // null reference.
                wColor = (System.Drawing.Color)color.nativeColor;
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(string.Format(PdfDocumentException.PdfColorType.CannotConvertColorTypeToColorMessage, ex.Message));
            }
            return wColor;
        }

		#endregion
	}
}
