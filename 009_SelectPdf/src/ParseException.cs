/// <summary>
/// NormalizeMessage replaces any message containing either of two marker texts with one fixed
/// message, and returns all other messages unchanged.
/// </summary>
[System.Serializable]
internal class ParseException : System.Exception
{
    internal static string NormalizeMessage(string message)
    {
        if (message.Contains(StringResolver.Decode(-75679535)) || message.Contains(StringResolver.Decode(-75636205)))
        {
            return StringResolver.Decode(-75679560);
        }

        return message;
    }
}
