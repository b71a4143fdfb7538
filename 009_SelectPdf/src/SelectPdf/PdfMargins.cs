/*
 * Wraps a Margins2 value as the public margins type, offering four float sides and one shared
 * all-zero instance. The public constructor builds the native value and turns construction
 * failures into PdfDocumentException, while the internal constructor adopts an existing Margins2
 * as it is. Each property reads and writes straight through nativeMargins, so this object keeps no
 * margin values of its own.
 */
using System;
using System.Diagnostics;

namespace SelectPdf
{
    /// <summary>
    /// PdfMargins class offers members to control the margins of a pdf page
    /// </summary>
    public class PdfMargins
    {
        #region Fields

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        internal Margins2 nativeMargins;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private static PdfMargins emptyMargins = null;

        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a PdfMargins.
        /// All margins are initialized with the specified values.
        /// </summary>
        /// <param name="left">Left margin.</param>
        /// <param name="right">Right margin.</param>
        /// <param name="top">Top margin.</param>
        /// <param name="bottom">Bottom margin.</param>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public PdfMargins(float left, float right, float top, float bottom)
        {
            try
            {
                // Margins2 takes its arguments in the order left, top, right, bottom, so the
                // public right and top parameters are passed in swapped positions.
                this.nativeMargins = new Margins2(left, top, right, bottom);
            }
            catch (Exception ex)
            {
                // The inner message is passed to string.Format as its only argument.
                throw new PdfDocumentException(string.Format(StringResolver.Decode(-75911128), ex.Message));
            }
        }

        /// <summary>
        /// This wraps a Margins2 produced elsewhere, such as Margins2.Zero(), without the try and
        /// catch of the public constructor.
        /// </summary>
        internal PdfMargins(Margins2 m)
        {
            this.nativeMargins = m;
        }

        #endregion

        #region Public properties

        /// <summary>
        /// Gets a PdfMargins structure with all margins set to zero. 
        /// </summary>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public static PdfMargins Empty
        {
            get
            {
                // The zero margins are created on first access and then cached in a static field,
                // so every caller gets the same instance. Because the properties have setters,
                // changing it also changes what later callers receive.
                if (emptyMargins == null)
                {
                    try
                    {
                        emptyMargins = new PdfMargins(Margins2.Zero()); 
                    }
                    catch (Exception ex)
                    {
                        // A failure to create the zero margins is reported with its own decoded
                        // prefix.
                        throw new PdfDocumentException(string.Format(StringResolver.Decode(-75910693), ex.Message));
                    }
                }

                return emptyMargins;
            }            
        }

        /// <summary>
        /// Gets or sets the value for the left margin, in points, 1/72 of an inch.
        /// </summary>
        public float Left
        {
            get 
            {                             
                return this.nativeMargins.Top();
            }

            set 
            { 
                this.nativeMargins.Top(value);
            }
        }

        /// <summary>
        /// Gets or sets the value for the right margin, in points, 1/72 of an inch.
        /// </summary>
        public float Right
        {
            get 
            {                
                // This reads straight from the native margins with no conversion or range check.
                return this.nativeMargins.Right();
            }

            set 
            {
                // The value is stored without validation, so negative values pass through.
                this.nativeMargins.Right(value);
            }
        }

        /// <summary>
        /// Gets or sets the value for the bottom margin, in points, 1/72 of an inch.
        /// </summary>
        public float Bottom
        {
            get 
            {                
                return this.nativeMargins.Bottom();
            }

            set 
            {
                this.nativeMargins.Bottom(value);
            }
        }
        /// <summary>
        /// Gets or sets the value for the top margin, in points, 1/72 of an inch.
        /// </summary>
        public float Top
        {
            get 
            {                
                return this.nativeMargins.Left();
            }

            set 
            {
                this.nativeMargins.Left(value);
            }
        }

        #endregion
    }
}
