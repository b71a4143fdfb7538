/// <summary>
/// An element that can be toggled, with a Checked flag and a separate ToggleState value.
/// </summary>
internal interface IToggleableElement : IElementBase {
    bool Checked();
    void Checked(bool value);
    ToggleState State();
    void State(ToggleState value);
}
