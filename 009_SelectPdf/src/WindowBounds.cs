/// <summary>
/// Holds an optional window position, size and state as nullable values. Each value starts null and
/// changes only through its setter. Each property reads and writes its backing field directly, with
/// no range checks, so zero or negative sizes are stored as given.
/// </summary>
internal sealed class WindowBounds
{
    private int? left;
    private int? top;
    private int? width;
    private int? height;
    private WindowStateKind? windowState;

    public int? Left
    {
        get
        {
            return this.left;
        }

        set
        {
            this.left = value;
        }
    }

    public int? Top
    {
        get
        {
            return this.top;
        }

        set
        {
            this.top = value;
        }
    }

    public int? Width
    {
        get
        {
            return this.width;
        }

        set
        {
            this.width = value;
        }
    }

    public int? Height
    {
        get
        {
            return this.height;
        }

        set
        {
            this.height = value;
        }
    }

    public WindowStateKind? WindowState
    {
        get
        {
            return this.windowState;
        }

        set
        {
            this.windowState = value;
        }
    }
}
