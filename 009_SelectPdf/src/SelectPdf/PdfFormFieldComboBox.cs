/*
 * Exposes the selection and the item list of a combo form field whose node is a ContainerElement.
 * The selection can be set by index through SetFirstValue or by text through SetText, and these
 * are separate calls on the node. With any other node type the getters return -1, an empty string,
 * 0 or an empty array, and the setters do nothing.
 */
namespace SelectPdf
{
    /// <summary>
    /// PdfFormFieldComboBox. Represents a ComboBox PdfFormField.
    /// </summary>
    public class PdfFormFieldComboBox : PdfFormField
    {
        internal PdfFormFieldComboBox(PdfDocument3 doc, DocumentNode2 field)
            : base(doc, field)
        {
        }

        /// <summary>
        /// Gets or sets the index of the selected item in the combo.
        /// </summary>
        public int SelectedIndex
        {
            get
            {
                if (internalField is ContainerElement)
                {
                    // The index is returned straight from FirstValue(). No range check is made
                    // here, in either the getter or the setter.
                    return (internalField as ContainerElement).FirstValue();
                }

                return -1;
            }
            set
            {
                if (internalField is ContainerElement)
                {
                    (internalField as ContainerElement).SetFirstValue(value);
                }
            }
        }

        /// <summary>
        /// Gets or sets the selected value of the combo form field.
        /// </summary>
        public string SelectedValue
        {
            get
            {
                if (internalField is ContainerElement)
                {
                    // The selected value is read from Text() itself rather than looked up in Items
                    // through SelectedIndex.
                    return (internalField as ContainerElement).Text();
                }

                return string.Empty;
            }
            set
            {
                if (internalField is ContainerElement)
                {
                    (internalField as ContainerElement).SetText(value);
                }
            }
        }

        /// <summary>
        /// Gets the number of the items in the form field combo.
        /// </summary>
        public int ItemsCount
        {
            get
            {
                if (internalField is ContainerElement)
                {
                    // The count comes from the same GetItems() list that Items copies from, so it
                    // equals Items.Length while the node is unchanged.
                    return (internalField as ContainerElement).GetItems().GetCount();
                }

                return 0;
            }
        }

        /// <summary>
        /// Gets the array with the items present in combo list.
        /// </summary>
        public string[] Items
        {
            get {
                if (internalField is ContainerElement)
                {
                    ChildList options = (internalField as ContainerElement).GetItems();
                    // The array is sized once from GetCount(), and each slot gets the matching
                    // item's GetValue() in list order. Three options give a three-element array
                    // indexed 0 to 2, and a combo with no options gives an empty array.
                    string[] array = new string[options.GetCount()];

                    for (int i = 0; i < options.GetCount(); i++)
                    {
                        array[i] = options[i].GetValue();
                    }

                    return array;
                }

                return new string[0];
            }
        }
    }
}
