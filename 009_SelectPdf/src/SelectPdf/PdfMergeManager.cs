/*
 * Builds one new PDF by adding several existing documents, in call order, to the end of a private
 * PdfDocument2, then returns it in the same ways as the base manager. The constructor fixes the
 * conformance from the chosen standard, sets a title and sets normal compression. Each Append
 * overload opens its source as a PdfDocument3 and adds it to the end. The output methods override
 * the base ones, run this class's own CheckLicense and write mergeDocument rather than
 * internalDoc. Close releases both documents.
 */
using System;
using System.Diagnostics;
using System.IO;

namespace SelectPdf
{
    /// <summary>
    /// PdfMergeManager class offers methods and properties to merge multiple PDF documents into a PDF document.
    /// </summary>
    public class PdfMergeManager : PdfManager
    {
        #region Private fields

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PdfDocument2 mergeDocument;

        #endregion

        #region Constructors

        /// <summary>
        /// PdfMergeManager constructor.
        /// </summary>
        /// <param name="pdfStandard">The PdfStandard to use (ideally the same as the documents to merge).</param>
        public PdfMergeManager(PdfStandard pdfStandard)
        {
            // Type 5 matches no branch in ApplyManagerTypeSettings, so a later base Load on this
            // instance applies no extra settings.
            this.internalManagerType = 5;

            // The conformance is set only here, at construction, and this class has no member that
            // changes it later.
            var conformance = PdfEnumConverter.ToPdfaConformance(pdfStandard);
            mergeDocument = new PdfDocument2(conformance);
            mergeDocument.GetDocumentInformation().SetTitle(StringResolver.Decode(-75755725));
            mergeDocument.SetCompressionLevel(CompressionLevel2.Normal);
        }

        #endregion

        #region Public methods

        /// <summary>
        /// Adds a file at the end of the instance of the document.
        /// </summary>
        /// <param name="fileName">The file name.</param>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public void Append(string fileName)
        {
            // Unlike Load, these overloads do not check their arguments first. A null file name,
            // stream or array fails inside the PdfDocument3 constructor and surfaces as
            // PdfDocumentException with the load-failure prefix.
            try
            {
                // Each source becomes a new PdfDocument3 that this method neither keeps nor closes
                // after passing it to Append.
                PdfDocument3 doc = new PdfDocument3(fileName);
                mergeDocument.Append(doc);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(StringResolver.Decode(-75910635) + ex.Message);
            }
        }

        /// <summary>
        /// Adds a file at the end of the instance of the document.
        /// </summary>
        /// <param name="fileName">The file name.</param>
        /// <param name="password">The password.</param>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public void Append(string fileName, string password)
        {
            try
            {
                // A null password is passed on without a check, unlike in the base Load overloads.
                PdfDocument3 doc = new PdfDocument3(fileName, password);
                mergeDocument.Append(doc);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(StringResolver.Decode(-75910635) + ex.Message);
            }
        }

        /// <summary>
        /// Adds a file, in a form of a stream, at the end of the instance of the document.
        /// </summary>
        /// <param name="stream">The stream containing the file.</param>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public void Append(Stream stream)
        {
            try
            {
                PdfDocument3 doc = new PdfDocument3(stream);
                mergeDocument.Append(doc);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(StringResolver.Decode(-75910635) + ex.Message);
            }
        }

        /// <summary>
        /// Adds a file, in a form of a stream, at the end of the instance of the document.
        /// </summary>
        /// <param name="stream">The stream containing the file.</param>
        /// <param name="password">The password.</param>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public void Append(Stream stream, string password)
        {
            try
            {
                PdfDocument3 doc = new PdfDocument3(stream, password);
                mergeDocument.Append(doc);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(StringResolver.Decode(-75910635) + ex.Message);
            }
        }

        /// <summary>
        /// Adds a file, in a form of a byte array, at the end of the instance of the document.
        /// </summary>
        /// <param name="fileBytes">The file containing the file.</param>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public void Append(byte[] fileBytes)
        {
            try
            {
                PdfDocument3 doc = new PdfDocument3(fileBytes);
                mergeDocument.Append(doc);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(StringResolver.Decode(-75910635) + ex.Message);
            }
        }

