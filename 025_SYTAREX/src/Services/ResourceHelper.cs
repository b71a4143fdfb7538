using System;
using System.IO;
using System.Resources;
using System.Windows.Forms;

namespace SYTAREX.Services {

  public static class ResourceHelper {

    /// <summary>
    /// Writes a binary resource (currently only OLE) to disk.
    /// </summary>
    /// <param name="resource">Resource item</param>
    /// <param name="fileSpec">Path and filename for OLE image</param>
    public static void SaveBinaryResource(object resource, string fileSpec) {
      FileStream loFile = null;
      try {
        // A resource that is not a byte array fails the cast and shows the message box instead of
        // throwing.
        byte[] loArray = (byte[])resource;

        loFile = new FileStream(fileSpec, FileMode.Create);
        loFile.Write(loArray, 0, loArray.Length);
      }
      catch (Exception ex) {
        MessageBox.Show("File not created: " + ex.Message);
      }
      finally {
        // The stream is closed on every path, so the file is not held open after a failed write.
        if (loFile != null)
          loFile.Close();
      }
    }

  }
}
