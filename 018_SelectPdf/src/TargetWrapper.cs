/*
 * Wraps a BrowserTarget with optional TargetDetails.
 */
#nullable enable
internal sealed class TargetWrapper
{
    private TargetDetails? _targetInfo;

    private BrowserTarget _target;

    internal TargetWrapper(BrowserTarget target)
    {
        Target = target;
    }

    public TargetDetails? TargetInfo
    {
        get
        {
            // A stored value wins; otherwise the details come from the target when it is a
            // PropertyValue, else null, so setting TargetInfo to null restores that fallback.
            return this._targetInfo ??
                ((object)this.Target is PropertyValue value
                    ? value.TargetInfo
                    : null);
        }
        internal set
        {
            this._targetInfo = value;
        }
    }

    public BrowserTarget Target
    {
        get
        {
            return this._target;
        }
        internal set
        {
            this._target = value;
        }
    }
}
