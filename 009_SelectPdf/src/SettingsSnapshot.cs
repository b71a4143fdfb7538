/// <summary>
/// Reads and writes the marker shape kept by the host, and keeps a group value in step between the
/// host's properties and its own source dictionary.
/// </summary>
internal sealed class SettingsSnapshot : ColorStyleElement
{
    #region ::: Properties :::

    public ShapeKind GetValue()
    {
        return GetHost().ReadMarkerShape();
    }

    public void SetValue(ShapeKind a)
    {
        GetHost().WriteMarkerShape(a);

        // When the parent check returns false, the host is marked dirty and expanded after a shape
        // change.
        if (!GetHost().Parent().__nd949cdbaf4521572b80d360a())
        {
            GetHost().SetDirty2(true);
            GetHost().SetExpanded(true);
        }
    }

    private void UpdateLocation(bool a)
    {

        string location =
            ChoiceControlBase.GetGroupValue(GetSource(), GetCachedType());

        if (a)
        {
            (ResolveHost() as ListBinding).UpdateSelection(this,
                location,
                a);

            ResolveHost().GetProperties().arpq(
                StringResolver.Decode(-75685825),
                location);
            GetSource().arpu(
                StringResolver.Decode(-75564402),
                new PdfName(location));
        }
        else
        {
            PdfName aux = DocumentWriter2
                .UnwrapIndirect(ResolveHost().GetProperties().arpp(StringResolver.Decode(-75685825)))
                as PdfName;
            if (aux != null)
            {
                // The host property is removed only when it names this location, so a value set by
                // another entry is kept.
                if (location == aux.GetName())
                {
                    ResolveHost().GetProperties().arpq(StringResolver.Decode(-75685825));
                }
            }

            GetSource().arpu(
                StringResolver.Decode(-75564402),
                new PdfName(StringResolver.Decode(-75576586)));
        }

        ResolveHost().SetDirty2(true);
    }
    #endregion // :::: Properties ::::

    internal SettingsSnapshot Clone() {
        // MemberwiseClone makes a shallow copy that shares every referenced object with this one.
        return (SettingsSnapshot)MemberwiseClone();
    }
}
