/// <summary>
/// A callback that receives the arguments of a PDF page hook.
/// </summary>
internal delegate void PageCallback(PdfPageHookArgs args);
