public sealed partial class BorderFormat
{
    #region Fields (5) 

    /// <summary>
    /// Holds the enum's default until set; ParseLineStyle assigns None for any text it does not
    /// recognise.
    /// </summary>
    private LineStyle lineStyle;
    /// <summary>
    /// Black unless the XML supplies a colour triple.
    /// </summary>
    private DeviceColor color = new DeviceColor (System.Drawing.Color.Black);
    private Visibility visibility;
    /// <summary>
    /// Starts at 1; WriteTo writes it on every call unless it is NaN.
    /// </summary>
    private float lineWidth = 1.0F;
    /// <summary>
    /// Raw visibility text from the last ReadFrom, so WriteTo can tell whether the enum still
    /// agrees with what was read.
    /// </summary>
    private string visibilityText;
    #endregion Fields 

    #region Constructors (1) 

    public BorderFormat ()
    {
        

    }

    #endregion Constructors 

    #region Methods (13) 

    // Public Methods (8) 

    public DeviceColor Color ()
    {
        return color;
    }

    public void Color (DeviceColor a)
    {
        color = a;
    }

    public Visibility Visibility ()
    {
        return visibility;
    }

    public void Visibility (Visibility a)
    {
        visibility = a;
    }

    public float LineWidth ()
    {
        return lineWidth;
    }

    public void LineWidth (float a)
    {
        lineWidth = a;
    }

    public LineStyle LineStyle ()
    {
        return lineStyle;
    }

    public void LineStyle (LineStyle a)
    {
        lineStyle = a;
    }


    // Internal Methods (5) 

    internal void ReadFrom (System.Xml.XmlNode a, BorderFormat c)
    {
        // ReadFrom fills c rather than this instance, and any attribute absent from the node
        // leaves c's current value unchanged.
        if (a.Attributes != null)
        {
            if (a.Attributes[StringResolver.Decode (-75953928)] != null)
            {
                ParseLineStyle (a.Attributes[StringResolver.Decode (-75953928)].Value, c);
            }
            
            if (a.Attributes[StringResolver.Decode (-75953931)] != null)
            {
                // The width text goes through ParseLineWidth before it reaches c.
                c.LineWidth (ParseLineWidth (a.Attributes[StringResolver.Decode (-75953931)].Value));
            }
            
            // The text is compared exactly with four fixed strings; anything else maps to Visible,
            // and the raw text is kept in visibilityText in every case.
            if (a.Attributes[StringResolver.Decode (-75951712)] != null)
            {
                c.visibilityText = a.Attributes[StringResolver.Decode (-75951712)].Value;
                
                if (c.visibilityText == StringResolver.Decode (-75632809))
                {
                    c.Visibility (global::Visibility.Hidden);
                }
                else if (c.visibilityText == StringResolver.Decode (-75951693))
                {
                    c.Visibility (global::Visibility.Visible);
                }
                else if (c.visibilityText == StringResolver.Decode (-75592506))
                {
                    c.Visibility (global::Visibility.Invisible);
                }
                else if (c.visibilityText == StringResolver.Decode (-75951795))
                {
                    c.Visibility (global::Visibility.Inactive);
                }
                else
                {
                    c.Visibility (global::Visibility.Visible);
                }
            }
        }
        
        // Colour comes from an attribute on a child element, split on commas with the first three
        // parts parsed as bytes: "255,0,128" gives red 255, green 0, blue 128. Fewer than three
        // parts or a value outside 0–255 throws, and extra parts are ignored.
        if (a[StringResolver.Decode (-75626721)] != null && 
            a[StringResolver.Decode (-75626721)].Attributes[StringResolver.Decode (-75634055)] != null)
        {
            string[] b = a[StringResolver.Decode (-75626721)].Attributes[StringResolver.Decode (-75634055)].Value.Split (',');
            c.Color (new DeviceColor (byte.Parse (b[0]), byte.Parse (b[1]), byte.Parse (b[2])));
        }
    }

    /// <summary>
    /// Dispatches on length, then on one character, before comparing whole strings, so only exact
    /// matches set a style; null, empty or unknown text ends as None.
    /// </summary>
    private void ParseLineStyle (string a, BorderFormat c)
    {
        if (a != null)
        {
            switch (a.Length)
            {
                case 6:
                    // For six-character text, the third character picks the one candidate to
                    // compare; text with that length and character that differs elsewhere still
                    // fails the equality and ends as None.
                    switch (a[2])
                    {
                        case 'i':
                            if (a == StringResolver.Decode (-75954013))
                            {
                                c.LineStyle (global::LineStyle.Raised);
                                // Each match returns at once so the fallback at the end cannot
                                // overwrite it.
                                return;
                            }
                            break;
                        case 's':
                            if (a == StringResolver.Decode (-75954043))
                            {
                                c.LineStyle (global::LineStyle.Dashed);
                                return;
                            }
                            break;
                        case 't':
                            if (a == StringResolver.Decode (-75954026))
                            {
                                c.LineStyle (global::LineStyle.Dotted);
                                return;
                            }
                            break;
                        case 'c':
                            if (a == StringResolver.Decode (-75953988))
                            {
                                c.LineStyle (global::LineStyle.Etched);
                                return;
                            }
                            break;
                    }
                    break;
                case 7:
                    // For seven-character text, the first character picks the candidate instead.
                    switch (a[0])
                    {
                        case 'd':
                            if (a == StringResolver.Decode (-75954103))
                            {
                                c.LineStyle (global::LineStyle.DashDot);
                                return;
                            }
                            break;
                        case 'l':
                            if (a == StringResolver.Decode (-75954085))
                            {
                                c.LineStyle (global::LineStyle.Lowered);
                                return;
                            }
                            break;
                    }
                    break;
                case 5:
                    if (a == StringResolver.Decode (-75591185))
                    {
                        c.LineStyle (global::LineStyle.Solid);
                        return;
                    }
                    break;
                case 10:
                    if (a == StringResolver.Decode (-75954091))
                    {
                        c.LineStyle (global::LineStyle.DashDotDot);
                        return;
                    }
                    break;
                case 8:
                    if (a == StringResolver.Decode (-75954054))
                    {
                        c.LineStyle (global::LineStyle.Embossed);
                        return;
                    }
                    break;
            }
        }
        
        // Reached on every failed comparison, including lengths the switch does not list.
        c.LineStyle (global::LineStyle.None);
    }

