/*
 * Wraps the standard DrawTreeNodeEventArgs in a class with one read-write property that returns
 * the wrapped arguments. The constructor stores the passed instance through that property, and
 * there is no other logic.
 */
using System.Windows.Forms;

namespace SYTAREX.UI.Tree
{
    public class DrawTreeNodeBadgeEventArgs
    {
        #region Private Fields

        private DrawTreeNodeEventArgs _drawTreeNodeEventArgs;

        #endregion Private Fields

        #region Public Constructors

        public DrawTreeNodeBadgeEventArgs(DrawTreeNodeEventArgs DrawTreeNodeEventArgs)
        {
            this.DrawTreeNodeEventArgs = DrawTreeNodeEventArgs;
        }

        #endregion Public Constructors

        #region Public Properties

        public DrawTreeNodeEventArgs DrawTreeNodeEventArgs { get => _drawTreeNodeEventArgs; set => _drawTreeNodeEventArgs = value; }

        #endregion Public Properties
    }
}
