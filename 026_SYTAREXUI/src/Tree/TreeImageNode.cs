/*
 * A tree node that holds its own Image, separate from the image-list index or key. It also carries
 * an edit state that SetNodeEdited moves from Clear to Update, leaving any other state unchanged.
 * The protected constructors let subclasses build nodes from text or image indexes without setting
 * an image.
 */
namespace SYTAREX.UI.Tree;

public class TreeImageNode : TreeNode, ITreeImageNode
{
    private Image? _image;

    #region Properties

    /// <summary>
    /// Indicates the edit state of the node.
    /// </summary>
    public EditStates EditState { get; set; }

    #endregion

    #region Methods

    public void SetNodeEdited()
    {
        if (EditState == EditStates.Clear) EditState = EditStates.Update;
    }

    #endregion

    #region Constructors

    protected TreeImageNode(string text) : base(text) { }

    protected TreeImageNode(string text, Int32 imageIndex,
        Int32 selectedImageIndex) : base(text, imageIndex, selectedImageIndex) { }

    public TreeImageNode() { }

    public TreeImageNode(string text, Image image) : base(text) =>
        Image = image;

    public TreeImageNode(string Key, string text, Image image) : base(text)
    {
        // The key is stored as the node's Name, which TreeNodeCollection key lookups use.
        Name = Key;
        Image = image;
    }

    #endregion

    #region Public Properties

    public virtual Image? Image
    {
        get => _image;
        set => _image = value;
    }

    #endregion
}
