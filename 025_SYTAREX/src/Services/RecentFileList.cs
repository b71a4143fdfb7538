using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace SYTAREX.Services {
  public delegate void OpenRecentFileHandler(string FileSpec);

  /// <summary>
  /// Routines to maintain an MRU list using the Registry.
  /// </summary>
  public class RecentFileList {
    const string KEY_VALUE = "RecentFile";
    const string SUB_KEY = "RecentFiles";

    /// <summary>
    /// Limit on how many slots are read from and written to the registry; it is not enforced on the
    /// menu directly.
    /// </summary>
    public int NumRecentFiles = 5;

    /// <summary>
    /// New MRU list without Menu handling
    /// </summary>
    public RecentFileList() {
    }

    /// <summary>
    /// Hook up an MRU list to a specific menu item recent files node
    /// </summary>
    /// <param name="RecentFilesMenuItem"></param>
    /// <param name="NumRecentFiles"></param>
    public RecentFileList(ToolStripMenuItem RecentFilesMenuItem, int NumRecentFiles) {
      mobjRecentFilesMenuItem = RecentFilesMenuItem;
      this.NumRecentFiles = NumRecentFiles;
    }

    /// <summary>
    /// Attach the MRU list to a specific recent files menu item.
    /// </summary>
    /// <param name="RecentFilesMenuItem"></param>
    /// <param name="OpenRecentFile"></param>
    public RecentFileList(ToolStripMenuItem RecentFilesMenuItem, OpenRecentFileHandler OpenRecentFile = null) {
      mobjRecentFilesMenuItem = RecentFilesMenuItem;
      if (OpenRecentFile != null)
        this.OpenRecentFile += OpenRecentFile;


      InitRecentFilesMenu();
    }

    private ToolStripMenuItem mobjRecentFilesMenuItem;

    [DllImport("shell32.dll", EntryPoint = "SHAddToRecentDocs")]

    public static extern void SHAddToRecentDocs(
      uint uFlags,
      [MarshalAs(UnmanagedType.LPWStr)] string pv);

    public void InitRecentFilesMenu() {
      // The menu is rebuilt from the registry each time, so it always reflects the last saved
      // list.
      if (mobjRecentFilesMenuItem == null)
        return;

      mobjRecentFilesMenuItem.DropDownItems.Clear();

      List<string> Files = LoadRecentFileList();

      ToolStripMenuItem MnuRecentItem;

      foreach (string File in Files) {
        MnuRecentItem = new ToolStripMenuItem(FileSpec.ExtractName(File), null, RecentFilesMenuItem_Click);

        // *** Set the Tag and ToolTipText
        MnuRecentItem.Tag = File;
        // The Tag holds the full path that the click handler passes on, while the text shows only
        // the bare name.
        MnuRecentItem.ToolTipText = File;
        mobjRecentFilesMenuItem.DropDownItems.Add(MnuRecentItem);
      }

      // An empty list disables the parent menu item instead of showing an empty drop-down.
      mobjRecentFilesMenuItem.Enabled = (mobjRecentFilesMenuItem.DropDownItems.Count > 0);
    }

    public void AddRecentFile(string FileName) {
      List<string> lRecentFiles = LoadRecentFileList();

      List<string> NewRecentFiles = new List<string>();

      // *** Set the latest file
      NewRecentFiles.Add(FileName);
      // The counter admits up to NumRecentFiles + 2 older entries, so one save can briefly hold
      // more than NumRecentFiles items.
      int x = 0;

      // *** Add the other ones until we reach the top or we don't have any more
      foreach (string Item in lRecentFiles) {
        if (x++ > NumRecentFiles)
          break;

        // Duplicates are matched ignoring case, which keeps the new file at the top and drops its
        // older copy.
        if (!StringInList(NewRecentFiles, Item))
          NewRecentFiles.Add(Item);
      }

      // *** If we don't have enough filenames add empty strings
      while (NewRecentFiles.Count < NumRecentFiles)
        NewRecentFiles.Add(string.Empty);

      SaveRecentFileList(NewRecentFiles);
    }

    public void RemoveRecentFile(string FileName) {
      List<string> KnownList = LoadRecentFileList();

      List<string> NewList = new List<string>();

      int x = 0;
      foreach (string file in KnownList) {
        if (x++ > NumRecentFiles) break;

        // Removal also ignores case, matching how duplicates are found in AddRecentFile.
        if (String.Compare(file, FileName, StringComparison.OrdinalIgnoreCase) != 0)
          NewList.Add(file);
      }

      // *** If we don't have enough filenames add empty strings
      while (NewList.Count < NumRecentFiles)
        NewList.Add(string.Empty);

      SaveRecentFileList(NewList);
    }

    private List<string> LoadRecentFileList() {
      List<string> RecentFiles = new List<string>();

      int lnCount = 1;
      string lcFilename = string.Empty;

      // Slots are numbered from 1 ("RecentFile1", "RecentFile2", ...) and reading stops at the
      // first empty or missing value.
      while ((lcFilename = sytarexRegistry.LoadSetting(string.Format("{0}{1}", KEY_VALUE, lnCount),
        string.Empty, SUB_KEY)).Length > 0) {
        RecentFiles.Add(lcFilename);
        lnCount++;

        if (lnCount > NumRecentFiles)
          break;
      }

      return RecentFiles;
    }

    private void SaveRecentFileList(List<string> RecentFileList) {
      int lnCount = 1;

      foreach (string lcFilename in RecentFileList) {
        sytarexRegistry.SaveSetting(string.Format("{0}{1}", KEY_VALUE, lnCount), lcFilename, SUB_KEY);
        lnCount++;
      }

      // Saving always refreshes the menu when one is attached.
      InitRecentFilesMenu();
    }

    public event OpenRecentFileHandler OpenRecentFile;

    private void RecentFilesMenuItem_Click(object sender, EventArgs e) {
      if (OpenRecentFile != null)
        OpenRecentFile(((ToolStripMenuItem)sender).Tag.ToString());
    }

    private bool StringInList(List<string> theList, string theString) {
      foreach (string ls in theList) {
        if (String.Compare(theString, ls, StringComparison.OrdinalIgnoreCase) == 0)
          return true;
      }

      return false;
    }
  }

}