    internal void WriteTo (System.Xml.XmlNode a)
    {
        // With None nothing is written, so a style attribute already on the node keeps its old
        // value.
        if (LineStyle () != global::LineStyle.None)
        {
            string tmp = LineStyle ().ToString ();
            // Uses the enum name with its first letter lowered, for example Raised becomes
            // "raised" and DashDotDot becomes "dashDotDot".
            tmp = (char.ToLower (tmp[0]) + tmp.Substring (1));
            
            if (a.Attributes != null)
            {
                if (a.Attributes[StringResolver.Decode (-75953928)] != null)
                {
                    a.Attributes[StringResolver.Decode (-75953928)].Value = tmp;
                }
                else
                {
                    AppendAttribute (a, StringResolver.Decode (-75953928), tmp);
                }
            }
            else
            {
                AppendAttribute (a, StringResolver.Decode (-75953928), tmp);
            }
        }
        
        if (!float.IsNaN (LineWidth ()))
        {
            if (a.Attributes[StringResolver.Decode (-75953931)] != null)
            {
                // The width is written with the invariant culture, followed by a fixed suffix.
                a.Attributes[StringResolver.Decode (-75953931)].Value = LineWidth ().ToString (System.Globalization.CultureInfo.InvariantCulture) + StringResolver.Decode (-75575426);
            }
            else
            {
                AppendAttribute (a, StringResolver.Decode (-75953931), LineWidth ().ToString (System.Globalization.CultureInfo.InvariantCulture) + StringResolver.Decode (-75575426));
            }
        }
        
        if (visibilityText != null || visibilityText != string.Empty)
        {
            // The attribute is rewritten only when the lowercased enum name differs from the text
            // read, and never for Inactive; with Visibility set to Visible and visibilityText
            // already "visible", nothing is written.
            if ((visibilityText != Visibility ().ToString ().ToLower ()) && 
                 (Visibility () != global::Visibility.Inactive))
            {
                if (a.Attributes[StringResolver.Decode (-75951712)] != null)
                {
                    a.Attributes[StringResolver.Decode (-75951712)].Value = Visibility ().ToString ().ToLower ();
                }
                else
                {
                    AppendAttribute (a, StringResolver.Decode (-75951712), Visibility ().ToString ().ToLower ());
                }
            }
        }
        
        // The three byte values are joined in red, green, blue order, the order ReadFrom reads
        // them in.
        string s = (Color ().GetRedByte () + StringResolver.Decode (-75670775) + 
                     Color ().GetGreenByte () + StringResolver.Decode (-75670775) + 
                     Color ().GetBlueByte ());
        
        if (a[StringResolver.Decode (-75626721)] != null)
        {
            if (a[StringResolver.Decode (-75626721)].Attributes[StringResolver.Decode (-75634055)] != null)
            {
                a[StringResolver.Decode (-75626721)].Attributes[StringResolver.Decode (-75634055)].Value = s;
            }
            else
            {
                AppendAttribute (a[StringResolver.Decode (-75626721)], StringResolver.Decode (-75634055), s);
            }
        }
        else
        {
            // When there is no colour child, one is created with an empty namespace, given its
            // attribute, and then appended.
            System.Xml.XmlNode n = a.OwnerDocument.CreateNode (System.Xml.XmlNodeType.Element, StringResolver.Decode (-75626721), string.Empty);
            AppendAttribute (n, StringResolver.Decode (-75634055), s);
            a.AppendChild (n);
        }
    }

    /// <summary>
    /// The attribute comes from a's OwnerDocument, which lets it be appended to a, and it has no
    /// namespace.
    /// </summary>
    private void AppendAttribute (System.Xml.XmlNode a, string c, string e)
    {
        
        System.Xml.XmlAttribute n = a.OwnerDocument.CreateAttribute (c);
        n.Value = e;
        
        a.Attributes.Append (n);
    }

    internal object Clone ()
    {
        // Shallow copy: value fields are duplicated, and reference-typed fields are shared with
        // the original.
        return MemberwiseClone ();
    }
    #endregion Methods 
}
