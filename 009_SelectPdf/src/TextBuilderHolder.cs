/*
 * Holds one replaceable StringBuilder, created empty, read and swapped through a getter and
 * setter.
 */
using System.Text;

internal sealed class TextBuilderHolder
{
    private StringBuilder _builder = new StringBuilder();

    public StringBuilder GetBuilder()
    {
        return this._builder;
    }

    public void SetBuilder(StringBuilder value)
    {
        this._builder = value;
    }
}
