using System;

using System.Collections.Generic;

internal struct AffineTransform
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private TransformKind kind;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private double m11;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private double m12;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private double m21;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private double m22;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private double m31;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private double m32;

    public AffineTransform(double m11, double m12, double m21, double m22, double m31, double m32)
        : this()
    {
        this.SetM11(m11);
        this.SetM12(m12);
        this.SetM21(m21);
        this.SetM22(m22);
        this.SetM31(m31);
        this.SetM32(m32);
        this.kind = TransformKind.Unknown;
        this.UpdateKind();
    }

    public static AffineTransform Identity()

    {
        return new AffineTransform(1.0, 0.0, 0.0, 1.0, 0.0, 0.0);
    }

    public double Determinant()

    {
        switch (kind)
        {
            case TransformKind.Identity:
            case TransformKind.Translation:
                return 1.0;
            case TransformKind.Scaling:
            case TransformKind.Scaling | TransformKind.Translation:
                return M11() * M22();
        }
        return M11() * M22() - M12() * M21();
    }

    public double M11()

    {
        return this.m11;
    }

    public void SetM11(double value)

    {
        m11 = value;
    }

    public double M12()

    {
        return this.m12;
    }

    public void SetM12(double value)

    {
        m12 = value;
    }

    public double M21()

    {
        return this.m21;
    }

    public void SetM21(double value)

    {
        m21 = value;
    }

    public double M22()

    {
        return this.m22;
    }

    public void SetM22(double value)

    {
        m22 = value;
    }

    public double M31()

    {
        return this.m31;
    }

    public void SetM31(double value)

    {
        m31 = value;
    }

    public double M32()

    {
        return this.m32;
    }

    public void SetM32(double value)

    {
        m32 = value;
    }

    public static AffineTransform operator *(AffineTransform left, AffineTransform right)

    {
        return new AffineTransform(left.M11() * right.M11() + left.M12() * right.M21(), left.M11() * right.M12() + left.M12() * right.M22(), left.M21() * right.M11() + left.M22() * right.M21(), left.M21() * right.M12() + left.M22() * right.M22(), left.M31() * right.M11() + left.M32() * right.M21() + right.M31(), left.M31() * right.M12() + left.M32() * right.M22() + right.M32());
    }

    public static bool operator ==(AffineTransform left, AffineTransform right)

    {
        return left.M11() == right.M11() && left.M21() == right.M21() && left.M12() == right.M12() && left.M22() == right.M22() && left.M31() == right.M31() && left.M32() == right.M32();
    }

    public static bool operator !=(AffineTransform left, AffineTransform right)

    {
        return !(left == right);
    }

    public bool IsIdentity()

    {
        return this == AffineTransform.Identity();
    }

    public AffineTransform Translate(double offsetX, double offsetY)

    {
        this.UpdateKind();
        if (kind == TransformKind.Identity)
        {
            this.SetElements(1.0, 0.0, 0.0, 1.0, offsetX, offsetY, TransformKind.Translation);
        }
        else
        {
            if (kind == TransformKind.Unknown)
            {
                this.SetM31(M31() + offsetX);
                this.SetM32(M32() + offsetY);
            }
            else
            {
                this.SetM31(M31() + offsetX);
                this.SetM32(M32() + offsetY);
                kind |= TransformKind.Translation;
            }
        }

        return this;
    }

    public AffineTransform ScaleAndTranslate(double scaleX, double scaleY, double offsetX, double offsetY)

    {
        this = new AffineTransform(scaleX, 0.0, 0.0, scaleY, offsetX, offsetY) * this;
        return this;
    }

    public AffineTransform ScaleAndTransform(double scaleX, double scaleY, double offsetX, double offsetY)

    {
        this = this * new AffineTransform(scaleX, 0.0, 0.0, scaleY, offsetX, offsetY);
        return this;
    }

    public AffineTransform RotateAround(double angle, double centerX, double centerY)

    {
        double sin, cos, offsetX, offsetY;
        AffineTransform rotation = new AffineTransform();
        angle = 3.1415926535897931 * angle / 180.0;
        sin = System.Math.Sin(angle);
        cos = System.Math.Cos(angle);
        offsetX = centerX * (1.0 - cos) + centerY * sin;
        offsetY = centerY * (1.0 - cos) - centerX * sin;
        rotation.SetElements(cos, sin, -sin, cos, offsetX, offsetY, TransformKind.Unknown);
        this = rotation * this;
        return this;
    }

    public bool IsSameAs(AffineTransform other)

    {
        return this.M11() == other.M11() && this.M12() == other.M12() && this.M21() == other.M21() && this.M22() == other.M22() && this.M31() == other.M31() && this.M32() == other.M32() && this.kind.Equals(other.kind);
    }

    public double ComputeMaxScale(double value)

    {
        double sumLength = System.Math.Sqrt(System.Math.Pow(M11() + M21(), 2.0) + System.Math.Pow(M12() + M22(), 2.0));
        double differenceLength = System.Math.Sqrt(System.Math.Pow(M11() - M21(), 2.0) + System.Math.Pow(M12() - M22(), 2.0));
        return value * System.Math.Max(sumLength, differenceLength);
    }

    public PointD TransformPoint(PointD point)

    {
        double y = default(double), resultX = default(double);
        double x = point.GetX();
        double sourceY = point.GetY();
        y = sourceY;
        double newX = x * M11() + y * M21() + M31();

        double newY = x * M12() + y * M22() + M32();
        resultX = newX;
        double resultY;
        resultY = newY;
        PointD result;
        result = new PointD(resultX, resultY);

        return result;
    }

    public override int GetHashCode()

    {
        double value;
        int hash = 391;
        double first = M11();
        value = first;
        int hash1;
        hash1 = (hash + value.GetHashCode()) * 23;
        double second;
        second = M12();
        value = second;
        int hash2;
        hash2 = (hash1 + value.GetHashCode()) * 23;
        double third;
        third = M21();
        value = third;
        int hash3;
        hash3 = (hash2 + value.GetHashCode()) * 23;
        value = M22();
        int hash4;
        hash4 = (hash3 + value.GetHashCode()) * 23;
        value = M31();
        int hash5;
        hash5 = (hash4 + value.GetHashCode()) * 23;
        value = M32();
        int result;
        result = (hash5 + value.GetHashCode()) * 23 + kind.GetHashCode();
        return result;
    }

    public override bool Equals(object obj)

    {
        if (obj == null || !(obj is AffineTransform))
        {
            return false;
        }

        return this.IsSameAs((AffineTransform)obj);
    }

    public override string ToString()

    {
        string format = StringResolver.Decode(-75588962);
        object[] values = new object[6];
        values[0] = this.M11();
        values[1] = this.M12();
        values[2] = this.M21();
        values[3] = this.M22();
        values[4] = this.M31();
        values[5] = this.M32();
        string text;
        text = string.Format(format, values);
        return text;
    }

    private void UpdateKind()

    {
        kind = TransformKind.Identity;
        if (M21() != 0.0 || M12() != 0.0)
        {
            kind = TransformKind.Unknown;
            return;
        }

        if (M11() != 1.0 || M22() != 1.0)
        {
            kind = TransformKind.Scaling;
        }

        if (M31() != 0.0 || M32() != 0.0)
        {
            kind |= TransformKind.Translation;
        }

        if ((kind & (TransformKind.Scaling | TransformKind.Translation)) == 0)
        {
            kind = TransformKind.Identity;
        }
    }

    private void SetElements(double m11, double m12, double m21, double m22, double m31, double m32, TransformKind transformKind)
    {
        this.SetM11(m11);
        this.SetM12(m12);
        this.SetM21(m21);
        this.SetM22(m22);
        this.SetM31(m31);
        this.SetM32(m32);
        this.kind = transformKind;
    }
}

