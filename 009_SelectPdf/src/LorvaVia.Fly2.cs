/// <summary>
/// Execute wraps the parser result's current object in a new DynamicDictionary and makes the
/// wrapper current.
/// </summary>
internal sealed class RequestHandler : CommandHandler
{
    #region Methods (1) 

    // Public Methods (1) 

    public override void Execute (ObjectStreamParser a)
    {
        DynamicDictionary structureElement = new DynamicDictionary (a.GetResult ().GetCurrent ());
        a.GetResult ().SetCurrent (structureElement);
    }
    #endregion Methods 
}
