/// <summary>
/// Finds one element by selector within either a page or a frame; each factory sets exactly one of
/// _page and _frame. ResolveAsync maps Visibility to a wait option: true for visible, false for
/// hidden, null otherwise. It then waits through that owner's FindElement and throws
/// ParseException, with the selector appended, when nothing is found.
/// </summary>
internal sealed class Locator : Locator2 {
    private readonly PageInfo _page;
    private readonly FrameInfo _frame;
    private readonly string _selector;

    private Locator(PageInfo a, string c) {
        _page = a;
        _selector = c;
        // Only the page constructor copies the owner's DefaultTimeout into Timeout.
        Timeout = a.DefaultTimeout;
    }

    /// <summary>
    /// No timeout is set here, so a frame locator keeps whatever Timeout value Locator2 gives it.
    /// </summary>
    private Locator(FrameInfo a, string c) {
        _frame = a;
        _selector = c;
    }

    internal static Locator2 CreateForPage(PageInfo a, string c) {
        var bhnimp = new Locator(a, c);
        return bhnimp;
    }

    internal static Locator2 CreateForFrame(FrameInfo a, string c) {
        var bhnimp = new Locator(a, c);
        return bhnimp;
    }

    internal override async System.Threading.Tasks.Task<IScriptObject> ResolveAsync(CancellationWrapper options, System.Threading.CancellationToken cancellationToken) {
        var waitOptions = new TreeNodeState { Timeout = Timeout };
        if (Visibility == ElementVisibility.Visible) {
            waitOptions.Visible = true;
        }
        else if (Visibility == ElementVisibility.Hidden) {
            waitOptions.Visible = false;
        }
        else {
            waitOptions.Visible = null;
        }

        IScriptFrame handle;
        if (_page != null) {
            handle = await _page.FindElement(_selector, waitOptions).ConfigureAwait(false);
        }
        else {
            handle = await _frame.FindElement(_selector, waitOptions).ConfigureAwait(false);
        }

        if (handle == null) {
            throw new ParseException(StringResolver.Decode(-75641154) + _selector);
        }

        return handle;
    }
}