internal sealed class GoToAction : ActionBase, ITypedItem, ActionReference
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private ActionTarget target;

    public GoToAction(PdfPage2 page)
    {
        if (page == null)
        {
            throw new System.Exception(StringResolver.Decode(-75917476));
        }

        target = new PdfDestination3(page);
    }

    public GoToAction(ActionTarget target)
    {
        if (target == null)
        {
            throw new System.Exception(StringResolver.Decode(-75917445));
        }

        this.target = target;
    }

    public ActionTarget GetItemType()

    {
        return this.target;
    }

    public void SetItemType(ActionTarget value)

    {
        target = value;
    }

    public override ActionKind GetKind()

    {
        return ActionKind.GoTo;
    }

    public override void Execute(CompressingWriter writer)

    {
        if (writer == null)
        {
            throw new System.Exception(StringResolver.Decode(-75917539));
        }

        WriteEntries();
        base.Execute(writer);
    }

    private void WriteEntries()
    {
        this.WriteKind();
        this.WriteTarget();
    }

    private void WriteTarget()
    {
        ObjectUri key = this.GetKey(StringResolver.Decode(-75684883));
        this.SetEntry(key, (PdfObject)(this.GetItemType() as PdfDestination3));
    }

    private void WriteKind()
    {
        ObjectUri key = this.GetKey(StringResolver.Decode(-75685778));
        ObjectUri kindName = new ObjectUri(DrawingHelpers.EnumToName(this.GetKind()));
        this.SetEntry(key, (PdfObject)kindName);
    }
}

