using SYTAREX.Services;

namespace SYTAREX.UI.Tree;

public class UUIDTreeNode : TreeImageNode
{
    public string UUID { get; set; } = string.Empty;


    public UUIDTreeNode()
    {
    }

    public UUIDTreeNode(string UUID, string text)
        : base(text) =>
        this.UUID = UUID;

    public UUIDTreeNode(string UUID, string text, Image Image)
        : base(text, Image) =>
        this.UUID = UUID;

    public UUIDTreeNode(string UUID, string text, Int32 imageIndex,
        Int32 selectedImageIndex)
        : base(text, imageIndex, selectedImageIndex) =>
        this.UUID = UUID;

    public UUIDTreeNode(string UUID, string text, string imageKey, string selectedImageKey = "")
        : base(text)
    {
        this.UUID = UUID;
        ImageKey = imageKey;
        SelectedImageKey = selectedImageKey;
    }

    /// <summary>
    /// Depth-first walk adding every descendant's UUID, parents before their children; the cast
    /// throws if any descendant is not a UUIDTreeNode.
    /// </summary>
    private void CollectChildUUIDs(UUIDTreeNode parentNode, UUIDList list)
    {
        parentNode.Nodes.Cast<UUIDTreeNode>().ForEach(CollectNode);

        void CollectNode(UUIDTreeNode node)
        {
            list.Add(node.UUID);
            CollectChildUUIDs(node, list);
        }
    }

    /// <summary>
    /// Replaces the current UUID with a fresh one and returns it, so callers can assign and read in
    /// one step.
    /// </summary>
    public string GenerateUUID() => UUID = Utility.NewUUID();

    /// <summary>
    /// Gets the uuids of each child below and including this node.
    /// </summary>
    public UUIDList GetChildUUIDList()
    {
        // This node's own UUID goes first, so the list is never empty and starts with this node.
        UUIDList uuidlist = new();
        uuidlist.Add(UUID);
        CollectChildUUIDs(this, uuidlist);

        return uuidlist;
    }

    /// <summary>
    /// Searches the tree structure to find the UUID given.  Excludes this node.
    /// </summary>
    public UUIDTreeNode FindNodeByUUID(string UUID, UUIDTreeNode parent = null)
    {
        // Identify this node as the parent if none is given.
        if (parent == null) parent = this;

        // Look at each node below the given node until we find the UUID we need here
        foreach (UUIDTreeNode n in parent.Nodes)
        {
            // If this node is the node we're looking for, then just return it, we're done.
            if (n.UUID == UUID) return n;

            // Since we have not found our match, we need to check this node to see
            // if it has children for us to look at.
            UUIDTreeNode node = FindNodeByUUID(UUID, n);

            // If, because of the result returned from the search, we've found
            // what we needed, then return it here.
            if (node != null) return node;
        }

        // We didn't find anything, so return a null.
        return null;
    }

    /// <summary>
    /// Retrieves a list of the nodes that are parent/grandparent/etc of the node given, ending with that node.
    /// </summary>
    public List<UUIDTreeNode> GetNodeAncestors(string UUID)
    {
        // Returns an empty list when the UUID is not found below this node, including when it
        // matches this node itself.
        var nodes = new List<UUIDTreeNode>();

        // Find the node
        var node = FindNodeByUUID(UUID);

        // Verify the node was found first.
        if (node != null)
        {
            // Add the node itself to the list
            nodes.Add(node);

            // Obtain the parent as well as the parent's parent
            while (node.Parent != null)
            {
                // The cast assumes every ancestor up to the root is a UUIDTreeNode; an ordinary
                // TreeNode parent throws.
                node = (UUIDTreeNode)node.Parent;
                nodes.Add(node);
            }
        }

        // Collected from the node upward, so reversing yields root first and the found node last.
        nodes.Reverse();

        return nodes;
    }
}
