/*
 * Static entry points that load certificates and return them as a
 * PdfDigitalCertificatesCollection. They load from an operating system store, either the default
 * one or one chosen with PdfCertificateSystem, or from a certificate file with an optional
 * password. Each overload gets a ColorBrush from ImageLoader and passes it to
 * PdfDigitalCertificatesCollection.CreateFromNative, which checks that it has an array. Any
 * failure on the way, including that check, is rethrown as PdfDocumentException with the inner
 * message formatted into a template, so a caller never receives a partly built collection.
 */
namespace SelectPdf
{
    using System;

    /// <summary>
    /// Defines the X509 digital certificates stores in Windows operating system that can be used
    /// to sign a PDF document. The store contain digital certificates that contain public keys
    /// used for encryption and digital signature purposes. They are typically issued, distributed and
    /// maintained by certificate authorities and other trusted organizations.
    /// </summary>
    public class PdfDigitalCertificatesStore
    {
        /// <summary>
        /// Gets a collection of digital certificates from the default Windows operating system store.
        /// </summary>
        /// <exception cref="T:SelectPdf.PdfDocumentException">Thrown when some exception occurs 
        /// while retrieving the certificates.</exception>
        public static PdfDigitalCertificatesCollection GetCertificates()
        {
            PdfDigitalCertificatesCollection digitalCerts = null;
            try
            {
                // CreateFromNative refuses a null result from CreateDefault, or one with no array.
                // Its PdfDocumentException is caught here as well and wrapped a second time, so
                // the final message nests both templates.
                digitalCerts = PdfDigitalCertificatesCollection.CreateFromNative(ImageLoader.CreateDefault());
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(String.Format(StringResolver.Decode(-75920570), ex.Message));
            }
            return digitalCerts;
        }

        /// <summary>
        /// Gets a collection of digital certificates from the Windows operating system store you specify.
        /// </summary>
        /// <param name="sysCertStore">The OS certificate store from where to retrieve the digital certificates.</param>
        /// <exception cref="T:SelectPdf.PdfDocumentException">Thrown when some exception occurs 
        /// while retrieving the certificates.</exception>
        public static PdfDigitalCertificatesCollection GetCertificates(PdfCertificateSystem sysCertStore)
        {
            PdfDigitalCertificatesCollection digitalCerts = null;
            try
            {
                // The public PdfCertificateSystem value is converted to the local one before
                // ImageLoader opens the store. Failures use the same template as the default
                // overload.
                digitalCerts = PdfDigitalCertificatesCollection.CreateFromNative(ImageLoader.CreateFromSource(PdfEnumConverter.ToLocalCertificateSystem(sysCertStore)));
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(String.Format(StringResolver.Decode(-75920570), ex.Message));
            }
            return digitalCerts;
        }

        /// <summary>
        /// Returns a collection of digital certificates stored in the certificate file you specify, without a
        /// password.
        /// </summary>
        /// <param name="certFileName">The certificate store file</param>
        /// <exception cref="T:SelectPdf.PdfDocumentException">Thrown when some exception occurs 
        /// while retrieving the certificates.</exception>
        public static PdfDigitalCertificatesCollection GetCertificates(string certFileName)
        {
            // Delegates with a null password, so a file without a password takes the same path and
            // error handling as the two-argument overload.
            return GetCertificates(certFileName, null);
        }

        /// <summary>
        /// Returns a collection of digital certificates stored in the certificate file you specify, using a
        /// password.
        /// </summary>
        /// <param name="certFileName">The certificate store file</param>
        /// <param name="password">The password used to access the certificate store file</param>
        /// <exception cref="T:SelectPdf.PdfDocumentException">Thrown when some exception occurs 
        /// while retrieving the certificates.</exception>
        public static PdfDigitalCertificatesCollection GetCertificates(string certFileName, string password)
        {
            PdfDigitalCertificatesCollection digitalCerts = null;
            try
            {
                // Both arguments go to ImageLoader.CreateFromPaths unchanged, and the file name is
                // not checked here. A null or missing file fails inside that call and is reported
                // under this overload's own template.
                digitalCerts = PdfDigitalCertificatesCollection.CreateFromNative(ImageLoader.CreateFromPaths(certFileName, password));
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(String.Format(StringResolver.Decode(-75920521), ex.Message));
            }
            return digitalCerts;
        }
    }
}
