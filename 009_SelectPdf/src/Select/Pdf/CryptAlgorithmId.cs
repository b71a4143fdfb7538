/*
 * Algorithm identifier: an object identifier string, marshalled as a native ANSI pointer, plus a
 * parameter blob.
 */
namespace Select.Pdf
{
    internal struct CryptAlgorithmId
    {
        public string pszObjId;
        public CryptBlob Parameters;
    }
}
