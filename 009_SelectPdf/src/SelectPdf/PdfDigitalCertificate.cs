/*
 * Exposes read-only details of one certificate: version, serial number, issuer, subject and
 * validity dates. Each property reads the value from a DocumentModel every time it is accessed.
 * Instances are built through CreateFromNative, which refuses a null DocumentModel. The wrapped
 * object stays available to the library through the internal m_csharpKit field, which the
 * signature element passes on when it signs.
 */
namespace SelectPdf
{
    using System;
    using System.Diagnostics;

    /// <summary>
    /// Describes a X509 digital certificate stored in the Windows operating system certificates store.
    /// </summary>
    public class PdfDigitalCertificate
    {
        internal static PdfDigitalCertificate CreateFromNative(DocumentModel csharpKit)
        {
            // Refusing null means every wrapper returned here has a DocumentModel behind it. The
            // collection lookups test for null before calling, so that a missing match returns
            // null instead of reaching this throw.
            if (csharpKit == null)
                throw new PdfDocumentException(StringResolver.Decode(-75920353));

            PdfDigitalCertificate pdfDigitalCertificate = new PdfDigitalCertificate();
            pdfDigitalCertificate.m_csharpKit = csharpKit;
            return pdfDigitalCertificate;
        }

        /// <summary>
        /// Gets the X509 certificate version number.
        /// </summary>
        public int Version
        {
            get
            {
                return m_csharpKit.GetVersion();
            }
        }

        /// <summary>
        /// Gets the X509 certificate serial number.
        /// </summary>
        public byte[] SerialNumber
        {
            get
            {
                // Returns whatever array GetSerialNumber gives. The collection's
                // GetCertBySerialNumber takes a byte array of this kind for lookups.
                return m_csharpKit.GetSerialNumber();
            }
        }

        /// <summary>
        /// Gets the name of the X509 certificate issuer.
        /// </summary>
        public string Issuer
        {
            get
            {
                return m_csharpKit.GetIssuer();
            }
        }

        /// <summary>
        /// Gets the name of the X509 certificate subject.
        /// </summary>
        public string Subject
        {
            get
            {
                return m_csharpKit.GetSubject();
            }
        }

        /// <summary>
        /// Gets the certificate start date.
        /// </summary>
        public DateTime StartDate
        {
            get
            {
                return m_csharpKit.GetStartDate();
            }
        }

        /// <summary>
        /// Gets the date after which the certificate is not valid.
        /// </summary>
        public DateTime EndDate
        {
            get
            {
                return m_csharpKit.GetEndDate();
            }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        internal DocumentModel m_csharpKit;
    }
}
