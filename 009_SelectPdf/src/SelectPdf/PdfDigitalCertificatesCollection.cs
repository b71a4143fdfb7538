/*
 * Presents the certificates held by a ColorBrush as an indexable, countable and enumerable
 * collection of PdfDigitalCertificate wrappers, with lookups by serial number, issuer or subject.
 * The store class builds it through CreateFromNative. Every access then goes through
 * m_csharpKit.GetArray(), so nothing is cached and each read or iteration step creates a new
 * wrapper. Failures from the underlying array are caught and rethrown as PdfDocumentException, so
 * callers only handle that one type.
 */
namespace SelectPdf
{
    using System;
    using System.Collections;
    using System.Diagnostics;

    /// <summary>
    /// Describes a collection of digital certificates.
    /// </summary>
    public class PdfDigitalCertificatesCollection : IEnumerable
    {
        internal static PdfDigitalCertificatesCollection CreateFromNative(ColorBrush certs)
        {
            // Both the ColorBrush and its array must be present. Every later member calls
            // GetArray() and uses the result without checking it again.
            if (certs == null || certs.GetArray() == null)
                throw new PdfDocumentException(String.Format(StringResolver.Decode(-75920692)));

            PdfDigitalCertificatesCollection pdfDigitalCertCollection = new PdfDigitalCertificatesCollection();
            try
            {
                pdfDigitalCertCollection.m_csharpKit = certs;
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(String.Format(StringResolver.Decode(-75920740), ex.Message));
            }
            return pdfDigitalCertCollection;
        }

        /// <summary>
        /// Returns an enumerator that can iterate through the collection.
        /// </summary>
        public IEnumerator GetEnumerator()
        {
            return new CertificateEnumerator(this);
        }

        /// <summary>
        /// Gets a certificate in the collection.
        /// </summary>
        /// <param name="index">The index of the certificate</param>
        public PdfDigitalCertificate this[int index]
        {
            get
            {
                PdfDigitalCertificate pdfDigitalCert = null;
                try
                {
                    // A bad index and a null entry both end here. The first throws from the array;
                    // the second throws PdfDocumentException from CreateFromNative. Either one is
                    // rewrapped with its message in the template. Each call makes a new wrapper,
                    // so two reads of one index give different objects over the same
                    // DocumentModel.
                    pdfDigitalCert = PdfDigitalCertificate.CreateFromNative(m_csharpKit.GetArray()[index]);
                }
                catch (Exception ex)
                {
                    throw new PdfDocumentException(String.Format(StringResolver.Decode(-75920828), ex.Message));
                }
                return pdfDigitalCert;
            }
        }

        /// <summary>
        /// Gets the number of certificates in the collection.
        /// </summary>
        public int Count
        {
            get
            {
                int count = 0;
                try
                {
                    // Count is read from the array on each call, so it reflects the array at that
                    // moment; an empty store gives 0.
                    count = m_csharpKit.GetArray().Count;
                }
                catch (Exception ex)
                {
                    throw new PdfDocumentException(String.Format(StringResolver.Decode(-75920883), ex.Message));
                }
                return count;
            }
        }

        /// <summary>
        /// Gets a certificate from the collection based on its serial number.
        /// </summary>
        /// <param name="serialNumber">The certificate serial number</param>
        public PdfDigitalCertificate GetCertBySerialNumber(byte[] serialNumber)
        {
            // A null serial number is refused before any lookup is made.
            if (serialNumber == null)
                throw new PdfDocumentException(String.Format(StringResolver.Decode(-75920440)));
            
            DocumentModel cert = null;
            try
            {
                cert = m_csharpKit.GetArray().GetCertBySerialNumber(serialNumber);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(String.Format(StringResolver.Decode(-75920828), ex.Message));
            }

            // No match gives the caller null rather than an exception, since CreateFromNative
            // would throw on a null DocumentModel.
            if (cert == null)
                return null;
            return PdfDigitalCertificate.CreateFromNative(cert);
        }

