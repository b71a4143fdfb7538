namespace SYTAREX.UI.Tree;

/// <summary>
/// A folder tree of the machine's drives, loaded one level at a time; picking a folder sets Path
/// and raises PathChanged.
/// </summary>
public class DirectoryTreeView : TreeView
{
    private bool _settingPath;

    public event EventHandler? PathChanged;

    public DirectoryTreeView()
    {
        foreach (var drive in Directory.GetLogicalDrives())
            Nodes.Add(NewNode(drive, drive));
    }

    /// <summary>
    /// The selected folder; setting it opens the tree down to that folder.
    /// </summary>
    public string Path
    {
        get => SelectedNode?.Name ?? string.Empty;
        set
        {
            _settingPath = true;
            try
            {
                var nodes = Nodes;
                TreeNode? found = null;
                foreach (TreeNode node in nodes)
                    if (!string.IsNullOrEmpty(value) && value.StartsWith(node.Name, StringComparison.OrdinalIgnoreCase))
                        found = node;
                while (found != null)
                {
                    SelectedNode = found;
                    if (string.Equals(found.Name.TrimEnd(System.IO.Path.DirectorySeparatorChar), value.TrimEnd(System.IO.Path.DirectorySeparatorChar), StringComparison.OrdinalIgnoreCase))
                        break;
                    found.Expand();
                    TreeNode? next = null;
                    foreach (TreeNode child in found.Nodes)
                        if (value.StartsWith(child.Name + System.IO.Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) || string.Equals(child.Name, value, StringComparison.OrdinalIgnoreCase))
                            next = child;
                    found = next;
                }
            }
            finally
            {
                _settingPath = false;
            }
        }
    }

    static TreeNode NewNode(string path, string text)
    {
        var node = new TreeNode(text) { Name = path };
        node.Nodes.Add(new TreeNode());
        return node;
    }

    protected override void OnBeforeExpand(TreeViewCancelEventArgs e)
    {
        base.OnBeforeExpand(e);
        var node = e.Node!;
        if (node.Nodes.Count != 1 || node.Nodes[0].Name.Length != 0)
            return;
        node.Nodes.Clear();
        try
        {
            foreach (var dir in Directory.GetDirectories(node.Name).OrderBy(d => d, StringComparer.OrdinalIgnoreCase))
                node.Nodes.Add(NewNode(dir, System.IO.Path.GetFileName(dir)));
        }
        catch (UnauthorizedAccessException) { }
        catch (IOException) { }
    }

    protected override void OnAfterSelect(TreeViewEventArgs e)
    {
        base.OnAfterSelect(e);
        if (!_settingPath && e.Action != TreeViewAction.Unknown)
            PathChanged?.Invoke(this, EventArgs.Empty);
    }
}
