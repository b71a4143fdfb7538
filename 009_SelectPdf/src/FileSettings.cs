/*
 * Builds a launch action that points at a file path. The path is stored in a content entry, and
 * Initialize writes the action-type and file entries before the base class runs.
 */
using System;
using System.Diagnostics;
using System.IO;
internal sealed class FileSettings : ActionBase, INamedItem, ActionReference
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ContentEntry entry;
    /// <summary>
    /// Only null is rejected; an empty path is stored unchanged.
    /// </summary>
    public FileSettings(string path)
    {
        if (path == null)
        {
            throw new System.Exception(StringResolver.Decode(-75894641));
        }
        entry = new ContentEntry(ResolvePath(path));
    }

    public string GetName()
    {
        string name = entry.Path;
        return name;
    }

    public void SetName(string name)
    {
        entry.Path = ResolvePath(name);
    }

    /// <summary>
    /// Only a path that names an existing file is expanded to its full path. Any other text,
    /// including empty text, is kept as given.
    /// </summary>
    private static string ResolvePath(string path)
    {
        if (!string.IsNullOrEmpty(path))
        {
            if (File.Exists(path))
            {
                string fullPath = Path.GetFullPath(path);
                return fullPath;
            }
        }
        return path;
    }

    public override ActionKind LaunchMode()
    {
        return ActionKind.Launch;
    }

    public override void Initialize(CompressingWriter writer)
    {
        if (writer == null)
        {
            throw new System.Exception(StringResolver.Decode(-75917539));
        }
        // The keyed entries must exist before the base Initialize runs with the writer.
        PrepareEntries();
        base.Initialize(writer);
    }

    private void PrepareEntries()
    {
        WriteActionType();
        WriteFile();
    }

    private void WriteFile()
    {
        ObjectUri key = ToKey(StringResolver.Decode(-75684969));
        SetKeyed(key, entry);
    }

    private void WriteActionType()
    {
        ObjectUri key = ToKey(StringResolver.Decode(-75685778));
        // The action-type value is the name of the ActionKind returned by LaunchMode, which is
        // always Launch.
        ObjectUri actionType = new ObjectUri(DrawingHelpers.EnumToName(LaunchMode()));
        SetKeyed(key, actionType);
    }
}