internal struct GrowableArray<T>
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    internal T[] items;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    internal int count;

    internal GrowableArray(System.Collections.Generic.IEnumerable<T> source)

    {
        System.Collections.Generic.ICollection<T> collection = default(System.Collections.Generic.ICollection<T>);
        T[] buffer = null;
        int length = 0;
        collection = source as System.Collections.Generic.ICollection<T>;
        if (collection != null)
        {
            length = collection.Count;
            if (length > 0)
            {
                buffer = new T[length];
                collection.CopyTo(buffer, 0);
            }
        }
        else
        {
            foreach (T item in source)
            {
                if (buffer == null)
                {
                    buffer = new T[4];
                }
                else
                {
                    if (buffer.Length == length)
                    {
                        T[] larger = new T[length * 2];
                        Array.Copy(buffer, 0, larger, 0, length);
                        buffer = larger;
                    }
                }

                buffer[length] = item;
                length++;
            }
        }
        items = buffer;
        count = length;
    }

    internal T[] ToArray()

    {
        if (count == 0)
        {
            T[] empty;
            empty = new T[0];
            return empty;
        }

        if (items.Length == count)
        {
            return items;
        }

        T[] result = new T[count];
        Array.Copy(items, 0, result, 0, count);
        return result;
    }
}

internal sealed class ChoiceField3 : AnnotationBase2
{
    private System.Collections.Generic.List<string> options = new System.Collections.Generic.List<string>();

    private int selectedIndex = -1;

    private string selectedValue = string.Empty;

    private System.Collections.Generic.List<string> labels = new System.Collections.Generic.List<string>();

    private Margins padding;

    public ChoiceField3()
    {
    }

    public System.Collections.Generic.List<string> GetOptions()

    {
        return this.options;
    }

    public void SetOptions(System.Collections.Generic.List<string> value)

    {
        if (value != null)
        {
            options = value;
        }
    }

    public int GetSelectedIndex()

    {
        return this.selectedIndex;
    }

    public void SetSelectedIndex(int index)

    {
        if (index >= 0 && index < options.Count)
        {
            selectedIndex = index;
            selectedValue = options[index];
        }
    }

    public string GetSelectedValue()

    {
        return this.selectedValue;
    }

    public void SetSelectedValue(string value)

    {
        if (value != null && options.Contains(value))
        {
            selectedValue = value;
            selectedIndex = options.IndexOf(value);
        }
        else
        {
            if (labels.Contains(value))
            {
                int labelIndex = labels.IndexOf(value);
                if (labelIndex < options.Count)
                {
                    selectedValue = options[labelIndex];
                    selectedIndex = options.IndexOf(selectedValue);
                    return;
                }
            }
            else
            {
                throw new FontException(StringResolver.Decode(-75951096));
            }
        }
    }

    public System.Collections.Generic.List<string> GetLabels()

    {
        return this.labels;
    }

