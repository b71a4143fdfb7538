/*
 * Supports a document renderer with a polling settings holder, an abstract quadtree over an
 * integer cell grid, two command handlers, a checkbox field and a picture element. The quadtree
 * treats its four abstract child accessors as quadrants 0 to 3. It fills them in with Subdivide
 * and walks them to find leaves, successors and nodes by level. The checkbox writes state entries
 * from its checked flag and paints a centered symbol mark, registering the symbol font before the
 * mark looks it up. The picture element reads its scaling, resource name and base64 data from XML.
 * At draw time it resolves the named image from the document's resource tree or decodes the
 * embedded data, then draws it inside its format insets, rotated and optionally fitted.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Runtime.CompilerServices;
using System.Xml;

/// <summary>
/// Every property is a direct field accessor with no validation, so any value, including a null
/// interval, is stored as given.
/// </summary>
internal sealed class PollingConfig : SettingsBase
{
    private be polling;
    /// <summary>
    /// Nullable, so an unset interval stays distinct from zero; this class supplies no default.
    /// </summary>
    private int? pollingInterval;
    private IScriptFrame root;

    public be Polling
    {
        get { return polling; }
        set { polling = value; }
    }

    public int? PollingInterval
    {
        get { return pollingInterval; }
        set { pollingInterval = value; }
    }

    internal IScriptFrame Root
    {
        get { return root; }
        set { root = value; }
    }
}

/// <summary>
/// Parent walks back up the tree, and the north, east, west and south accessors act as the child
/// slots for quadrants 0 to 3. Level drops by one only when moving into the north child of a
/// quadrant-0 node, which NextLeaf and FindNode rely on.
/// </summary>
internal abstract class QuadTreeNode
{
    public bool IsSubdivided;
    public int Quadrant;
    public int Depth;
    public int Level;
    internal IntPoint Value;
    public int Generation;
    /// <summary>
    /// Path code built in Subdivide: each level shifts the parent code left two bits and adds the
    /// quadrant, so parent code 2 gives children 8, 9, 10 and 11.
    /// </summary>
    public int LocationCode;
    public int CellX;
    public int CellY;
    public int OriginX;
    public int OriginY;
    public int Width;
    public int Height;
    public int Priority;
    public int Weight;

    public abstract QuadTreeNode Parent();
    public abstract QuadTreeNode NorthNeighbor();
    public abstract QuadTreeNode EastNeighbor();
    public abstract QuadTreeNode WestNeighbor();
    public abstract QuadTreeNode SouthNeighbor();
    internal abstract IDeviceCapabilities GetFirstPoint();
    internal abstract IDeviceCapabilities GetLastPoint();
    internal abstract QuadTreeNode Grow(IDeviceCapabilities first, IDeviceCapabilities second);

    /// <summary>
    /// Calls Grow once per level, starting from this node and continuing from each node it returns.
    /// The point arrays are indexed by the current node's Level minus one, clamped to the last
    /// element: with arrays of length 2 and a node at Level 3, index 1 is used. Empty arrays with a
    /// positive level throw IndexOutOfRangeException.
    /// </summary>
    internal QuadTreeNode(int width, int height, int cellX, int cellY, int level, IDeviceCapabilities[] firstPoints, IDeviceCapabilities[] lastPoints)
    {
        Width = width;
        Height = height;
        CellX = cellX;
        CellY = cellY;
        Level = level;
        QuadTreeNode node = this;
        for (int step = 0; step < level; step++)
        {
            int firstIndex = node.Level <= firstPoints.Length ? node.Level - 1 : firstPoints.Length - 1;
            int lastIndex = node.Level <= lastPoints.Length ? node.Level - 1 : lastPoints.Length - 1;
            node = node.Grow(firstPoints[firstIndex], lastPoints[lastIndex]);
        }
    }

    /// <summary>
    /// Climbs to the first ancestor whose Level differs from this node's, takes that ancestor's
    /// east child and descends through north children to a leaf. A root (Depth 0), or running out
    /// of parents, yields null.
    /// </summary>
    public virtual QuadTreeNode NextLeaf()
    {
        if (Depth == 0)
        {
            return null;
        }
        QuadTreeNode node = this;
        do
        {
            node = node.Parent();
            if (node == null)
            {
                return null;
            }
        }
        while (node.Level == Level);
        node = node.EastNeighbor();
        // Following north children reaches the leaf at the origin corner of the chosen subtree.
        while (node.IsSubdivided)
        {
            node = node.NorthNeighbor();
        }
        return node;
    }

    /// <summary>
    /// Fills in the geometry of the four child slots; it does not set IsSubdivided or the north
    /// child's Quadrant. Cell coordinates are halved, with north and west rounding up and east and
    /// south rounding down, so the two widths always sum to the parent's: CellX 3 and Width 5 give
    /// north CellX 2 and Width 2, east CellX 1 and Width 3.
    /// </summary>
    internal virtual void Subdivide()
    {
        QuadTreeNode north = NorthNeighbor();
        QuadTreeNode east = EastNeighbor();
        QuadTreeNode west = WestNeighbor();
        QuadTreeNode south = SouthNeighbor();
        north.Depth = Depth + 1;
        north.CellX = CellX + 1 >> 1;
        north.CellY = CellY + 1 >> 1;
        north.OriginX = OriginX;
        north.OriginY = OriginY;
        north.Width = (CellX + Width + 1 >> 1) - north.CellX;
        north.Height = (CellY + Height + 1 >> 1) - north.CellY;
        // Only the north child of a quadrant-0 node moves down a Level; every other child keeps
        // the parent's Level.
        north.Level = Quadrant == 0 ? Level - 1 : Level;
        north.Generation = Generation;
        north.LocationCode = LocationCode << 2;
        east.Quadrant = 1;
        east.Depth = north.Depth;
        east.CellX = CellX >> 1;
        east.CellY = north.CellY;
        // East sits right of north, west below it and south diagonally across, each offset from
        // the parent origin by north's width or height.
        east.OriginX = OriginX + north.Width;
        east.OriginY = OriginY;
        east.Width = (CellX + Width >> 1) - east.CellX;
        east.Height = north.Height;
        east.Level = Level;
        // Generation counts steps from the north corner: east and west add one, south adds two.
        east.Generation = Generation + 1;
        east.LocationCode = (LocationCode << 2) + 1;
        west.Quadrant = 2;
        west.Depth = north.Depth;
        west.CellX = north.CellX;
        west.CellY = CellY >> 1;
        west.OriginX = OriginX;
        west.OriginY = OriginY + north.Height;
        west.Width = north.Width;
        west.Height = (CellY + Height >> 1) - west.CellY;
        west.Level = Level;
        west.Generation = Generation + 1;
        west.LocationCode = (LocationCode << 2) + 2;
        south.Quadrant = 3;
        south.Depth = north.Depth;
        south.CellX = east.CellX;
        south.CellY = west.CellY;
        south.OriginX = east.OriginX;
        south.OriginY = west.OriginY;
        south.Width = east.Width;
        south.Height = west.Height;
        south.Level = Level;
        south.Generation = Generation + 2;
        south.LocationCode = (LocationCode << 2) + 3;
    }

    /// <summary>
    /// Returns the next node in quadrant order 0, 1, 2, 3 among siblings. Quadrant 0 first requires
    /// a parent with the same Level, else null. Works on leaves only; a subdivided node, or a
    /// Quadrant outside 0 to 3, throws ArgumentException.
    /// </summary>
    public virtual QuadTreeNode FindSameSizeNeighbor()
    {
        if (IsSubdivided)
        {
            throw new ArgumentException();
        }
        QuadTreeNode node;
        switch (Quadrant)
        {
            case 0:
                node = Parent();
                if (node == null || node.Level != Level)
                {
                    return null;
                }
                return node.EastNeighbor();
            case 1:
                return Parent().WestNeighbor();
            case 2:
                return Parent().SouthNeighbor();
            // The last sibling climbs past every quadrant-3 ancestor, takes the following sibling
            // of the first ancestor that is not last, then descends north children to a leaf.
            case 3:
                node = this;
                while (node.Quadrant == 3)
                {
                    node = node.Parent();
                }
                switch (node.Quadrant)
                {
                    case 0:
                        node = node.Parent();
                        if (node == null || node.Level != Level)
                        {
                            return null;
                        }
                        node = node.EastNeighbor();
                        break;
                    case 1:
                        node = node.Parent().WestNeighbor();
                        break;
                    case 2:
                        node = node.Parent().SouthNeighbor();
                        break;
                    default:
                        throw new ArgumentException();
                }
                while (node.IsSubdivided)
                {
                    node = node.NorthNeighbor();
                }
                return node;
            default:
                throw new ArgumentException();
        }
    }

    /// <summary>
    /// Accepts a level from 0 up to this node's Level, else throws. Returns this node when level
    /// and code both match. Otherwise it steps to the parent when LocationCode is nonzero, descends
    /// north children while Level is too high and climbs parents while it is too low.
    /// </summary>
    public virtual QuadTreeNode FindNode(int level, int code)
    {
        QuadTreeNode node = this;
        if (level > node.Level || level < 0)
        {
            throw new ArgumentException(StringResolver.Decode(-75930715));
        }
        if (level == node.Level && code == node.LocationCode)
        {
            return node;
        }
        if (node.LocationCode != 0)
        {
            node = node.Parent();
        }
        while (node.Level > level)
        {
            node = node.NorthNeighbor();
        }
        while (node.Level < level)
        {
            node = node.Parent();
        }
        // Only codes 1, 2 and 3 select the east, west or south child; 0 and any other value return
        // the node reached by the level walk.
        switch (code)
        {
            case 1:
                return node.EastNeighbor();
            case 2:
                return node.WestNeighbor();
            case 3:
                return node.SouthNeighbor();
        }
        return node;
    }

    /// <summary>
    /// The point must lie in the half-open box from OriginX to OriginX + Width, and likewise for Y,
    /// else ArgumentException. The south child's origin is the dividing corner at each split:
    /// origin 0,0 with CellX and CellY 0, Width 5 and Height 4 splits at 3,2, so point 3,1 goes to
    /// the east child.
    /// </summary>
    public virtual QuadTreeNode FindLeaf(int x, int y)
    {
        if (x < OriginX || y < OriginY || x >= OriginX + Width || y >= OriginY + Height)
        {
            throw new ArgumentException();
        }
        QuadTreeNode node = this;
        while (node.IsSubdivided)
        {
            QuadTreeNode south = node.SouthNeighbor();
            if (x < south.OriginX)
            {
                if (y < south.OriginY)
                {
                    node = node.NorthNeighbor();
                }
                else
                {
                    node = node.WestNeighbor();
                }
            }
            else if (y < south.OriginY)
            {
                node = node.EastNeighbor();
            }
            else
            {
                node = node.SouthNeighbor();
            }
        }
        return node;
    }

    /// <summary>
    /// Joins fourteen label and value pairs; a null Value contributes nothing because string.Concat
    /// treats null elements as empty.
    /// </summary>
    public override string ToString()
    {
        string[] parts = new string[28];
        parts[0] = StringResolver.Decode(-75930797);
        parts[1] = Width.ToString();
        parts[2] = StringResolver.Decode(-75525825);
        parts[3] = Height.ToString();
        parts[4] = StringResolver.Decode(-75930776);
        parts[5] = OriginX.ToString();
        parts[6] = StringResolver.Decode(-75525867);
        parts[7] = OriginY.ToString();
        parts[8] = StringResolver.Decode(-75930780);
        parts[9] = CellX.ToString();
        parts[10] = StringResolver.Decode(-75930767);
        parts[11] = CellY.ToString();
        parts[12] = StringResolver.Decode(-75499155);
        parts[13] = LocationCode.ToString();
        parts[14] = StringResolver.Decode(-75930878);
        parts[15] = Quadrant.ToString();
        parts[16] = StringResolver.Decode(-75930851);
        parts[17] = IsSubdivided.ToString();
        parts[18] = StringResolver.Decode(-75930834);
        parts[19] = Depth.ToString();
        parts[20] = StringResolver.Decode(-75930824);
        parts[21] = Level.ToString();
        parts[22] = StringResolver.Decode(-75931445);
        parts[23] = Priority.ToString();
        parts[24] = StringResolver.Decode(-75931432);
        parts[25] = Weight.ToString();
        parts[26] = StringResolver.Decode(-75931415);
        parts[27] = Value?.ToString();
        return string.Concat(parts);
    }
}

/// <summary>
/// Ignores the parser and changes no state.
/// </summary>
internal sealed class NullVisitor : CommandHandler
{
    public override void Execute(ObjectStreamParser parser)
    {
    }
}

/// <summary>
/// Takes the arrz result from the parser's operand stack and hands it to ParseInlineResource;
/// nothing else is read or written.
/// </summary>
internal sealed class SourceCopier : PathBuilder3
{
    public override void __n29915722d79cfd2b3bbad4a5(ContentParser2 parser)
    {
        parser.ParseInlineResource(parser.GetOperandStack().arrz());
    }
}

/// <summary>
/// The checked flag drives both the state entries it writes and whether the paint override draws
/// the symbol mark.
/// </summary>
internal sealed class CheckBoxSymbol : DrawableElement2, ro, IFormField2
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool isChecked;

    /// <summary>
    /// Keeps the corner and shrinks to the shorter side: 40 by 20 bounds at 5,5 give a 20 by 20
    /// square at 5,5.
    /// </summary>
    private static RectangleF ToSquare(RectangleF bounds)
    {
        float side = Math.Min(bounds.Height, bounds.Width);
        return new RectangleF(bounds.X, bounds.Y, side, side);
    }

    [SpecialName]
    public bool ClipToSquare()
    {
        return isChecked;
    }

    /// <summary>
    /// Writes the checked flag read by WriteEntries and the paint override; an equal value leaves
    /// the field untouched.
    /// </summary>
    [SpecialName]
    public void ClipToSquare(bool value)
    {
        if (isChecked != value)
        {
            isChecked = value;
        }
    }

    [SpecialName]
    protected internal override string GetDescriptorKey()
    {
        return StringResolver.Decode(-75577211);
    }

    /// <summary>
    /// Base entries come first, then the state and value entries, so both reflect the flag at write
    /// time rather than when it was set.
    /// </summary>
    protected override void WriteEntries()
    {
        base.WriteEntries();
        UpdateStateEntry();
        UpdateValueEntry();
    }

    /// <summary>
    /// Same square as ToSquare but anchored at 0,0, giving a local box: 40 by 20 bounds yield
    /// 0,0,20,20.
    /// </summary>
    protected override RectangleF __n90eb25eb67ae104cbba7be22(RectangleF bounds)
    {
        float side = Math.Min(bounds.Height, bounds.Width);
        return new RectangleF(0f, 0f, side, side);
    }

    /// <summary>
    /// A null document throws. The symbol font is registered before any drawing so DrawCheckMark's
    /// font lookup finds it. A zero style selects the frame painter; any other value selects the
    /// outline painter.
    /// </summary>
    protected override void __n90eb25eb67ae104cbba7be22(Document2 document)
    {
        if (document == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        EnsureSymbolFont(document);
        if (PaintStyle().__n259cf5c976ab8c4f6ace55de() == 0)
        {
            PaintFrame(GetSource().__n4cec917d49e61c81cde69de9());
        }
        else
        {
            PaintOutline(GetSource().__n4cec917d49e61c81cde69de9());
        }
        // The mark is drawn when there is no override or the box is checked. Without an override
        // it goes into the appearance content stored under the same name the state entries write
        // for the checked state.
        if (!HasOverride() || ClipToSquare())
        {
            DrawCheckMark(document, GetBuilder().__nf2fe4550fd02de82c9124d3d(), PaintStyle().__nba04ccfc640aed7c1ab9ca6d(), HasOverride() ? GetSource().__n4cec917d49e61c81cde69de9() : GetAppearanceContent(StringResolver.Decode(-75892150)).__n4cec917d49e61c81cde69de9());
        }
    }

    private void UpdateStateEntry()
    {
        ObjectUri key = ToKey(StringResolver.Decode(-75564402));
        // The checked name here must match the appearance name the paint override looks up, or the
        // mark and the state would disagree.
        ObjectUri val = (isChecked ? ToKey(StringResolver.Decode(-75892150)) : ToKey(StringResolver.Decode(-75576586)));
        AddItem(key, val);
    }

    private void UpdateValueEntry()
    {
        ObjectUri key = ToKey(StringResolver.Decode(-75685825));
        ObjectUri val = (isChecked ? ToKey(StringResolver.Decode(-75892150)) : ToKey(StringResolver.Decode(-75576586)));
        AddItem(key, val);
    }

    /// <summary>
    /// Sizes the symbol font to 80 percent of the box height, splits the rest as vertical margin
    /// and centers by measured width. A 20 by 20 box gives font size 16 and y 2; with a glyph 12
    /// wide, x is 4. An empty color falls back to black.
    /// </summary>
    private void DrawCheckMark(Document2 document, RectangleF bounds, ColorValue color, IGraphicsContext graphics)
    {
        Font2 font = (document.GetFontLibrary() as ControlCollection)[StandardFontFace.ZapfDingbats];
        float margin = bounds.Height * 0.2f;
        font.__nc3efb11bf045fd2c79792bf3(bounds.Height - margin);
        RectangleF rect = bounds;
        RenderContext2 context = document.CreateGraphicsState();
        ColorValue fillColor = (color.IsEmpty() ? ((ColorValue)Color.Black) : color);
        context.__nada73f94f59e20098064ee22(fillColor);
        context.__n8d1df3847bd84dd5784ded8e(RenderMode.Cropping);
        SizeF sizeF = graphics.MeasureStringAs(StringResolver.Decode(-75684817), font);
        float x = (rect.Width - sizeF.Width) / 2f;
        float y = margin / 2f;
        // With an override the mark goes into the source graphics at the box's own position, so X
        // and Y are added; otherwise coordinates stay relative to the appearance content's origin.
        if (HasOverride())
        {
            x += rect.X;
            y += rect.Y;
        }
        graphics.DrawStringAtStyled(x, y, StringResolver.Decode(-75684817), font, context);
    }

    private ContentBlock GetAppearanceContent(string name)
    {
        ObjectUri key = ToKey(name);
        PdfContentSection section = BuildResult() as PdfContentSection;
        return section.BodyHandle().une(key);
    }

    /// <summary>
    /// Adds and registers the symbol font only when the library lacks it, so repeated paints reuse
    /// one entry.
    /// </summary>
    private void EnsureSymbolFont(Document2 document)
    {
        if ((document.GetFontLibrary() as ControlCollection)[StandardFontFace.ZapfDingbats] == null)
        {
            Font2 font = document.GetFontLibrary().AddWithSharedFont(StandardFontFace.ZapfDingbats);
            DrawingCanvas canvas = document.usf() as DrawingCanvas;
            canvas.atck(font);
        }
    }
}

internal sealed class PictureElement : AnnotationBase2
{
    internal yo scaleMode;
    /// <summary>
    /// Base64 text of an embedded picture. It is set only when the XML text decodes or a referenced
    /// node supplies text, and Draw treats empty as absent.
    /// </summary>
    internal string imageData = string.Empty;
    /// <summary>
    /// Key looked up in the document's named image array at draw time; empty skips that lookup.
    /// </summary>
    internal string imageName = string.Empty;

    public PictureElement()
    {
    }

    /// <summary>
    /// Reads optional scaling, name and embedded data from a nested child element, then an optional
    /// reference path resolved against the given XmlDocument. Missing elements or attributes leave
    /// the current values.
    /// </summary>
    internal void LoadFromXml(XmlNode node, XmlDocument document)
    {
        Node = node;
        LoadFromXml(node);
        if (node[StringResolver.Decode(-75634055)] != null)
        {
            if (node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75633663)] != null)
            {
                XmlNode xmlNode = node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75633663)];
                if (xmlNode.Attributes[StringResolver.Decode(-75951984)] != null)
                {
                    // Matching ignores case because the value is lowercased. The first recognized
                    // value gives Actual, the second gives None, and any other text gives
                    // Proportionally.
                    string text = xmlNode.Attributes[StringResolver.Decode(-75951984)].Value.ToLower();
                    if (!(text == StringResolver.Decode(-75951955)))
                    {
                        if (!(text == StringResolver.Decode(-75606765)))
                        {
                            scaleMode = yo.Proportionally;
                        }
                        else
                        {
                            scaleMode = yo.None;
                        }
                    }
                    else
                    {
                        scaleMode = yo.Actual;
                    }
                }
                if (xmlNode.Attributes[StringResolver.Decode(-75591126)] != null)
                {
                    imageName = xmlNode.Attributes[StringResolver.Decode(-75591126)].Value;
                }
                string s = xmlNode.InnerText;
                // The decode only validates. The bytes are discarded and the text is kept, so
                // non-base64 text leaves imageData unchanged.
                try
                {
                    Convert.FromBase64String(s);
                    imageData = s;
                }
                catch (Exception)
                {
                }
            }
        }
        char[] separator = new char[] { '.' };
        string text2 = string.Empty;
        if (node[StringResolver.Decode(-75950939)] != null)
        {
            XmlNode xmlNode2 = node[StringResolver.Decode(-75950939)];
            if (xmlNode2.Attributes[StringResolver.Decode(-75950707)] != null)
            {
                text2 = xmlNode2.Attributes[StringResolver.Decode(-75950707)].Value.Replace(StringResolver.Decode(-75950699), string.Empty);
            }
        }
        // Builds an XPath from the reference: dots become slashes, so a.b.c becomes a/b/c,
        // appended to the first dot-separated segment of the parent's FullName. Text found there
        // replaces any embedded data without a base64 check, and a null document skips the lookup.
        if (text2 != string.Empty)
        {
            text2 = text2.Replace('.', '/');
            string text3 = Parent.FullName.Split(separator)[0];
            text3 = text3.Replace(StringResolver.Decode(-75950779), string.Empty);
            text3 = text3 + StringResolver.Decode(-75671065) + text2;
            text3 = StringResolver.Decode(-75679002) + text3;
            if (document != null)
            {
                XmlNode xmlNode3 = document.SelectSingleNode(text3);
                if (xmlNode3 != null && xmlNode3.FirstChild != null)
                {
                    imageData = xmlNode3.FirstChild.InnerText;
                }
            }
        }
    }

    /// <summary>
    /// Tries the named resource first, then embedded data, which replaces it when it decodes. Every
    /// decoding failure is swallowed, and nothing is drawn if no picture results.
    /// </summary>
    internal void Draw(PageCanvas canvas, RectangleF bounds, PdfDocument3 document)
    {
        FrameImage image = null;
        PropertyBag3 imageStream = null;
        if (imageName != string.Empty)
        {
            ValueReference reference = null;
            if (document.apoe() != null)
            {
                reference = document.apoe().GetValue(StringResolver.Decode(-75576731)) as ValueReference;
            }
            // Follows the document's reference to a dictionary and, if that has the second key, on
            // to a nested one. Otherwise the same dictionary is read again, so the names array is
            // looked up directly in it.
            if (reference != null)
            {
                PropertyBag3 dictionary = reference.GetValue() as PropertyBag3;
                if (dictionary != null && dictionary.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75951286))))
                {
                    reference = dictionary.GetEntries()[new PdfName(StringResolver.Decode(-75951286))] as ValueReference;
                }
                if (reference != null)
                {
                    dictionary = reference.GetValue() as PropertyBag3;
                    if (dictionary != null && dictionary.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75576731))))
                    {
                        ObjectArray2 names = dictionary.GetEntries()[new PdfName(StringResolver.Decode(-75576731))] as ObjectArray2;
                        if (names != null)
                        {
                            // The array alternates name and reference, so the loop steps by two
                            // and dereferences the element after the first matching name.
                            for (int index = 0; index < names.GetCount(); index += 2)
                            {
                                if ((names.GetChildren()[index] as TextValue).acky() == imageName)
                                {
                                    imageStream = (names.GetChildren()[index + 1] as ValueReference).GetValue() as PropertyBag3;
                                    break;
                                }
                            }
                        }
                        if (imageStream != null)
                        {
                            FaxImageDecoder decoder = new FaxImageDecoder(imageStream, new FontMetricsReader());
                            // Decoder output is preferred. Failing that, the stream's filters are
                            // applied and the raw bytes are loaded as a bitmap; any exception
                            // leaves image null.
                            if (decoder.LoadDecodedImage() != null)
                            {
                                image = new FrameImage(decoder.LoadDecodedImage());
                            }
                            else
                            {
                                try
                                {
                                    (imageStream as PdfStream2).ApplyFilterChain();
                                    image = new FrameImage(Image.FromStream(new MemoryStream((imageStream as PdfStream2).GetBytes())));
                                }
                                catch
                                {
                                }
                            }
                        }
                    }
                }
            }
        }
        if (imageData != string.Empty)
        {
            try
            {
                // A failed decode keeps the resource picture, because image is assigned only after
                // the constructor succeeds.
                image = new FrameImage(new MemoryStream(Convert.FromBase64String(imageData)));
            }
            catch (Exception)
            {
            }
        }
        if (image != null)
        {
            SizeF size = ComputeSize();
            RectangleF area = default(RectangleF);
            // The area is the element size less the format's acfc, acfd, acfe and acff insets,
            // placed at the bounds shifted by acfc and acfd.
            area.Location = new PointF(bounds.Location.X + GetFormat().acfc(), bounds.Location.Y + GetFormat().acfd());
            area.Size = new SizeF(size.Width - (GetFormat().acfe() + GetFormat().acfc()), size.Height - (GetFormat().acfd() + GetFormat().acff()));
            // State is pushed so the translation and the negated rotation passed to SetLeading
            // apply only to this picture; PopState undoes them.
            canvas.PushState();
            canvas.MoveTo(area.X, area.Y);
            canvas.SetLeading((float)(-GetRotationDegrees()));
            DpiConverter converter = new DpiConverter();
            converter.FromBase(image.GetPixelWidth(), MeasureUnit2.Point);
            converter.FromBase(image.GetPixelHeight(), MeasureUnit2.Point);
            // Proportional mode fits the pixel size inside the area and keeps its aspect: a 200 by
            // 100 area and a 400 by 100 picture give scales 0.5 and 1, so the result is 200 by 50.
            // Other modes keep the area size.
            if (scaleMode == yo.Proportionally)
            {
                float scaleX = (float)(area.Width / image.GetPixelWidth());
                float scaleY = (float)(area.Height / image.GetPixelHeight());
                float scale = Math.Min(scaleX, scaleY);
                area.Width = image.GetPixelWidth() * scale;
                area.Height = image.GetPixelHeight() * scale;
            }
            RectangleF target = RotateRectangle(area);
            canvas.DrawImageRect(image, target);
            canvas.PopState();
        }
    }
}
