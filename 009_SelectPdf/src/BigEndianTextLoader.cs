/*
 * Loads text resources by converting UTF-16 little-endian bytes to big-endian order. It uses bytes
 * already held when no location is set, and otherwise reads the file at that location; when there
 * are neither, nothing is loaded.
 */
using System;
using System.IO;
using System.Text;

internal sealed class BigEndianTextLoader : ResourceSource
{
    protected override void InitializeMetadata()
    {
        if (this.Location() == null && this.GetBytes() != null)
        {
            byte[] byteArray = this.GetBytes();
            this.LoadBytes(Encoding.Convert(Encoding.Unicode, Encoding.BigEndianUnicode, byteArray));
            if (this.GetStream() != null)
            {
                // The source stream is closed once its bytes have been converted and loaded.
                this.GetStream().Close();
            }
        }
        else if (File.Exists(this.Location()))
        {
            using (FileStream fs = File.Open(this.Location(), FileMode.Open, FileAccess.Read))
            {
                byte[] byteArray = DrawingHelpers.ReadStreamBytes(fs);
                this.LoadBytes(Encoding.Convert(Encoding.Unicode, Encoding.BigEndianUnicode, byteArray));
            }
        }
    }
}