        /// <summary>
        /// Adds a file, in a form of a byte array, at the end of the instance of the document.
        /// </summary>
        /// <param name="fileBytes">The file containing the file.</param>
        /// <param name="password">The password.</param>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public void Append(byte[] fileBytes, string password)
        {
            try
            {
                PdfDocument3 doc = new PdfDocument3(fileBytes, password);
                mergeDocument.Append(doc);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(StringResolver.Decode(-75910635) + ex.Message);
            }
        }

        /// <summary>
        /// Adds a PdfDocument at the end of the instance of the document.
        /// </summary>
        /// <param name="document">The document to append.</param>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public void Append(PdfDocument document)
        {
            // Only the PdfDocument pair checks for null up front, and it uses the same decoded
            // message as the base Load.
            if (document == null)
                throw new PdfDocumentException(StringResolver.Decode(-75910358));

            try
            {
                // As in the base Load, the document is written to memory and parsed again, so the
                // merge works from the saved bytes rather than the live object.
                MemoryStream ms = new MemoryStream();
                document.Save(ms);
                PdfDocument3 doc = new PdfDocument3(ms);

                mergeDocument.Append(doc);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(StringResolver.Decode(-75910635) + ex.Message);
            }
        }

        /// <summary>
        /// Adds a PdfDocument at the end of the instance of the document.
        /// </summary>
        /// <param name="document">The document to append.</param>
        /// <param name="password">The password.</param>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public void Append(PdfDocument document, string password)
        {
            if (document == null)
                throw new PdfDocumentException(StringResolver.Decode(-75910358));

            try
            {
                MemoryStream ms = new MemoryStream();
                document.Save(ms);
                ms.Position = 0;
                PdfDocument3 doc = new PdfDocument3(ms, password);

                mergeDocument.Append(doc);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(StringResolver.Decode(-75910635) + ex.Message);
            }
        }

        /// <summary>
        /// Saves the PDF document to a byte array.
        /// </summary>
        /// <returns>Returns the instance content in a byte array.</returns>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public override byte[] Save()
        {
            // check license key
            this.CheckLicense();

            // CheckLicense runs before the try, so license errors reach the caller unwrapped. It
            // may stamp text onto mergeDocument, so each output call can add another stamp.
            byte[] fileBytes = null;

            MemoryStream ms = new MemoryStream();
            try
            {
                mergeDocument.Save(ms);

                // Only Length bytes are copied from the possibly larger internal buffer, as in the
                // base Save.
                fileBytes = new byte[ms.Length];
                Array.Copy(ms.GetBuffer(), fileBytes, fileBytes.Length);
            }
            catch (System.Threading.ThreadAbortException)
            {
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(StringResolver.Decode(-75910937) + ex.Message);
            }
            finally
            {
                ms.Dispose();
            }

            return fileBytes;
        }

        /// <summary>
        /// Saves the PDF document to a stream.
        /// </summary>
        /// <param name="stream">The stream to save the PDF document to.</param>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public override void Save(Stream stream)
        {
            // check license key
            this.CheckLicense();

            // Unlike the base overload, this does not call PrepareOutput, and only the license
            // check runs before writing.
            try
            {
                mergeDocument.Save(stream);
            }
            catch (System.Threading.ThreadAbortException)
            {
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(StringResolver.Decode(-75910937) + ex.Message);
            }
        }

        /// <summary>
        /// Gets the PdfDocument instance.
        /// </summary>
        /// <returns>Returns a PdfDocument instance that contains a copy of PdfManager instance content.</returns>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public override PdfDocument GetDocument()
        {
            // check license key
            this.CheckLicense();

            PdfDocument document = null;

            MemoryStream ms = new MemoryStream();
            try
            {
                mergeDocument.Save(ms);
                // The buffer is rewound so the new PdfDocument reads the merged bytes from the
                // start.
                ms.Position = 0;

                // The owner password is preferred over the user password, and both are read from
                // mergeDocument rather than internalDoc.
                if (!String.IsNullOrEmpty(mergeDocument.GetSecurityOptions().GetOwnerPassword()))
                    document = new PdfDocument(ms, mergeDocument.GetSecurityOptions().GetOwnerPassword());
                else if (!String.IsNullOrEmpty(mergeDocument.GetSecurityOptions().GetUserPassword()))
                    document = new PdfDocument(ms, mergeDocument.GetSecurityOptions().GetUserPassword());
                else
                    document = new PdfDocument(ms);

            }
            catch (System.Threading.ThreadAbortException)
            {
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(StringResolver.Decode(-75910993) + ex.Message);
            }

            return document;
        }