    internal void ReadXml(System.Xml.XmlNode node, System.Xml.XmlDocument data)
    {
        Node = node;
        if (node.Name == StringResolver.Decode(-75570566))
        {
            LoadFromXml(node);
            if (node[StringResolver.Decode(-75634055)] != null)
            {
                if (node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75665529)] != null)
                {
                    selectedValue = node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75665529)].InnerText;
                }
            }

            if (node[StringResolver.Decode(-75950945)] != null)
            {
                foreach (System.Xml.XmlNode optionNode in node[StringResolver.Decode(-75950945)])
                {
                    if (optionNode.Name != StringResolver.Decode(-75665529))
                    {
                        continue;
                    }

                    options.Add(optionNode.InnerText);
                }

                if (node[StringResolver.Decode(-75950945)] != null)
                {
                    foreach (System.Xml.XmlNode labelNode in node.LastChild)
                    {
                        if (labelNode.Name != StringResolver.Decode(-75665529))
                        {
                            continue;
                        }

                        labels.Add(labelNode.InnerText);
                    }
                }
            }

            if (node[StringResolver.Decode(-75950881)] != null && node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951061)] != null && node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951061)][StringResolver.Decode(-75591752)] != null)
            {
                LoadAction((System.Xml.XmlNode)node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951061)][StringResolver.Decode(-75591752)], false);
            }

            if (node[StringResolver.Decode(-75950881)] != null && node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951061)] != null && node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951061)][StringResolver.Decode(-75951048)] != null)
            {
                padding = new Margins();
                this.ApplyLayoutAttributes((System.Xml.XmlNode)node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951061)][StringResolver.Decode(-75951048)], padding);
            }

            FullName = Parent.FullName;
            string path = string.Empty;
            if (FullName != string.Empty)
            {
                path = FullName + StringResolver.Decode(-75678977) + this.GetText();
            }
            else
            {
                path = this.GetText();
            }

            if (data != null)
            {
                string[] parts = path.Split(new char[]{'['});
                string xpath = string.Empty;
                foreach (string part in parts)
                {
                    if (part.Contains(StringResolver.Decode(-75684651)))
                    {
                        int start = part.IndexOf(']') + 2;
                        if (part.Length > start)
                        {
                            xpath = xpath + StringResolver.Decode(-75671065) + part.Substring(start);
                        }
                    }
                    else
                    {
                        xpath += part;
                    }
                }

                xpath = StringResolver.Decode(-75679002) + xpath;
                while (xpath.Contains(StringResolver.Decode(-75684154)))
                {
                    int index = xpath.IndexOf(StringResolver.Decode(-75684154));
                    if (index != -1)
                    {
                        string head = xpath.Substring(0, index - 1);
                        string tail = xpath.Substring(index);
                        int separator = tail.IndexOf(StringResolver.Decode(-75671065));
                        string rest = string.Empty;
                        if (separator != -1)
                        {
                            rest = tail.Substring(separator);
                        }

                        xpath = head + rest;
                        xpath = xpath.TrimEnd(new char[]{'/'});
                    }
                }

                System.Xml.XmlNodeList nodes = data.SelectNodes(xpath);
                int position = Parent.CountNamed(this.GetText());
                if (nodes != null && nodes.Count > position)
                {
                    System.Xml.XmlNode match = nodes[position];
                    if (match != null)
                    {
                        if (match.FirstChild != null)
                        {
                            selectedValue = match.FirstChild.InnerText;
                        }

                        if (!options.Contains(selectedValue) && labels.Contains(selectedValue) && labels.IndexOf(selectedValue) < options.Count)
                        {
                            selectedValue = options[labels.IndexOf(selectedValue)];
                        }
                    }
                }
            }

            if (!string.IsNullOrEmpty(selectedValue) && options.Contains(selectedValue))
            {
                selectedIndex = options.IndexOf(selectedValue);
            }
        }
    }

    internal void SyncXml()
    {
        this.SaveToXml();
        System.Xml.XmlElement listNode = Node[StringResolver.Decode(-75950945)];
        if (listNode != null)
        {
            for (int i = 0; i < this.GetOptions().Count; i++)
            {
                if (listNode.ChildNodes.Count > i)
                {
                    System.Xml.XmlNode child = listNode.ChildNodes[i];
                    if (child.InnerText != this.GetOptions()[i])
                    {
                        child.InnerText = this.GetOptions()[i];
                    }
                }
                else
                {
                    System.Xml.XmlNode newNode = Node.OwnerDocument.CreateNode(System.Xml.XmlNodeType.Element, StringResolver.Decode(-75665529), string.Empty);
                    newNode.InnerText = this.GetOptions()[i];
                    listNode.AppendChild(newNode);
                }
            }

            if (listNode.ChildNodes.Count > this.GetOptions().Count)
            {
                int childCount = listNode.ChildNodes.Count;
                for (int j = 0; j < childCount; j++)
                {
                    if (j >= this.GetOptions().Count)
                    {
                        listNode.RemoveChild(listNode.ChildNodes[this.GetOptions().Count]);
                    }
                }
            }
        }
        else if (listNode == null && this.GetOptions().Count > 0)
        {
            System.Xml.XmlNode createdList = Node.OwnerDocument.CreateNode(System.Xml.XmlNodeType.Element, StringResolver.Decode(-75950945), string.Empty);
            Node.AppendChild(createdList);
        }

        if (Node[StringResolver.Decode(-75950945)] != null && this.GetOptions().Count > 0)
        {
            System.Xml.XmlElement items = Node[StringResolver.Decode(-75950945)];
            for (int k = 0; k < this.GetOptions().Count; k++)
            {
                if (items.ChildNodes.Count > k)
                {
                    System.Xml.XmlNode item = items.ChildNodes[k];
                    if (item.InnerText != this.GetOptions()[k])
                    {
                        item.InnerText = this.GetOptions()[k];
                    }
                }
                else
                {
                    System.Xml.XmlNode newItem = Node.OwnerDocument.CreateNode(System.Xml.XmlNodeType.Element, StringResolver.Decode(-75665529), string.Empty);
                    newItem.InnerText = this.GetOptions()[k];
                    items.AppendChild(newItem);
                }
            }
        }

        if (this.GetSelectedValue() != null)
        {
            if (Node[StringResolver.Decode(-75634055)] != null)
            {
                if (Node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75665529)] != null)
                {
                    Node[StringResolver.Decode(-75634055)][StringResolver.Decode(-75665529)].InnerText = this.GetSelectedValue();
                }
                else
                {
                    System.Xml.XmlNode valueNode = Node.OwnerDocument.CreateNode(System.Xml.XmlNodeType.Element, StringResolver.Decode(-75665529), string.Empty);
                    valueNode.InnerText = this.GetSelectedValue();
                    Node[StringResolver.Decode(-75634055)].AppendChild(valueNode);
                }
            }
            else
            {
                System.Xml.XmlNode valueContainer = Node.OwnerDocument.CreateNode(System.Xml.XmlNodeType.Element, StringResolver.Decode(-75634055), string.Empty);
                System.Xml.XmlNode valueNode = Node.OwnerDocument.CreateNode(System.Xml.XmlNodeType.Element, StringResolver.Decode(-75665529), string.Empty);
                valueNode.InnerText = this.GetSelectedValue();
                valueContainer.AppendChild(valueNode);
                Node.AppendChild(valueContainer);
            }
        }

        if (this.GetAction() != null)
        {
            if (Node[StringResolver.Decode(-75950881)] != null && Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951061)] != null && Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951061)][StringResolver.Decode(-75591752)] != null)
            {
                this.GetAction().SaveToXml((System.Xml.XmlNode)Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951061)][StringResolver.Decode(-75591752)]);
            }
            else
            {
                if (Node[StringResolver.Decode(-75591752)] != null)
                {
                    this.GetAction().SaveToXml((System.Xml.XmlNode)Node[StringResolver.Decode(-75591752)]);
                }
                else
                {
                    System.Xml.XmlNode actionNode = Node.OwnerDocument.CreateNode(System.Xml.XmlNodeType.Element, StringResolver.Decode(-75591752), string.Empty);
                    this.GetAction().SaveToXml(actionNode);
                    if (Node[StringResolver.Decode(-75950881)] != null && Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951061)] != null)
                    {
                        Node[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951061)].AppendChild(actionNode);
                    }
                    else
                    {
                        Node.AppendChild(actionNode);
                    }
                }
            }
        }
    }

    internal void Render(PageCanvas canvas, System.Drawing.RectangleF bounds)
    {
        if (this.GetFont() == null)
        {
            this.SetFont((MeasuredText)new StandardFontMetrics(Standard14Font.Helvetica, 10.0f, FontStyle2.Regular));
        }
        else
        {
            if (this.GetFont().MeasureHeight() < 1.0f)
            {
                this.SetFont((MeasuredText)new StandardFontMetrics(Standard14Font.Helvetica, 10.0f, FontStyle2.Regular));
            }
        }

        System.Drawing.RectangleF arranged = default(System.Drawing.RectangleF);
        Paragraph2 paragraph = new Paragraph2();
        paragraph.SetVerticalAlignment((VerticalAlignment)this.GetVerticalAlign());
        paragraph.SetAlignment(this.MapAlignment(this.GetHorizontalAlign()));
        System.Drawing.RectangleF inner = default(System.Drawing.RectangleF);
        System.Drawing.PointF location = bounds.Location;
        location = new System.Drawing.PointF(location.X + this.GetFormat().GetLeft(), location.Y + this.GetFormat().GetTop());
        System.Drawing.SizeF size = this.ComputeSize();
        inner.Location = location;
        inner.Size = new System.Drawing.SizeF(size.Width - (this.GetFormat().GetRight() + this.GetFormat().GetLeft()), size.Height - (this.GetFormat().GetTop() + this.GetFormat().GetBottom()));
        bool inRow = false;
        if (this.GetAction() == null)
        {
            if (this.Parent is ReportItem && (this.Parent as ReportItem).FlowDirection() == BlockDirection.Row)
            {
                inRow = true;
            }
        }

        if (this.GetAdditionalAction() != null && this.GetAdditionalAction().GetVisibility() != Visibility.Hidden && this.GetAdditionalAction().GetVisibility() != Visibility.Invisible && !inRow)
        {
            this.GetAdditionalAction().Draw(canvas, bounds);
        }

        if (this.GetOwner() != Visibility.Invisible && this.GetContent() != null)
        {
            if (this.GetContent().GetFont() == null)
            {
                this.GetContent().SetFont(this.GetFont());
            }

            if (this.GetContent().GetFont() != null && inner.Height < this.GetContent().GetFont().MeasureHeight() && inner.Height + this.GetFormat().GetBottom() + this.GetFormat().GetTop() > this.GetContent().GetFont().MeasureHeight())
            {
                inner.Height = this.GetContent().GetFont().MeasureHeight();
            }

            this.GetContent().Draw(canvas, inner, this.GetRotationDegrees());
        }

        arranged = this.ArrangeBounds(inner, this.GetRotation(), this.GetContent());
        if (this.GetOwner() != Visibility.Invisible && this.GetOwner() != Visibility.Hidden)
        {
            if (this.GetAction() != null)
            {
                this.GetAction().Draw(canvas, arranged);
            }

            if (this.GetColor().IsEmpty())
            {
                this.SetColor((DeviceColor)System.Drawing.Color.Black);
            }

            if (selectedValue != string.Empty)
            {
                canvas.PushState();
                arranged = this.ApplyPadding(arranged);
                canvas.MoveTo(arranged.X, arranged.Y);
                canvas.SetLeading((float)(-this.GetRotationDegrees()));
                System.Drawing.RectangleF textBounds = this.RotateRectangle(arranged);
                canvas.DrawString(selectedValue, this.GetFont(), new ColorStyle(this.GetColor()), textBounds, paragraph);
                canvas.PopState();
            }
        }
    }

    private System.Drawing.RectangleF ApplyPadding(System.Drawing.RectangleF rect)

    {
        if (padding != null)
        {
            rect.X = rect.X + padding.GetLeft();
            rect.Y = rect.Y + padding.GetTop();
            rect.Width = rect.Width - (padding.GetLeft() + padding.GetRight());
            rect.Height = rect.Height - (padding.GetTop() + padding.GetBottom());
        }

        return rect;
    }

    internal void WriteXml(System.Xml.XmlWriter writer, ReportItem report)
    {
        ContainerElement container = default(ContainerElement);
        container = report.Scope.Find(FullName) as ContainerElement;
        if (GetText() != string.Empty)
        {
            writer.WriteStartElement(GetText());
        }

        if (!string.IsNullOrEmpty(GetSelectedValue()) && GetText() != string.Empty)
        {
            writer.WriteString(GetSelectedValue());
            if (container != null && container.Children().GetCount() > 0)
            {
                container.SetText(GetSelectedValue());
            }
        }
        else
        {
            if (GetSelectedIndex() != -1 && GetText() != string.Empty)
            {
                writer.WriteString(GetOptions()[GetSelectedIndex()]);
                if (container != null && container.Children().GetCount() > 0 && container.Children().GetCount() > GetSelectedIndex())
                {
                    container.SetFirstValue(GetSelectedIndex());
                }
            }
        }

        if (GetText() != string.Empty)
        {
            writer.WriteEndElement();
        }

        this.SyncXml();
    }
}
