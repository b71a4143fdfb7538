using System;
using System.IO;

namespace SYTAREX.Services {
  /// <summary>
  /// The FileSpec structure provides a simple way to quickly parse out file spec portions:
  /// </summary>
  /// <example>
  /// This will break up the filespec name and allow direct access through properties
  /// </example>
  /// 
  /// <code>
  /// FileSpec fs = new FileSpec(@"c:\temp\test\bob.txt");
  /// 
  /// MessageBox.Show( Path = " + fs.Path + ", Name = " + fs.Name + ", Extn = " + fs.Extn );
  /// </code>
  /// <remarks>
  /// The structure also provides a variety of static functions that provide the same 
  /// functionality.
  /// 
  /// Currently a static GetUniqueFileName function creates unique filenames in a given
  /// directory.
  /// </remarks>
  public struct FileSpec {

    private string _Path;

    /// <summary>
    /// Default constructor for the FileSpec class. Instead of using
    /// a constructor you can also use the SetFileSpec method.
    /// </summary>
    public FileSpec(string FileSpec) {
      // All three parts start empty so that a spec with no slash or no dot still leaves the struct
      // readable.
      _Path = String.Empty;
      _Name = string.Empty;
      _Extn = string.Empty;

      ParseFileSpec(FileSpec);
    }

    private void ParseFileSpec(string FileSpec) {
      _Path = String.Empty;
      _Name = string.Empty;
      _Extn = string.Empty;

      // Forward slashes are normalized first so "c:/a/b.txt" splits like "c:\a\b.txt".
      FileSpec = FileSpec.Replace('/', '\\');

      // Only the last separator counts, so "c:\temp\test\bob.txt" gives path "c:\temp\test\" and
      // full name "bob.txt".
      int lastSlash = FileSpec.LastIndexOf('\\');
      if (lastSlash > -1) {
        FullName = FileSpec.Substring(lastSlash + 1);
        Path = FileSpec.Substring(0, lastSlash + 1);
      } else {
        // With no separator the path stays empty instead of becoming "\", because the Path setter
        // is never reached.
        FullName = FileSpec;
      }
    }

    private string _Extn;
    /// <summary>
    /// File Extension excluding the dot of the filename.
    /// </summary>
    public string Extn {
      get { return _Extn; }
      // Every dot is removed, not just a leading one, so ".tar.gz" stored here becomes "targz".
      set { _Extn = value.Replace(".", String.Empty); }
    }

    /// <summary>
    /// Returns the full name (name + extension) portion of the filename.
    /// </summary>
    public string FullName {
      get {
        string NewValue = _Name;

        // *** Don't append a dot if there is no extension
        if (_Extn.Length > 0)
          NewValue += "." + _Extn;

        return NewValue;
      }
      set {
        // *** Figure out whether the name is part of a full path name
        string TNewValue = value;

        // The split is at the last dot, so "a.b.txt" gives name "a.b" and extension "txt"; a name
        // with no dot keeps the previous extension.
        int LastPoint = TNewValue.LastIndexOf('.');

        if (LastPoint > -1) {
          this.Name = TNewValue.Substring(0, LastPoint);
          this.Extn = TNewValue.Substring(LastPoint + 1);
        } else {
          this.Name = TNewValue;
        }
      }
    }

    private string _Name;
    /// <summary>
    /// Filename without extension for use with the FileSpec object.
    /// </summary>
    public string Name {
      get { return _Name; }
      set { _Name = value; }
    }

    /// <summary>
    /// Directory path of filename with trailing slash.
    /// </summary>
    public string Path {
      get { return _Path; }
      set {
        _Path = value;

        // *** Add trailing slash if the user didn't
        if (!_Path.EndsWith("\\"))
          _Path += "\\";
      }
    }

    #region Static Functions

    /// <summary>
    /// Static function that provides the same functionality that Visual Basic 
    /// left him the language with.
    /// 
    /// A simple way to get the Extension out of a file spec.
    /// Returns an extension without a leading dot.
    /// If no extension is found an empty string is returned.
    /// </summary>
    /// <param name="FileSpec">
    /// Fully qualified filename to parse the extension from.
    /// </param>
    /// <returns>
    /// Parsed out extension. The extension does not have a dot ('.') prefix, and 
    /// returns an empty string if no extension is present.
    /// </returns>
    public static string ExtractExtn(string FileSpec) {
      FileSpec file = new FileSpec(FileSpec);
      return file.Extn;
    }

    /// <summary>
    /// Static constructor version that extracts the full name from a fully qualified
    /// filename.
    /// </summary>
    /// <param name="FileSpec">
    /// Full filename to extract the filename from.
    /// </param>
    /// <returns>
    /// Full filename portion of the fileSpec (name and extension).
    /// </returns>
    static public string ExtractFullName(string FileSpec) {
      FileSpec file = new FileSpec(FileSpec);
      // The dot is only added when there is an extension, so a file with no extension comes back
      // as "name".
      return file.FullName;
    }


