/*
 * Loads one existing PDF into a single internal document held in internalDoc, then returns it as a
 * file, a stream, a byte array or a new PdfDocument. Every Load overload checks its argument,
 * builds internalDoc from that source and calls ApplyManagerTypeSettings, so internalManagerType
 * shapes the save options or the page size. Any failure is rethrown as PdfDocumentException with
 * the inner message appended. Every output method runs PrepareOutput and CheckLicense before
 * writing, and CheckLicense may draw an evaluation line onto each page of internalDoc itself. A
 * Load must therefore come before Save, GetDocument or Close, since all of them use internalDoc.
 */
using System;
using System.Drawing;
using System.IO;

namespace SelectPdf
{
    /// <summary>
    /// PdfManager class offers methods and properties to load, create and edit PDF documents.
    /// </summary>
    public class PdfManager
    {
        #region Fields

        // internal document
        protected internal PdfDocument3 internalDoc = null;
        // manager type
        protected internal int internalManagerType = 0;

        #endregion

        #region Public methods

        /// <summary>
        /// Loads the content of the file in the PdfManager instance.
        /// </summary>
        /// <param name="fileName">The file name.</param>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public void Load(string fileName)
        {
            // check params
            if (fileName == null)
                throw new PdfDocumentException(StringResolver.Decode(-75910575));

            // Building the document and applying the type settings share one try, so a settings
            // failure is reported the same way as a failed parse.
            try
            {
                // This replaces any previously loaded document, and this method does not close the
                // old instance.
                this.internalDoc = new PdfDocument3(fileName);
                // This must run after the assignment above, because it reads page sizes and save
                // options from the new internalDoc.
                this.ApplyManagerTypeSettings();
            }
            catch (Exception ex)
            {
                // Only the inner exception's message survives here. It is joined onto the decoded
                // prefix and is not attached as an InnerException.
                throw new PdfDocumentException(StringResolver.Decode(-75910635) + ex.Message);
            }
        }

        /// <summary>
        /// Loads the content of the file in the PdfManager instance.
        /// </summary>
        /// <param name="fileName">The file name.</param>
        /// <param name="password">The password.</param>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public void Load(string fileName, string password)
        {
            // check params
            if (fileName == null)
                throw new PdfDocumentException(StringResolver.Decode(-75910575));

            // The password overloads reject null but accept an empty string, which is passed to
            // the PdfDocument3 constructor unchanged.
            if (password == null)
                throw new PdfDocumentException(StringResolver.Decode(-75910179));

            try
            {
                // This takes the same path as the file-only overload, with the password handed to
                // the document constructor as well.
                this.internalDoc = new PdfDocument3(fileName, password);
                this.ApplyManagerTypeSettings();
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(StringResolver.Decode(-75910635) + ex.Message);
            }
        }

        /// <summary>
        /// Loads the content of the stream in the PdfManager instance.
        /// </summary>
        /// <param name="stream">Stream containing the PDF document.</param>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public void Load(Stream stream)
        {
            // check params
            if (stream == null)
                throw new PdfDocumentException(StringResolver.Decode(-75910256));

            try
            {
                // The caller keeps the stream, because this method neither rewinds nor disposes
                // it.
                this.internalDoc = new PdfDocument3(stream);
                this.ApplyManagerTypeSettings();
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(StringResolver.Decode(-75910635) + ex.Message);
            }
        }

        /// <summary>
        /// Loads the content of the stream in the PdfManager instance.
        /// </summary>
        /// <param name="stream">Stream containing the PDF document.</param>
        /// <param name="password">The password.</param>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public void Load(Stream stream, string password)
        {
            // check params
            if (stream == null)
                throw new PdfDocumentException(StringResolver.Decode(-75910256));

            if (password == null)
                throw new PdfDocumentException(StringResolver.Decode(-75910179));

            try
            {
                this.internalDoc = new PdfDocument3(stream, password);
                this.ApplyManagerTypeSettings();
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(StringResolver.Decode(-75910635) + ex.Message);
            }
        }

