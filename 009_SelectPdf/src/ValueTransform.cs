/*
 * Delegate type mapping a 64-bit long value to a PdfStream2 instance.
 */
#nullable disable
internal delegate PdfStream2 ValueTransform(long value);
