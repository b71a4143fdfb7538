/*
 * Keeps drawing style values in typed fields and mirrors most of them into a PropertyBag3 that the
 * ISource interface hands out. Each setter stores the value and then replaces one keyed entry in
 * the bag, as a PdfName for enumerations turned into names by the ToName overloads, or as a
 * NumericValue for numbers. The bag is created once in the constructor and receives every later
 * write.
 */
using System;

public sealed class StyleSettings2 : ISource, ICloneable {
    // Fields
    private AlignmentType alignment;
    private DirectionType direction;
    private LayoutType layout;
    private float offset;
    private PropertyBag3 properties;
    /// <summary>
    /// The initial field values are not written into the bag; a key appears there only after its
    /// setter runs, apart from the entry the constructor adds.
    /// </summary>
    private BlendModeType blendMode = BlendModeType.Replace;
    private float scale = 1f;
    private float spacing = 1f;

    /// <summary>Initializes a new instance of the StyleSettings2 class.</summary>
    public StyleSettings2() {
      properties = new PropertyBag3();
      // Seeds the bag with a fixed name entry before any setter can run.
      properties.SetEntry(StringResolver.Decode(-75527449), new PdfName(StringResolver.Decode(-75595108)));
    }

    /// <summary>Gets or sets the blend mode.</summary>
    public BlendModeType BlendMode() { return blendMode; }
    public void BlendMode(BlendModeType value) {
      blendMode = value;
      // Each setter writes under its own fixed key, so repeated calls leave one entry holding the
      // latest value.
      properties.SetEntry(StringResolver.Decode(-75685778), new PdfName(ToName(blendMode)));
    }

    /// <summary>Gets the scale.</summary>
    public float Scale() { return scale; }

    /// <summary>Sets the scale.</summary>
    public void Scale(float value) {
      scale = value;
      properties.SetEntry(StringResolver.Decode(-75684883), new NumericValue(scale));
    }

    /// <summary>Gets or sets the alignment.</summary>
    public AlignmentType Alignment() { return alignment; }
    public void Alignment(AlignmentType value) {
      alignment = value;
      properties.SetEntry(StringResolver.Decode(-75579844), new PdfName(ToName(alignment)));
    }
    /// <summary>Gets or sets the direction.</summary>
    public DirectionType Direction() { return direction; }
    public void Direction(DirectionType value) {
      direction = value;
      properties.SetEntry(StringResolver.Decode(-75685696), new PdfName(ToName(direction)));
    }
    
    /// <summary>Gets the layout.</summary>
    public LayoutType Layout() { return layout; }
    /// <summary>Sets the layout.</summary>
    public void Layout(LayoutType value) { 
      layout = value; 
      // The enumeration is written as its integer value rather than as a name.
      properties.SetEntry(StringResolver.Decode(-75579851), new NumericValue((int)layout));
    }
    /// <summary>Gets or sets the spacing.</summary>
    public float Spacing() { return spacing; }
    public void Spacing(float value) {
      spacing = value;
      properties.SetEntry(StringResolver.Decode(-75575686), new NumericValue(spacing));
    }
    /// <summary>Gets or sets the offset.</summary>
    public float Offset() { return offset; }
    public void Offset(float value) { offset = value; }

    private string ToName(DirectionType value) {
      switch (value) {
        case DirectionType.Outward: return StringResolver.Decode(-75685646);
        default:       return StringResolver.Decode(-75685020);
      }
    }
    private string ToName(AlignmentType value) {
      switch (value) {
        case AlignmentType.Vertical:  return StringResolver.Decode(-75685825);
        default:                    return StringResolver.Decode(-75685031);
      }
    }
    /// <summary>
    /// Only Replace has a dedicated name; every other member is written with its enumeration
    /// identifier from ToString.
    /// </summary>
    private string ToName(BlendModeType paintype) {
      switch (paintype) {
        case BlendModeType.Replace:
          return StringResolver.Decode(-75685821);

        default:
          return paintype.ToString();
      }
    }

    /// <summary>
    /// Returns the live bag rather than a snapshot, so later setter calls show up in what was
    /// provided.
    /// </summary>
    PdfObject2 ISource.Provide() { return properties; }
    

    /// <summary>Creates a shallow copy of this object.</summary>
    public object Clone() {
      // MemberwiseClone copies the reference to the bag, so the clone and the original write into
      // the same PropertyBag3 instance.
      return MemberwiseClone();
    }
}
