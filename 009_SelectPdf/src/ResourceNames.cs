/// <summary>
/// Tells whether a name equals either of two fixed names, and as a command passes the parser's
/// GetPendingArrayAux result to AppendItems.
/// </summary>
internal sealed class ResourceNames : CommandHandler
{
    public static bool IsDefaultName(string name)
    {
        if (name != StringResolver.Decode(-75574222) && name != StringResolver.Decode(-75684627))
        {
            return false;
        }
        return true;
    }

    public override void Execute(ObjectStreamParser parser)
    {
        parser.AppendItems(parser.GetPendingArrayAux());
    }
}
