/*
 * Holds one badge's name, an optional glyph image and a flag saying whether it can be selected,
 * exposed as plain get/set properties.
 */
namespace SYTAREX.UI.Tree;

public class BadgedTreeNodeBadge
{
    private Bitmap? _glyph;
    private string _Name;
    /// <summary>
    /// Badges start as selectable until CanSelect is set to false.
    /// </summary>
    private bool _canSelect = true;

    #region Constructors

    public BadgedTreeNodeBadge(string Name, Bitmap Glyph)
    {
        _glyph = Glyph;
        _Name = Name;
    }

    #endregion

    #region Public Properties

    public bool CanSelect
    {
        get => _canSelect;
        set => _canSelect = value;
    }

    public Bitmap? Glyph
    {
        get => _glyph;
        set => _glyph = value;
    }

    public string Name
    {
        get => _Name;
        set => _Name = value;
    }

    #endregion
}
