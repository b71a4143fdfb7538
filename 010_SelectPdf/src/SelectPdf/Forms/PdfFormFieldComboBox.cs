/*
 * Exposes a combo box field as a list of item strings plus one selected value. It works only when
 * the internal field is a ChoiceField, and gives -1, empty strings or empty arrays for other field
 * types. The index is not stored: SelectedIndex searches Items for SelectedValue on each read.
 * Setting either the index or the value passes a one-element array to nks.
 */
using System.Collections.Generic;

namespace SelectPdf.Forms
{
    /// <summary>
    /// Class that contains a combo box form field
    /// </summary>
    public class PdfFormFieldComboBox : PdfFormField
    {
        internal PdfFormFieldComboBox(Context document, InternalFormField formField)
            : base(document, formField)
        {
        }

        /// <summary>
        /// Gets or sets the selected item index
        /// </summary>
        public int SelectedIndex
        {
            get
            {
                if ((object)internalField is ChoiceField)
                {
                    string[] items = this.Items;
                    string val = this.SelectedValue;
                    // Returns the first item equal to the current value: items {"Red", "Green"}
                    // with value "Green" give 1, and a value not among the items gives -1.
                    for (int i = 0; i < items.Length; i++)
                    {
                        if (items[i] == val)
                        {
                            return i;
                        }
                    }
                    return -1;
                }
                return -1;
            }
            set
            {
                // No range check against ItemsCount is made; the index is handed to nks as is.
                if ((object)internalField is ChoiceField)
                {
                    ((ChoiceField)(object)internalField).nks(new int[] { value });
                }
            }
        }

        /// <summary>
        /// Gets or sets the selected combo value
        /// </summary>
        public string SelectedValue
        {
            get
            {
                if ((object)internalField is ChoiceField)
                {
                    string value = ((ChoiceField)(object)internalField).xzu();
                    return value;
                }
                return string.Empty;
            }
            set
            {
                if ((object)internalField is ChoiceField)
                {
                    ((ChoiceField)(object)internalField).nks(new string[] { value });
                }
            }
        }
        /// <summary>
        /// Get the items count that are defined in the combo box
        /// </summary>
        public int ItemsCount
        {
            get
            {
                // The whole Items array is rebuilt on each read just to count it.
                int count = this.Items.Length;
                return count;
            }
        }

        /// <summary>
        /// Gets the defined items in the combo box(option value if item has both option and default appearance)
        /// </summary>
        public string[] Items
        {
            get
            {
                if ((object)internalField is ChoiceField)
                {
                    ChoiceField listField = (ChoiceField)(object)internalField;
                    List<string> items = new List<string>();
                    foreach (Value po in listField.xzw())
                    {
                        // Entries are matched by exact type, so subclasses of NodeList or
                        // TextValue are skipped, as are arrays whose length is neither 1 nor 2. A
                        // one-element entry adds its only element, and a two-element entry ["a",
                        // "Apple"] adds "Apple".
                        if (po.GetType() == typeof(NodeList))
                        {
                            NodeList arrayObj = (object)po as NodeList;
                            if (arrayObj.wlb() == 1)
                            {
                                items.Add(arrayObj.wlh(0).ToString());
                            }
                            else if (arrayObj.wlb() == 2)
                            {
                                items.Add(arrayObj.wlh(1).ToString());
                            }
                        }
                        else if (po.GetType() == typeof(TextValue))
                        {
                            items.Add(po.ToString());
                        }
                    }
                    return items.ToArray();
                }
                return new string[] { };
            }
        }
    }
}
