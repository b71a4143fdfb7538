/*
 * Exposes a list box field as its item strings, a set of selected values and a multi-select flag.
 * Each is read or written through the internal ChoiceField, and other field types give empty
 * arrays or false and ignore writes. Selected indexes are not stored: SelectedIndexes matches
 * Items against SelectedValues on each read. Both selection setters hand their array to nks
 * unchanged.
 */
using System.Collections.Generic;

namespace SelectPdf.Forms
{
    /// <summary>
    /// Class that contains a list box form field
    /// </summary>
    public class PdfFormFieldListBox : PdfFormField
    {
        internal PdfFormFieldListBox(Context document, InternalFormField formField)
            : base(document, formField)
        {
        }

        /// <summary>
        /// Gets or sets the selected item indexes
        /// </summary>
        public int[] SelectedIndexes
        {
            get
            {
                if ((object)internalField is ChoiceField)
                {
                    ChoiceField listField = (ChoiceField)(object)internalField;
                    List<int> ret = new List<int>();
                    string[] items = this.Items;
                    string[] values = this.SelectedValues;
                    // Results follow item order, not selection order, and an index is added once
                    // for every selected value equal to that item. Items {"A", "B", "C"} with
                    // values {"C", "A"} give {0, 2}, and selected values that match no item are
                    // dropped.
                    for (int i = 0; i < items.Length; i++)
                    {
                        for (int j = 0; j < values.Length; j++)
                        {
                            if (items[i] == values[j])
                            {
                                ret.Add(i);
                            }
                        }
                    }
                    return ret.ToArray();
                }
                return new int[] { };
            }
            set
            {
                // The indexes are passed on without being checked against ItemsCount or
                // MultiSelect.
                if ((object)internalField is ChoiceField)
                {
                    ((ChoiceField)(object)internalField).nks(value);
                }
            }
        }

        /// <summary>
        /// Gets or sets the selected list values
        /// </summary>
        public string[] SelectedValues
        {
            get
            {
                if ((object)internalField is ChoiceField)
                {
                    ChoiceField listField = (ChoiceField)(object)internalField;
                    string[] items = this.Items;
                    List<string> ret = new List<string>();
                    Value v = listField.xzt();
                    // The stored selection may be a single TextValue, giving one value, or a
                    // NodeList, giving one value per element; null or any other type gives an
                    // empty array.
                    if (v != null && v.GetType() == typeof(TextValue))
                    {
                        ret.Add(v.ToString());
                    }
                    else if (v != null && v.GetType() == typeof(NodeList))
                    {
                        NodeList arrayObj = (object)v as NodeList;
                        int count = arrayObj.wlb();
                        // Each element is turned into a string with ToString(), whatever its type.
                        for (int j = 0; j < count; j++)
                        {
                            ret.Add(arrayObj.wlh(j).ToString());
                        }
                    }
                    return ret.ToArray();
                }
                return new string[] { };
            }
            set
            {
                if ((object)internalField is ChoiceField)
                {
                    ((ChoiceField)(object)internalField).nks(value);
                }
            }
        }

        /// <summary>
        /// Gets or sets if the controll has multi select option checked
        /// </summary>
        public bool MultiSelect
        {
            get
            {
                // Other field types read as false, and the setter ignores them.
                if ((object)internalField is ChoiceField)
                {
                    return ((object)internalField as ChoiceField).nkx();
                }
                return false;
            }
            set
            {
                if ((object)internalField is ChoiceField)
                {
                    ((object)internalField as ChoiceField).nkv(value);
                }
            }
        }

        /// <summary>
        /// Get the items count that are defined in the list box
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
        /// Gets the defined items in the list box(option value if item has both option and default appearance)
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
                        // Exact type checks skip subclasses and arrays whose length is neither 1
                        // nor 2. A one-element array adds element 0, and a two-element array ["a",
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
