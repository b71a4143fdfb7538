/*
 * A combo box whose drop-down is a directory tree. The tree is attached on first opening and
 * seeded with the box's text, and a path chosen in the tree is copied back into the text before
 * the drop-down closes.
 */
using SYTAREX.UI.Lists;

namespace SYTAREX.UI.Tree;

public class DirectoryComboBox : CustomComboBox
{
    #region Fields

    private DirectoryTreeView _dropDown = new();
    private bool _dropDownInitialized;

    #endregion

    #region Constructors

    public DirectoryComboBox() => _dropDown.BorderStyle = BorderStyle.None;

    #endregion

    private void PathChanged(object? sender, EventArgs e)
    {
        if (_dropDownInitialized)
            Text = _dropDown.Path;

        HideDropDown();
    }

    protected override void OnAfterShowDropDown() => base.OnAfterShowDropDown();

    protected override void OnBeforeShowDropDown()
    {
        var oldPath = Text;

        base.OnBeforeShowDropDown();

        if (!_dropDownInitialized)
        {
            _dropDown.Path = oldPath;
            _dropDown.PathChanged += PathChanged;
            _dropDown.Size = new Size(Width, 500);
            DropDownControl = _dropDown;
            _dropDownInitialized = true;
        }

        // Runs on every opening, so the tree follows any text typed since it was last shown.
        _dropDown.Path = oldPath;
    }
}