    /// <summary>
    /// Static constructor that extracts only the name portion (without extension) 
    /// from a fully qualified filename.
    /// </summary>
    /// <param name="FileSpec">
    /// Full filename to extract the filename from.
    /// </param>
    /// <returns>
    /// Name portion of the filename (no extension, no path).
    /// </returns>
    static public string ExtractName(string FileSpec) {
      FileSpec file = new FileSpec(FileSpec);
      return file.Name;
    }

    /// <summary>
    /// Static constructor that extracts the path only from a fully qualified filename.
    /// </summary>
    /// <param name="FileSpec">
    /// Full filename to extract the path from.
    /// </param>
    /// <returns>
    /// Path portion of the filename with trailing slash.
    /// </returns>
    static public string ExtractPath(string FileSpec) {
      FileSpec file = new FileSpec(FileSpec);
      return file.Path;
    }

    /// <summary>
    /// Expands a filename without a path to the current user's desktop directory
    /// </summary>
    static public string DesktopFileSpec(string fileName) {
      return Environment.GetFolderPath(Environment.SpecialFolder.Desktop) + @"\" + fileName;
    }

    /// <summary>
    /// Returns a formatted file size like 103.5 MB  or 1.2 GB
    /// </summary>
    /// <param name="FileSize">size in bytes of the file</param>
    static public string FormatFileSize(long FileSize) {
      // Each step divides by a power of 1024, so 1572864 bytes is 1.5 and prints "1.50 MB";
      // exactly 1024 bytes fails the strict test and prints "1024 Bytes".
      if (FileSize > 1099511627776.00) { // 1024 GB
        return (FileSize / 1099511627776.00).ToString("0.00 TB");
      } else if (FileSize > 1073741824.00) { // 1024 MB
        return (FileSize / 1073741824.00).ToString("0.00 GB");
      } else if (FileSize > 1048576.00) { // 1024 KB
        return (FileSize / 1048576.00).ToString("0.00 MB");
      } else if (FileSize > 1024.00) { // 1024 bytes
        return (FileSize / 1024.00).ToString("0.00 KB");
      } else {
        return string.Format("{0} Bytes", FileSize);
      }
    }

    static public string ScrubFileName(string FileName) {
      return new FileSpec(FileName).ToString();
    }

    /// <summary>
    /// Sets the filespec properties to a new filespec.
    /// This method allows you to reuse an existing FileSpec object and
    /// reassigning new values. You can also simply pass a new FileSpec object
    /// to the function.
    /// </summary>
    /// <param name="fileSpec">
    /// Fully qualified filename.
    /// </param>
    public void SetFileSpec(string fileSpec) {
      ParseFileSpec(fileSpec);
    }

    /// <summary>
    /// Returns the object's full filename (Path + Filename + Dot + Extension)
    /// </summary>
    /// <returns>
    /// Filename
    /// </returns>
    public override string ToString() {
      // Path is empty when none was given, so "bob.txt" round-trips to "bob.txt". Each part is
      // trimmed on its own and a dot is placed before the extension only when the extension is
      // not empty.
      string Extn = this.Extn.Trim();
      return Path.Trim() + Name.Trim() + (Extn.Length > 0 ? "." + Extn : String.Empty);
    }

    /// <summary>
    /// This method returns a unique auto-numbered filename for a filespec value.
    /// Given an existing filename it will add a sequential number to the filename
    /// to make it unique.
    ///
    /// Example: Passing in c:\temp\documen.doc would return 
    ///          c:\temp\document 232.doc if there were already
    ///          231 copies of the file in the c:\temp dir.
    /// </summary>
    /// <param name="FileSpec">
    /// Fully qualified filename to evaluate
    /// </param>
    /// <returns>
    /// Unique version of the filename presented. If the filename is already
    /// unique no changes are made and the value is returned as is.
    /// </returns>
    static public string UniqueFileName(string FileSpec) {
      if (!File.Exists(FileSpec)) {
        return FileSpec;
      }

      // Numbering starts at 2, so the first alternative for "c:\temp\doc.txt" is "c:\temp\doc
      // 2.txt".
      int Counter = 2;

      FileSpec Fs = new FileSpec(FileSpec);
      // A name without an extension gets no dot, so "c:\temp\doc" gives "c:\temp\doc 2".
      string Extn = Fs.Extn.Length > 0 ? "." + Fs.Extn : String.Empty;
      string NewName = string.Format("{0}{1} {2}{3}", Fs.Path, Fs.Name, Counter, Extn);

      // The file system is checked once per counter value; another process can still take the
      // returned name before it is used.
      while (File.Exists(NewName)) {
        Counter++;
        NewName = string.Format("{0}{1} {2}{3}", Fs.Path, Fs.Name, Counter, Extn);
      }

      return NewName;
    }
    #endregion

  }
}
