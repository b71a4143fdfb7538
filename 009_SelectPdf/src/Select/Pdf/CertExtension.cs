/*
 * Native certificate extension layout: an object identifier pointer, a critical flag and a value
 * blob.
 */
namespace Select.Pdf
{
    using System;

    internal struct CertExtension
    {
        public nint pszObjId;
        public bool fCritical;
        public CryptBlob Value;
    }
}