        /// <summary>
        /// Loads the content of the PDF document (in the form of a byte array) in the PdfManager instance.
        /// </summary>
        /// <param name="fileBytes">The PDF document in the form of a byte array.</param>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public void Load(byte[] fileBytes)
        {
            // check params
            if (fileBytes == null)
                throw new PdfDocumentException(StringResolver.Decode(-75910319));

            try
            {
                // The array is passed as given, so an empty array reaches the constructor and any
                // failure there surfaces as PdfDocumentException.
                this.internalDoc = new PdfDocument3(fileBytes);
                this.ApplyManagerTypeSettings();
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(StringResolver.Decode(-75910635) + ex.Message);
            }
        }

        /// <summary>
        /// Loads the content of the PDF document (in the form of a byte array) in the PdfManager instance.
        /// </summary>
        /// <param name="fileBytes">The PDF document in the form of a byte array.</param>
        /// <param name="password">The password.</param>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public void Load(byte[] fileBytes, string password)
        {
            // check params
            if (fileBytes == null)
                throw new PdfDocumentException(StringResolver.Decode(-75910319));

            if (password == null)
                throw new PdfDocumentException(StringResolver.Decode(-75910179));

            try
            {
                this.internalDoc = new PdfDocument3(fileBytes, password);
                this.ApplyManagerTypeSettings();
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(StringResolver.Decode(-75910635) + ex.Message);
            }
        }

        /// <summary>
        /// Loads the content of the PDF document in the PdfManager instance.
        /// </summary>
        /// <param name="document">The PDF document.</param>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public void Load(PdfDocument document)
        {
            // check params
            if (document == null)
                throw new PdfDocumentException(StringResolver.Decode(-75910358));

            try
            {
                // The public document is written into an in-memory buffer and parsed again, so
                // internalDoc is built from the saved bytes rather than from the document object
                // itself.
                MemoryStream ms = new MemoryStream();
                document.Save(ms);

                this.internalDoc = new PdfDocument3(ms);
                this.ApplyManagerTypeSettings();
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(StringResolver.Decode(-75910635) + ex.Message);
            }
        }

        /// <summary>
        /// Loads the content of the PDF document in the PdfManager instance.
        /// </summary>
        /// <param name="document">The PDF document.</param>
        /// <param name="password">The password.</param>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public void Load(PdfDocument document, string password)
        {
            // check params
            if (document == null)
                throw new PdfDocumentException(StringResolver.Decode(-75910358));

            if (password == null)
                throw new PdfDocumentException(StringResolver.Decode(-75910179));

            try
            {
                MemoryStream ms = new MemoryStream();
                document.Save(ms);
                ms.Position = 0;

                // The password is applied to the bytes produced by document.Save, not to the
                // source object.
                this.internalDoc = new PdfDocument3(ms, password);
                this.ApplyManagerTypeSettings();
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(StringResolver.Decode(-75910635) + ex.Message);
            }
        }

        /// <summary>
        /// Saves the instance content in a file.
        /// </summary>
        /// <param name="fileName">File name to save to.</param>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public virtual void Save(string fileName)
        {
            // Both preparation steps run before the try, so a license exception from CheckLicense
            // reaches the caller as HtmlToPdfException and is not wrapped.
            this.PrepareOutput();
            // CheckLicense may draw the evaluation text onto internalDoc in place, and each call
            // draws it again.
            this.CheckLicense();

            // ThreadAbortException is caught on its own so it is not wrapped, and the runtime
            // raises it again when the empty catch block ends.
            try
            {
                // If nothing was loaded, internalDoc is null and the NullReferenceException raised
                // here is wrapped by the general catch.
                this.internalDoc.Save(fileName);
            }
            catch (System.Threading.ThreadAbortException)
            {
            }
            catch (Exception ex)
            {
                // Save failures use a different decoded prefix from load failures, followed by the
                // inner message.
                throw new PdfDocumentException(StringResolver.Decode(-75910937) + ex.Message);
            }
        }

