/*
 * An ActionReference that also carries a readable, writable string name.
 */
namespace Select.Pdf
{
    internal interface INamedItem : ActionReference
    {
        string GetName();
        void SetName(string name);
    }
}
