/*
 * Reads and sets the chosen option of a radio button group whose node is a ChoiceField, and lists
 * that group's options. Selection by index and selection by value go to separate node methods, and
 * the option list comes from GetOptions(). With any other node type the getters give -1, an empty
 * string, 0 or an empty array, and writes are ignored.
 */
namespace SelectPdf
{
    /// <summary>
    /// PdfFormFieldRadioButtonList class. Represents a radio button list.
    /// </summary>
    public class PdfFormFieldRadioButtonList : PdfFormField
    {
        internal PdfFormFieldRadioButtonList(PdfDocument3 doc, DocumentNode2 field)
            : base(doc, field)
        {
        }

        /// <summary>
        /// Gets or sets the selected index for the form field radio button.
        /// </summary>
        public int SelectedIndex
        {
            get
            {
                if (internalField is ChoiceField)
                {
                    // The index is passed through unchanged in both directions. No check against
                    // ItemsCount is made here.
                    return (internalField as ChoiceField).GetSelectedIndex();
                }

                return -1;
            }
            set
            {
                if (internalField is ChoiceField)
                {
                    (internalField as ChoiceField).SetSelectedIndex(value);
                }
            }
        }

        /// <summary>
        /// Gets or sets the selected value for the form field radio button.
        /// </summary>
        public string SelectedValue
        {
            get
            {
                if (internalField is ChoiceField)
                {
                    // The selected value comes from GetSelectedValue() directly, not from a lookup
                    // of SelectedIndex in Items.
                    return (internalField as ChoiceField).GetSelectedValue();
                }

                return string.Empty;
            }
            set
            {
                if (internalField is ChoiceField)
                {
                    (internalField as ChoiceField).SetSelectedValue(value);
                }
            }
        }

        /// <summary>
        /// Gets the number of items in the radio button form field.
        /// </summary>
        public int ItemsCount
        {
            get
            {
                if (internalField is ChoiceField)
                {
                    // The count is read from GetOptions(), the same collection Items copies from.
                    return (internalField as ChoiceField).GetOptions().GetCount();
                }

                return 0;
            }
        }

        /// <summary>
        /// Gets all the items in the radio button form field list.
        /// </summary>
        public string[] Items
        {
            get
            {
                if (internalField is ChoiceField)
                {
                    ElementCollection4 options = (internalField as ChoiceField).GetOptions();
                    // Each slot takes the matching option's GetValue() in collection order. A
                    // group of three buttons gives a three-element array, and a group with no
                    // options gives an empty one.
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