        /// <summary>
        /// Saves the instance content in a stream.
        /// </summary>
        /// <param name="stream">The stream to save to.</param>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public virtual void Save(Stream stream)
        {
            this.PrepareOutput();
            this.CheckLicense();

            try
            {
                // This method writes to the target stream but does not rewind or close it.
                this.internalDoc.Save(stream);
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
        /// Saves the instance content in a byte array.
        /// </summary>
        /// <returns>Returns the instance content in a byte array.</returns>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public virtual byte[] Save()
        {
            this.PrepareOutput();
            this.CheckLicense();

            byte[] fileBytes = null;

            MemoryStream ms = new MemoryStream();
            try
            {
                this.internalDoc.Save(ms);

                // ms.Length is the number of bytes written, while GetBuffer returns the whole
                // internal buffer, which can be larger. Copying only Length bytes drops the unused
                // capacity: 5,000 bytes written into an 8,192-byte buffer give a 5,000-byte array.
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
                // Disposal runs on success and on failure, and by then the copy is already taken,
                // so the returned array does not depend on ms.
                ms.Dispose();
            }

            return fileBytes;
        }

        /// <summary>
        /// Gets the PdfDocument instance.
        /// </summary>
        /// <returns>Returns a PdfDocument instance that contains a copy of PdfManager instance content.</returns>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public virtual PdfDocument GetDocument()
        {
            this.PrepareOutput();
            this.CheckLicense();

            PdfDocument document = null;

            MemoryStream ms = new MemoryStream();
            try
            {
                this.internalDoc.Save(ms);
                // The buffer is rewound so the PdfDocument constructor reads from the first byte
                // written rather than from the end.
                ms.Position = 0;

                // The owner password takes priority over the user password, and both are read from
                // the security options of internalDoc. For example, an empty owner password and a
                // set user password give the user password, and if neither is set the copy opens
                // without one.
                if (!String.IsNullOrEmpty(this.internalDoc.GetSecurityOptions().GetOwnerPassword()))
                    document = new PdfDocument(ms, this.internalDoc.GetSecurityOptions().GetOwnerPassword());
                else if (!String.IsNullOrEmpty(this.internalDoc.GetSecurityOptions().GetUserPassword()))
                    document = new PdfDocument(ms, this.internalDoc.GetSecurityOptions().GetUserPassword());
                else
                    document = new PdfDocument(ms);

            }
            catch (System.Threading.ThreadAbortException)
            {
            }
            catch (Exception ex)
            {
                // This failure uses its own decoded prefix, different from the save and load
                // messages.
                throw new PdfDocumentException(StringResolver.Decode(-75910993) + ex.Message);
            }

            return document;
        }

        /// <summary>
        /// Closes the PdfManager instance;
        /// </summary>
        /// <exception cref="PdfDocumentException">If error occurs.</exception>
        public virtual void Close()
        {
            // Closing does not reset internalDoc, so the field still refers to the closed document
            // afterwards.
            try
            {
                this.internalDoc.Close();
            }
            catch (System.Threading.ThreadAbortException)
            {
            }
            catch (Exception)
            {
                // The original exception, including its message, is dropped, and only the decoded
                // text is reported.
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
            // Stamping is on by default, and only a present key whose kind is nonzero turns it
            // off.
            bool displayEvaluationWatermark = true;

            // check license key
            if (!String.IsNullOrEmpty(GlobalProperties.LicenseKey))
            {
                // valid license ?
                ReceiptRecord licenseKey = VersionValidator.ValidateVersion(GlobalProperties.LicenseKey);

                // For a Limited license the current local time is compared with the value from
                // GetIssuedAt, and output stops with HtmlToPdfException once the present moment is
                // later. Exceptions from ValidateVersion are outside the try below and reach the
                // caller.
                if (licenseKey.GetStatus() == LicenseType.Limited)
                {
                    if (DateTime.Now.CompareTo(licenseKey.GetIssuedAt()) > 0)
                        throw new HtmlToPdfException(StringResolver.Decode(-75753811));
                }

                // Kind zero keeps the watermark on even when a key is set.
                if (licenseKey.GetKind() != 0)
                    displayEvaluationWatermark = false;
            }

            // Only the page stamping is guarded. Any exception from counting or drawing is
            // swallowed, so output continues without the text.
            try
            {
                // Text is drawn only when GetPdfaValidationCount is positive, so a count of zero
                // draws nothing even without a key.
                if (this.internalDoc.GetPdfaValidationCount() > 0)
                {
                    // add the evaluation message ? 
                    if (displayEvaluationWatermark)
                        this.AddEvaluationText(this.internalDoc, StringResolver.Decode(-75753917)); 
                }
            }
            catch
            { }
        }

        /// <summary>
        /// Adds the evaluation text to the document.
        /// </summary>
        /// <param name="doc">The PDF document to add the text to.</param>
        /// <param name="s">Evaluation message string.</param>
        private void AddEvaluationText(PdfDocument3 doc, string s)
        {
            // add the eval text
            MeasuredText evalFont = new StandardFontMetrics(Standard14Font.Helvetica, 14, FontStyle2.Bold);
            // One centered paragraph format is shared by every page.
            Paragraph2 textFormat = new Paragraph2();
            textFormat.SetAlignment(TextAlignment.Center);

            // Each page is measured on its own, so pages of different sizes each get the text at
            // their own vertical middle.
            foreach (PageElement page in doc.GetPages())
            {
                float layoutWidth = page.GetCanvas().GetSize().Width;
                float layoutHeight = page.GetCanvas().GetSize().Height;

                // The box starts at the left edge, is 60 units narrower than the canvas, has its
                // top 20 units above the vertical center and is one font line tall. For a 612 by
                // 792 canvas it is 552 wide with its top at 376.
                RectangleF textRect = new RectangleF(0.0F, layoutHeight / 2.0F - 20, layoutWidth - 60, evalFont.MeasureHeight());

                // The text is drawn in red using the brush from ColorBrushCache.
                page.GetCanvas().DrawString(s, evalFont, ColorBrushCache.GetRed(), textRect, textFormat); 
            }
        }

        /// <summary>
        /// This wraps the given array in a MemoryStream over the same bytes, and null is rejected
        /// with ArgumentNullException.
        /// </summary>
        private static Stream ToStream(byte[] bytes)
        {
            if (bytes == null)
                throw new ArgumentNullException(StringResolver.Decode(-75911139));

            return new MemoryStream(bytes);
        }

        private void PrepareOutput()
        {
        }

        /// <summary>
        /// This adjusts the loaded document according to internalManagerType. Value 2 switches
        /// saving to a classic cross-reference table without object streams, and value 4 takes a
        /// page size and orientation from the first page. Any other value, including the default 0
        /// and the 5 set by PdfMergeManager, changes nothing.
        /// </summary>
        private void ApplyManagerTypeSettings()
        {
            if (this.internalManagerType == 2)
            {
                this.internalDoc.GetSaveOptions().SetCrossRefKind(CrossRefKind.CrossReferenceTable);
                this.internalDoc.GetSaveOptions().SetObjectStreams(false);
            }
            else if (this.internalManagerType == 4)
            {
                // Any failure in this branch is swallowed, so loading still succeeds without the
                // size being set.
                try
                {
                    // A width equal to the height counts as portrait. For example, 595 by 842
                    // gives portrait and 842 by 595 gives landscape, and the measured size is kept
                    // in both cases.
                    float resultWidth = 0;
                    float resultHeight = 0;

                    SizeF sz = this.internalDoc.GetPages()[0].GetCanvas().GetSize();
                    resultWidth = sz.Width;
                    resultHeight = sz.Height;

                    sz = this.internalDoc.GetPages()[0].GetCanvas().GetSize();
                    resultWidth = sz.Width;
                    resultHeight = sz.Height;

                    // keep the size of the first page, orientation from its proportions
                    if (resultWidth <= resultHeight)
                    {
                        ((PdfResizeManager)this).PageSize = new PdfCustomPageSize(resultWidth, resultHeight);
                        ((PdfResizeManager)this).PageOrientation = PdfPageOrientation.Portrait;
                    }
                    else
                    {
                        ((PdfResizeManager)this).PageSize = new PdfCustomPageSize(resultWidth, resultHeight);
                        ((PdfResizeManager)this).PageOrientation = PdfPageOrientation.Landscape;
                    }
                }
                catch
                { }
            }
        }

        #endregion
    }
}
