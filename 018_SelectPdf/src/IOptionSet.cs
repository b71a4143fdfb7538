/// <summary>
/// Viewer preferences for the produced document, each exposed as a read/write method pair: colour
/// space, hiding the toolbar, menubar or window UI, fitting or centring the window, showing the
/// document title, the full-screen exit mode, reading direction, page mode, page layout and start
/// page.
/// </summary>
internal interface IOptionSet {
    ColorSpaceKind ColorSpace();
    void ColorSpace(ColorSpaceKind value);
    bool HideToolbar();
    void HideToolbar(bool value);
    bool HideMenubar();
    void HideMenubar(bool value);
    bool HideWindowUI();
    void HideWindowUI(bool value);
    bool FitWindow();
    void FitWindow(bool value);
    bool CenterWindow();
    void CenterWindow(bool value);
    bool DisplayDocTitle();
    void DisplayDocTitle(bool value);
    FullScreenExitKind FullScreenExit();
    void FullScreenExit(FullScreenExitKind value);
    TextDirection Direction();
    void Direction(TextDirection value);
    PageModeKind PageMode();
    void PageMode(PageModeKind value);
    PageLayoutKind PageLayout();
    void PageLayout(PageLayoutKind value);
    int StartPage();
    void StartPage(int value);
}
