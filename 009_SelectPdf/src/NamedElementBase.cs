/// <summary>
/// An element with an abstract name getter and setter, plus a ShapeFormat bound to this element
/// that is created on the first GetBindings call. Draw runs the base drawing, then stores the
/// bindings in the properties only when they exist and Fill() is non-null.
/// </summary>
internal abstract class NamedElementBase : ContentElement
{
    private ShapeFormat bindings;

    public abstract string Name();

    public abstract void Name(string value);

    public ShapeFormat GetBindings()
    {
        if (bindings == null)
        {
            bindings = new ShapeFormat(this);
        }

        return bindings;
    }

    public void SetBindings(ShapeFormat value)
    {
        if (!ReferenceEquals(bindings, value))
        {
            bindings = value;
        }
    }

    protected override void Draw()
    {
        base.Draw();
        if (bindings != null)
        {
            if (bindings.Fill() != null)
            {
                GetProperties().SetWrapped(StringResolver.Decode(-75574937), (ISource)bindings);
            }
        }
    }
}
