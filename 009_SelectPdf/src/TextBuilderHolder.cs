using System.Text;

internal sealed class TextBuilderHolder
{
    private static StringBuilder _builder = new StringBuilder();

    public StringBuilder GetBuilder()
    {
        return TextBuilderHolder._builder;
    }

    public void SetBuilder(StringBuilder value)
    {
        TextBuilderHolder._builder.Append(value);
    }
}
