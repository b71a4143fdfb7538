/// <summary>
/// A disposable frame session with read-only Frames and Kind. Its title, bounds, options and
/// completed flag can be read and set.
/// </summary>
internal interface IFrameSession : System.IDisposable {
    IFrameEnumerator Frames();
    string Title();
    void Title(string value);
    FrameKind Kind();
    System.Drawing.RectangleF Bounds();
    void Bounds(System.Drawing.RectangleF value);
    FrameOptions Options();
    void Options(FrameOptions value);
    bool Completed();
    void Completed(bool value);
}
