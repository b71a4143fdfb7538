/*
 * Viewer display preferences exposed as getter and setter pairs. They cover colour mode, hiding of
 * the toolbar, menu bar and window UI, window fitting and centring, document-title display,
 * full-screen exit mode, text order, page mode, page layout and start page.
 */
namespace Select.Pdf
{
    internal interface IEditorOptions
    {
        ColorMode2 GetColorMode();
        void SetColorMode(ColorMode2 value);

        bool GetHideToolbar();
        void SetHideToolbar(bool value);

        bool GetHideMenubar();
        void SetHideMenubar(bool value);

        bool GetHideWindowUI();
        void SetHideWindowUI(bool value);

        bool GetFitWindow();
        void SetFitWindow(bool value);

        bool GetCenterWindow();
        void SetCenterWindow(bool value);

        bool GetDisplayDocTitle();
        void SetDisplayDocTitle(bool value);

        FullScreenExitMode GetFullScreenExitMode();
        void SetFullScreenExitMode(FullScreenExitMode value);

        LocalViewerTextOrder GetTextOrder();
        void SetTextOrder(LocalViewerTextOrder value);

        LocalViewerPageMode GetPageMode();
        void SetPageMode(LocalViewerPageMode value);

        LocalViewerPageLayout GetPageLayout();
        void SetPageLayout(LocalViewerPageLayout value);

        /// <summary>
        /// Start page is a plain int; the contract sets no range on it.
        /// </summary>
        int GetStartPage();
        void SetStartPage(int value);
    }
}
