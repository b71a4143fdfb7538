/// <summary>
/// Checks that a call passed one or two arguments, takes the first as the element and the optional
/// second as the values, and turns an existing instance, a sequence or null into this form.
/// </summary>
internal sealed class CallArguments
{
    private OctetStringValue Element;
    private FilterChain4 Values;

    internal CallArguments(EncodableSequence args)
    {
        if (args.GetCount() < 1 || args.GetCount() > 2) {
    throw new System.ArgumentException(@"Function expects 1 to 2 arguments, received: " + args.GetCount());
}
Element = OctetStringValue.GetInstance(args[0]);
if (args.GetCount() > 1) {
    Values = FilterChain4.FromObject(args[1]);
}
    }
    
    internal static CallArguments From(object args)
    {
        if (args == null || args is CallArguments) {
    return (CallArguments)args;
}
if (args is EncodableSequence) {
    return new CallArguments((EncodableSequence)args);
}
throw new System.ArgumentException(@"Value """ + args.GetType().Name + @""" is not valid function arguments");
    }
}
