/*
 * A byte count paired with a native pointer to that many bytes.
 */
namespace Select.Pdf
{
    using System;

    internal struct BlobData
    {
        public int cbData;
        public nint pbData;
    }
}
