/// <summary>
/// Reads one glyph record from an OpenTypeFontReader and builds the matching node. Create reads a
/// signed 16-bit value that picks the type: a PathNode for zero, a PolylinePathNode for a positive
/// value, an ItemListReader for a negative one. It stores that value as the path type and runs the
/// node's ApplyShape on the same reader. It then copies the node's contours or items into layers.
/// Width returns the private width field, which starts at 4 and is not reassigned in this class.
/// </summary>
internal class PathNode : SymbolLayout {
    private readonly ushort pathId;
    private System.Collections.Generic.List<VertexPoint[]> layers;
    private short pathType;

    public System.Drawing.Drawing2D.GraphicsPath Path = new System.Drawing.Drawing2D.GraphicsPath();
    public System.Collections.Generic.Dictionary<ushort, System.Drawing.Drawing2D.GraphicsPath> Paths = new System.Collections.Generic.Dictionary<ushort, System.Drawing.Drawing2D.GraphicsPath>();

    private int width = 4;

    public PathNode(OpenTypeFontReader a, ushort c) : base(a) {
        pathId = c;
    }

    public PathNode(OpenTypeFontReader a)
        : base(a) {
    }

    /// <summary>
    /// Creates an empty list on first use, so this never returns null; after SetLayers(null) the
    /// next call replaces it with a new empty list.
    /// </summary>
    internal System.Collections.Generic.List<VertexPoint[]> GetLayers() {
        if (layers == null) {
            layers = new System.Collections.Generic.List<VertexPoint[]>();
        }

        return layers;
    }

    internal void SetLayers(System.Collections.Generic.List<VertexPoint[]> a) {
        layers = a;
    }

    [System.Runtime.CompilerServices.SpecialName]
    internal override int Width() {
        return width;
    }

    internal short GetPathType() {
        return pathType;
    }

    internal void SetPathType(short a) {
        pathType = a;
    }

    public ushort GetPathId() {
        return pathId;
    }

    /// <summary>
    /// The reader must sit at the start of the record, because its first Int16 decides the type;
    /// for example, reading 3 gives a PolylinePathNode with path type 3.
    /// </summary>
    public static PathNode Create(OpenTypeFontReader a, ushort c) {
        short offsetToLocation = a.GetReader().ReadInt16();
        PathNode imp;
        if (offsetToLocation == 0) {
            imp = new PathNode(a, c);
        }
        else if (offsetToLocation > 0) {
            imp = new PolylinePathNode(a, c);
        }
        else {
            imp = new ItemListReader(a, c);
        }

        imp.SetPathType(offsetToLocation);
        // ApplyShape runs before layers are copied from the subclass; for a plain PathNode it
        // reads nothing, so layers stays null until GetLayers is called.
        imp.ApplyShape(a.GetReader());
        if (imp is PolylinePathNode) {
            var asaImp = imp as PolylinePathNode;
            imp.layers = asaImp.GetContours();
        }
        else if (imp is ItemListReader) {
            var ozImp = imp as ItemListReader;
            imp.layers = ozImp.GetItems();
        }

        return imp;
    }

    public override void ApplyShape(ByteReader3 a) {
    }
}
