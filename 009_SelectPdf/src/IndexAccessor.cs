/// <summary>
/// Replaces a container and an index on the stack with the indexed element.
/// </summary>
internal sealed class IndexAccessor : CommandHandler
{
    public override void Execute(ObjectStreamParser parser)
    {
        // The index is popped first because it sits above the container on the stack.
        object index = parser.GetResult().Pop();
        object container = parser.GetResult().Pop();

        // Matrix arrays and char buffers take an integer position through
        // ValueConversion.TryGetInt, while dictionaries cast the index directly to string.
        if (container is MatrixArray)
        {
            MatrixArray array = (MatrixArray)container;
            int position;
            ValueConversion.TryGetInt(index, out position);
            parser.GetResult().Push(array[position]);
            return;
        }
        if (container is DynamicDictionary)
        {
            DynamicDictionary dictionary = (DynamicDictionary)container;
            parser.GetResult().Push(dictionary[(string)index]);
            return;
        }
        if (container is CharBuffer)
        {
            CharBuffer buffer = (CharBuffer)container;
            int position;
            ValueConversion.TryGetInt(index, out position);
            // The char element is boxed to object so it can share the result stack with every
            // other pushed value.
            parser.GetResult().Push((object)buffer[position]);
            return;
        }
    }
}
