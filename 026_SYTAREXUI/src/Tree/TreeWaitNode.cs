/*
 * A placeholder child node labelled "Wait..." that uses the WAIT image key; AddWaitNode appends
 * one to the given parent.
 */
namespace SYTAREX.UI.Tree;

public class TreeWaitNode : TreeNode
{
    #region Constructors

    public TreeWaitNode()
    {
        Text = @"Wait...";
        ImageKey = @"WAIT";
        SelectedImageKey = @"WAIT";
    }

    #endregion

    public static void AddWaitNode(TreeNode parent) => parent.Nodes.Add(new TreeWaitNode());
}
