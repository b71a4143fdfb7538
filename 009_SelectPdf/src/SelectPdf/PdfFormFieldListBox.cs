/*
 * Gives access to the items and the selection of a list-box form field whose node is a
 * ContainerItem. The selection can hold more than one item. It can be read or written as indexes
 * or as values, and MultiSelect reads or changes whether more than one item may be chosen. Each
 * member checks the node type first. With any other node, getters return empty arrays, false or 0,
 * and setters are ignored.
 */
using System.Linq;

namespace SelectPdf
{
    /// <summary>
    /// PdfFormFieldListBox class. Represents a ListBox PdfFormField.
    /// </summary>
    public class PdfFormFieldListBox : PdfFormField
    {
        internal PdfFormFieldListBox(PdfDocument3 doc, DocumentNode2 field)
            : base(doc, field)
        {
        }

        /// <summary>
        /// Gets or sets the selected indexes in the form field for a ListBox control.
        /// </summary>
        public int[] SelectedIndexes
        {
            get
            {
                if (internalField is ContainerItem)
                {
                    // The indexes are returned as the node gives them. An empty array comes back
                    // both when nothing is selected and when the node is not a ContainerItem.
                    return (internalField as ContainerItem).GetSelectedIndices();
                }

                return new int[0];
            }
            set
            {
                // The array is passed to the node unchanged. It is not checked here against
                // MultiSelect or ItemsCount, so any limit on it rests with the node.
                if (internalField is ContainerItem)
                {
                    (internalField as ContainerItem).SetSelectedIndices(value);
                }
            }
        }

        /// <summary>
        /// Gets or sets the selected values in the form field for a ListBox control.
        /// </summary>
        public string[] SelectedValues
        {
            get
            {
                if (internalField is ContainerItem)
                {
                    // Values are returned as the node reports them, with no matching against Items
                    // in this class.
                    return (internalField as ContainerItem).GetSelectedValues();
                }

                return new string[0];
            }
            set
            {
                // As with SelectedIndexes, the values go to the node without a check for null,
                // duplicates or items that do not exist.
                if (internalField is ContainerItem)
                {
                    (internalField as ContainerItem).SetSelectedValues(value);
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the form field ListBox has multiple selection or it is single selection.
        /// </summary>
        public bool MultiSelect
        {
            get
            {
                if (internalField is ContainerItem)
                {
                    // MultiSelect is one node method name used two ways: without an argument it
                    // reads the flag, and with a bool it sets the flag.
                    return (internalField as ContainerItem).MultiSelect();
                }

                return false;
            }
            set
            {
                if (internalField is ContainerItem)
                {
                    (internalField as ContainerItem).MultiSelect(value);
                }
            }
        }

        /// <summary>
        /// Gets the number of the items in the form field listbox.
        /// </summary>
        public int ItemsCount
        {
            get
            {
                if (internalField is ContainerItem)
                {
                    // This count comes from the same GetItems() list that Items reads, so it
                    // equals Items.Length while the node is unchanged.
                    return (internalField as ContainerItem).GetItems().GetCount();
                }

                return 0;
            }
        }

        /// <summary>
        /// Gets the items from the ListBox form field.
        /// </summary>
        public string[] Items
        {
            get
            {
                if (internalField is ContainerItem)
                {
                    ChildList options = (internalField as ContainerItem).GetItems();
                    // The array is sized from GetCount(), and each slot takes the matching item's
                    // GetValue() in list order. Four items give indexes 0 to 3, and a list box
                    // with no items gives an empty array.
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
