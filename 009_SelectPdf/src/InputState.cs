/// <summary>
/// Holds input state for one object: mouse state, keyboard state, pointer position, a target image
/// source and input options, each behind a get/set pair. The keyboard getter creates a new
/// QuadValue whenever the field is null, so it never returns null; the pointer position is filled
/// from nyl() on first read. Mouse state and target start null.
/// </summary>
internal sealed class InputState : Metrics
{
    public InputState()
    {
    }

    public Paragraph2 GetMouseState()
    {
        return _mouseState;
    }

    public void SetMouseState(Paragraph2 value)
    {
        _mouseState = value;
    }

    public BrushSet GetInputOptions()
    {
        return _inputOptions;
    }

    public void SetInputOptions(BrushSet value)
    {
        _inputOptions = value;
    }

    public ImageSource2 GetTarget()
    {
        return _target;
    }

    public void SetTarget(ImageSource2 value)
    {
        _target = value;
    }

    internal QuadValue GetKeyboardState()
    {
        if (_keyboardState == null)
        {
            _keyboardState = new QuadValue();
        }

        return _keyboardState;
    }

    internal void SetKeyboardState(QuadValue value)
    {
        _keyboardState = value;
    }

    public Bounds GetPointerPosition()
    {
        if (_pointerPosition == null)
        {
            _pointerPosition = nyl();
        }

        return _pointerPosition;
    }

    public void SetPointerPosition(Bounds value)
    {
        if (_pointerPosition == null)
        {
            _pointerPosition = new Bounds();
        }

        _pointerPosition = value;
    }

    private Bounds _pointerPosition;
    private QuadValue _keyboardState;
    private Paragraph2 _mouseState;
    private ImageSource2 _target;
    /// <summary>
    /// Created once when the instance is built, so GetInputOptions returns non-null until a caller
    /// stores null.
    /// </summary>
    private BrushSet _inputOptions = BrushSet.Create();

    private Paragraph2 CreateDefaultParagraph()
    {
        Paragraph2 paragraph = new Paragraph2();
        paragraph.icv(TextAlignment.Left);
        paragraph.icv(VerticalAlignment.Middle);
        return paragraph;
    }
}
