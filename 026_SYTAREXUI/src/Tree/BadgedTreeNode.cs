/*
 * A tree node that carries its own set of named badges alongside the usual TreeNode data, and
 * whose constructors only forward to the matching TreeNode constructors.
 */
using System.Windows.Forms;

namespace SYTAREX.UI.Tree;

public class BadgedTreeNode : TreeNode
{
    /// <summary>
    /// Each node starts with its own empty dictionary of badges.
    /// </summary>
    public Dictionary<string, BadgedTreeNodeBadge> Badges = new();

    #region Constructors

    protected BadgedTreeNode() { }

    public BadgedTreeNode(string text) : base(text) { }

    public BadgedTreeNode(string text, TreeNode[] children) : base(text, children) { }

    public BadgedTreeNode(string text, int imageIndex, int selectedImageIndex) :
        base(text, imageIndex, selectedImageIndex) { }

    public BadgedTreeNode(string text, int imageIndex, int selectedImageIndex,
        TreeNode[] children) : base(text,
        imageIndex, selectedImageIndex, children) { }

    #endregion
}
