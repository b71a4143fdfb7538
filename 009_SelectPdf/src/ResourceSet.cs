/// <summary>
/// Groups a border style with outline, border and shadow colours. Create returns a fresh set with
/// nothing assigned, and every setter accepts whatever value it is given.
/// </summary>
internal sealed class ResourceSet : ColorPalette2 {
    private BorderStyle4 container;
    private ColorValue outline;
    private ColorValue border;
    private ColorValue shadow;
    public static ResourceSet Create() {
        return new ResourceSet();
    }
    public BorderStyle4 Container {
        get {
            return container;
        }
        set {
            if (container != value) {
                container = value;
            }
        }
    }
    public ColorValue Outline {
        get {
            return outline;
        }
        set {
            outline = value;
        }
    }
    public ColorValue Border {
        get {
            return border;
        }
        set {
            border = value;
        }
    }
    public ColorValue Shadow {
        get {
            return shadow;
        }
        set {
            shadow = value;
        }
    }
}
