/*
 * Public contract for reading and writing a 64-bit position and size and a Document3 payload, plus
 * set-only descriptor, scale, label, char and byte values.
 */
#nullable disable
public interface IValueAccessor
{
  long GetPosition();

  void SetPosition(long position);

  long GetSize();

  Document3 GetPayload();

  void SetPayload(Document3 payload);

  void SetDescriptor(PdfObject2 descriptor);

  void SetSize(long size);

  void SetScale(float scale);

  void SetLabel(string label);

  void SetChars(char[] chars);

  void SetBytes(byte[] bytes);
}
