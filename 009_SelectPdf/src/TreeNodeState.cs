/// <summary>
/// Holds a node's visibility state as two nullable flags and a root frame; null means unset, and
/// Visible and Hidden are stored independently, so nothing stops both being true.
/// </summary>
internal sealed class TreeNodeState : SettingsBase
{
    private bool? visible;
    private bool? hidden;
    private IScriptFrame root;

    public bool? Visible
    {
        get
        {
            return this.visible;
        }
        set
        {
            this.visible = value;
        }
    }

    public bool? Hidden
    {
        get
        {
            return this.hidden;
        }
        set
        {
            this.hidden = value;
        }
    }

    public IScriptFrame Root
    {
        get
        {
            return this.root;
        }
        set
        {
            this.root = value;
        }
    }
}
