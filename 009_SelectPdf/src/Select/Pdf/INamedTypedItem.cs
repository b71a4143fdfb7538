/*
 * An IFormField2 with a settable label string and a Font2 label format.
 */
namespace Select.Pdf
{
    internal interface INamedTypedItem : IFormField2
    {
        string GetLabel();
        void SetLabel(string value);

        Font2 GetLabelFormat();
        void SetLabelFormat(Font2 value);
    }
}