        /// <summary>
        /// Saves the PDF document to a file.
        /// </summary>
        /// <param name="fileName">The file to save the PDF document to.</param>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public override void Save(string fileName)
        {
            // check license key
            this.CheckLicense();

            try
            {
                mergeDocument.Save(fileName);
            }
            catch (System.Threading.ThreadAbortException)
            {
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(StringResolver.Decode(-75910937) + ex.Message);
            }
        }

        /// <summary>
        /// Closes the MergeManager instance.
        /// </summary>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public override void Close()
        {
            try
            {
                // mergeDocument is closed first, and internalDoc is closed only when a base Load
                // has set it. An exception from the first close skips the second and is reported
                // only as the decoded text.
                mergeDocument.Close();

                if (this.internalDoc != null)
                    this.internalDoc.Close();
            }
            catch (System.Threading.ThreadAbortException)
            {
            }
            catch (Exception)
            {
                throw new PdfDocumentException(StringResolver.Decode(-75911083));
            }
        }

        #endregion

        #region Private methods

        /// <summary>
        /// Checks if there is a license key and if it is valid.
        /// </summary>
        /// <exception cref="HtmlToPdfException">If the license key is invalid.</exception>
        private void CheckLicense()
        {
            // This makes the same decision as the base class's private CheckLicense, which cannot
            // be called from here, but applies it to mergeDocument. A Limited key past the
            // compared time throws HtmlToPdfException, and a nonzero kind turns stamping off.
            bool displayEvaluationWatermark = true;
 
            // check license key
            if (!String.IsNullOrEmpty(GlobalProperties.LicenseKey))
            {
                // valid license ?
                ReceiptRecord licenseKey = VersionValidator.ValidateVersion(GlobalProperties.LicenseKey);
  
                if (licenseKey.GetStatus() == LicenseType.Limited)
                {
                    if (DateTime.Now.CompareTo(licenseKey.GetIssuedAt()) > 0)
                        throw new HtmlToPdfException(StringResolver.Decode(-75753811));
                }

                if (licenseKey.GetKind() != 0)
                    displayEvaluationWatermark = false;
            }

            try
            {
                // Stamping needs a positive GetPdfaValidationCount on the merged document, and any
                // failure while stamping is swallowed.
                if (mergeDocument.GetPdfaValidationCount() > 0)
                {
                    // add the evaluation message ? 
                    if (displayEvaluationWatermark) 
                        this.AddEvaluationText(mergeDocument, StringResolver.Decode(-75753917)); 
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Adds the evaluation text to the document.
        /// </summary>
        /// <param name="doc">The PDF document to add the text to.</param>
        /// <param name="s">Evaluation message string.</param>
        private void AddEvaluationText(PdfDocument2 doc, string s)
        {
            // Null or empty text is rejected with ArgumentNullException, but the caller's catch
            // swallows it, so output continues without the stamp.
            if (s == null || s == String.Empty)
                throw new ArgumentNullException(StringResolver.Decode(-75910771));

            // add the eval text
            MeasuredText evalFont = new PdfFont2(new System.Drawing.Font(StringResolver.Decode(-75498699), 14, System.Drawing.FontStyle.Bold), true);
            // One centered format is shared by all pages.
            Paragraph2 textFormat = new Paragraph2();
            textFormat.SetAlignment(TextAlignment.Center);

            // Pages come from GetPdfaContext. Each text box is sized from that page's size minus
            // the document-wide margins from GetPageSize, not per-page margins.
            foreach (PdfPage4 page in doc.GetPdfaContext())
            {
                float layoutWidth = page.GetSize().Width - doc.GetPageSize().GetMargins().GetLeft() - doc.GetPageSize().GetMargins().GetRight();
                float layoutHeight = page.GetSize().Height - doc.GetPageSize().GetMargins().GetTop() - doc.GetPageSize().GetMargins().GetBottom();

                // The box spans the full layout width from x = 0, and its top sits at half the
                // layout height. A 612 by 792 page with 36 on every side gives a 540-wide box
                // whose top is at 360.
                System.Drawing.RectangleF textRect = new System.Drawing.RectangleF(0.0F, layoutHeight / 2.0F, layoutWidth, evalFont.MeasureHeight());

                // The text is drawn in red with the shared brush from ColorBrushCache, as in the
                // base class.
                page.GetCanvas().DrawString(s, evalFont, ColorBrushCache.GetRed(), textRect, textFormat);
            }
        }

        #endregion
    }
}
