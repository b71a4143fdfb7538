/*
 * Exposes fixed bit flags of a form field as boolean getters and setters, all routed through the
 * inherited xzk and fnm helpers. It also loads a file's bytes as Base64 data and attaches a
 * GradientContent context.
 */
using System;
using System.IO;

public sealed class PolicyFlags : InternalFormField
{
    public static readonly int HiddenFlag = InternalFormField.xzg(15);
    public static readonly int SelectedFlag = InternalFormField.xzg(16);
    public static readonly int LockedFlag = InternalFormField.xzg(17);
    public static readonly int ArchivedFlag = InternalFormField.xzg(26);

    public override AttributeKey CreateFlagged()
    {
        return AttributeKey.aemu;
    }

    public bool IsSelected()
    {
        return xzk(SelectedFlag);
    }

    public PolicyFlags IsSelected(bool value)
    {
        return (PolicyFlags) fnm(SelectedFlag, value);
    }

    public bool IsVisible()
    {
        // Visibility is stored inverted: the field is visible when HiddenFlag is clear, and the
        // setter writes !value.
        return !xzk(HiddenFlag);
    }

    public PolicyFlags IsVisible(bool value)
    {
        return (PolicyFlags) fnm(HiddenFlag, !value);
    }

    public bool IsLocked()
    {
        return xzk(LockedFlag);
    }

    public PolicyFlags IsLocked(bool value)
    {
        return (PolicyFlags) fnm(LockedFlag, value);
    }

    public bool IsArchived()
    {
        return xzk(ArchivedFlag);
    }

    public PolicyFlags IsArchived(bool value)
    {
        return (PolicyFlags) fnm(ArchivedFlag, value);
    }

    public PolicyFlags FromFile(string fileName)
    {
        // The whole file is read and Base64-encoded before being handed to fnm.
        string data = Convert.ToBase64String(StreamCopier.rye(new FileStream(fileName, FileMode.Open, FileAccess.Read)));
        return (PolicyFlags) fnm(data);
    }

    public PolicyFlags UseContext(GradientContent context)
    {
        xze = context;
        yag();
        return this;
    }
}