        /// <summary>
        /// Returns the first certificate from the collection based on its issuer.
        /// </summary>
        /// <param name="issuerName">The certificate issuer</param>
        public PdfDigitalCertificate GetCertByIssuer(string issuerName)
        {
            if (issuerName == null)
                throw new PdfDocumentException(String.Format(StringResolver.Decode(-75920397)));

            DocumentModel cert = null;
            try
            {
                // Matching is left entirely to GetCertByIssuer on the array. This method only
                // checks the argument, wraps lookup failures and wraps the result.
                cert = m_csharpKit.GetArray().GetCertByIssuer(issuerName);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(String.Format(StringResolver.Decode(-75920828), ex.Message));
            }

            if (cert == null)
                return null;
            return PdfDigitalCertificate.CreateFromNative(cert);
        }

        /// <summary>
        /// Gets a certificate from the collection based on its subject.
        /// </summary>
        /// <param name="subjectName">The certificate subject</param>
        public PdfDigitalCertificate GetCertBySubject(string subjectName)
        {
            if (subjectName == null)
                throw new PdfDocumentException(String.Format(StringResolver.Decode(-75920472)));

            DocumentModel cert = null;
            try
            {
                // Same pattern as the other lookups: a failure is wrapped, and a miss is returned
                // as null.
                cert = m_csharpKit.GetArray().GetCertBySubject(subjectName);
            }
            catch (Exception ex)
            {
                throw new PdfDocumentException(String.Format(StringResolver.Decode(-75920828), ex.Message));
            }

            if (cert == null)
                return null;
            return PdfDigitalCertificate.CreateFromNative(cert);
        }

        /// <summary>
        /// The only source of certificates for every member here, including the nested enumerator,
        /// which reads this private field directly.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ColorBrush m_csharpKit;

        /// <summary>
        /// Enumerates the certificates in a collection
        /// </summary>
        private sealed class CertificateEnumerator : IEnumerator
        {
            /// <summary>
            /// Initializes a new instance of the CertificateEnumerator class
            /// </summary>
            /// <param name="digitalCertsCollection">The certificates collection</param>
            public CertificateEnumerator(PdfDigitalCertificatesCollection digitalCertsCollection)
            {
                // The underlying enumerator is taken once, here. Each call to GetEnumerator on the
                // collection therefore starts a fresh, independent pass. The bare catch discards
                // the original exception and its message.
                m_digitalCertificatesCollection = digitalCertsCollection;
                try
                {
                    m_compEnumerator = digitalCertsCollection.m_csharpKit.GetArray().GetEnumerator();
                }
                catch
                {
                    throw new PdfDocumentException(StringResolver.Decode(-75919933));
                }
            }

            /// <summary>
            /// Gets the current digital certificate in the collection.
            /// </summary>
            public object Current
            {
                get
                {
                    object current = null;
                    try
                    {
                        // Each element is cast to DocumentModel. A cast failure and a null element
                        // both become the same PdfDocumentException. Each read of Current creates
                        // a new wrapper.
                        current = PdfDigitalCertificate.CreateFromNative((DocumentModel)m_compEnumerator.Current);
                    }
                    catch
                    {
                        throw new PdfDocumentException(StringResolver.Decode(-75920010));
                    }
                    return current;
                }
            }

            /// <summary>
            /// Advances the enumerator to the next element of the collection.
            /// </summary>
            public bool MoveNext()
            {
                bool moveNext = false;
                try
                {
                    // The position is kept only by the underlying enumerator. This method just
                    // forwards the call and converts any failure.
                    moveNext = m_compEnumerator.MoveNext();
                }
                catch
                {
                    throw new PdfDocumentException(StringResolver.Decode(-75919989));
                }
                return moveNext;
            }
            
            /// <summary>
            /// Sets the enumerator to its initial position, which is before the first element in the collection.
            /// </summary>
            public void Reset()
            {
                try
                {
                    // Forwarded as is. If the underlying enumerator cannot reset, the failure
                    // comes back as PdfDocumentException.
                    m_compEnumerator.Reset();
                }
                catch
                {
                    throw new PdfDocumentException(StringResolver.Decode(-75920056));
                }
            }

            [DebuggerBrowsable(DebuggerBrowsableState.Never)]
            private PdfDigitalCertificatesCollection m_digitalCertificatesCollection;
            [DebuggerBrowsable(DebuggerBrowsableState.Never)]
            private IEnumerator m_compEnumerator;
        }
    }
}
