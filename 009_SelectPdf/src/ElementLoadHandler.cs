/// <summary>
/// Pops a key and then a container from the parser's stack, and pushes the container's element: an
/// integer index for lists and character buffers, a string key for property bags. Other containers
/// push nothing.
/// </summary>
internal sealed class ElementLoadHandler : HandlerRegistry
{
	public override void Apply(ObjectParser a)
	{
		object obj = a.GetSink().Pop();
		object obj2 = a.GetSink().Pop();
		if (obj2 is ObjectList2 value)
		{
			Conversions.ToInt32(obj, out int result);
			a.GetSink().Push(value[result]);
		}
		else if (obj2 is PropertyBag2 value2)
		{
			string key = (string)obj;
			a.GetSink().Push(value2[key]);
		}
		else if (obj2 is CharBuffer2 value3)
		{
			Conversions.ToInt32(obj, out int result2);
			a.GetSink().Push(value3[result2]);
		}
	}
}
