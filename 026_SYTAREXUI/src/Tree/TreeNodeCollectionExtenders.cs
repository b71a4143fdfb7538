/*
 * Adds an extension method on TreeNodeCollection that creates a BadgedTreeNode with the given key
 * as Name and the given text. It registers each passed badge under that badge's Name, appends the
 * node to the collection and returns the node.
 */
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace SYTAREX.UI.Tree
{
    public static class TreeNodeCollectionExtenders
    {
        #region Public Methods

        public static BadgedTreeNode AddBadgedNode(this TreeNodeCollection col, string key, string text, params BadgedTreeNodeBadge[] Badges)
        {
            var newnode = new BadgedTreeNode(text);
            newnode.Name = key;

            if (Badges.Length > 0)
            {
                foreach (var badge in Badges)
                {
                    newnode.Badges.Add(badge.Name, badge);
                }
            }

            col.Add(newnode);

            return newnode;
        }

        #endregion Public Methods
    }
}
