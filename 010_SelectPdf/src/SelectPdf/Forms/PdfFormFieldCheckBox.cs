/*
 * Treats a field as a check box by casting it to PolicyFlags and reading its current value string,
 * where "Off" means unchecked and any other non-empty value means checked. Checking picks an on
 * value from the names the field or widget offers, keeping the last one that is not "Off", and
 * writes it with CreateFlagged; unchecking writes "Off". The per-widget methods take the on value
 * from one widget's keys, but write and read the value of the whole field. So when several widgets
 * share the field, checking one sets the field's value and every widget is then judged against it.
 */
namespace SelectPdf.Forms
{
    /// <summary>
    /// Class that contains a check box form field
    /// </summary>
    public class PdfFormFieldCheckBox : PdfFormField
    {
        internal PdfFormFieldCheckBox(Context document, InternalFormField formField)
            : base(document, formField)
        {
        }

        /// <summary>
        /// Gets or sets the check box checked status.
        /// </summary>
        public bool Checked
        {
            get
            {
                // A field that is not a PolicyFlags always reads as unchecked, and the setter
                // below does nothing for it.
                if ((object)internalField is PolicyFlags)
                {
                    string retVal = ((object)internalField as PolicyFlags).xzu();
                    if (!string.IsNullOrEmpty(retVal) && retVal != "Off")
                        return true;
                    return false;
                }
                return false;
            }
            set
            {
                if ((object)internalField is PolicyFlags)
                {
                    PolicyFlags cbField = (PolicyFlags)(object)internalField;
                    if (value)
                    {
                        string useValue = "Yes";
                        // The last option that is not "Off" wins, and "Yes" is used when there is
                        // none; for options {"Off", "On"} the written value is "On".
                        string[] checkBoxOptions = cbField.yal();
                        foreach (string opt in checkBoxOptions)
                        {
                            if (!"Off".Equals(opt))
                            {
                                useValue = opt;
                            }
                        }
                        cbField.CreateFlagged(useValue, false);
                    }
                    else
                    {
                        cbField.CreateFlagged("Off", false);
                    }
                }
            }
        }

        /// <summary>
        /// Sets the checked value of a check box widget
        /// </summary>
        /// <param name="checkValue">the check value</param>
        /// <param name="widgetIndex">the widget index</param>
        public void SetWidgetCheckedValue(bool checkValue, int widgetIndex)
        {
            // The cast throws if the field is not a PolicyFlags, whereas Checked skips such fields
            // without an error.
            PolicyFlags field = (PolicyFlags)(object)this.internalField;
            System.Collections.Generic.IList<AnnotationStyle> widgets = this.internalField.xzx();
            if (widgets.Count > 0)
            {
                // An index outside 0 to Count-1 leaves the field unchanged rather than throwing.
                if (widgetIndex >= 0 && widgetIndex < widgets.Count)
                {
                    if (checkValue)
                    {
                        //search for the checked value
                        System.Collections.Generic.ICollection<AttributeKey> keys = widgets[widgetIndex].fut().aagu();
                        string useValue = string.Empty;
                        foreach (AttributeKey key in keys)
                        {
                            if (key.afpk() != "Off")
                            {
                                useValue = key.afpk();
                            }
                        }
                        // The chosen value is written to the field as a whole, not to the single
                        // widget.
                        field.CreateFlagged(useValue, false);
                    }
                    else
                    {
                        field.CreateFlagged("Off", false);
                    }
                }
            }
        }

        /// <summary>
        /// Gets the checked value of a check box widget
        /// </summary>
        /// <param name="widgetIndex">the widget index</param>
        /// <returns>True if is check or false otherwise</returns>
        public bool GetWidgetCheckedValue(int widgetIndex)
        {
            PolicyFlags field = (PolicyFlags)(object)this.internalField;
            System.Collections.Generic.IList<AnnotationStyle> widgets = this.internalField.xzx();
            bool res = false;
            if (widgets.Count > 0)
            {
                // Fields with no widgets and out-of-range indexes give false.
                if (widgetIndex >= 0 && widgetIndex < widgets.Count)
                {
                        //search for the checked value
                        System.Collections.Generic.ICollection<AttributeKey> keys = widgets[widgetIndex].fut().aagu();
                        string useValue = string.Empty;
                        foreach (AttributeKey key in keys)
                        {
                            if (key.afpk() != "Off")
                            {
                                useValue = key.afpk();
                            }
                        }


                        string value = ((object)internalField as PolicyFlags).xzu();
                        // True only when the field value equals this widget's own on value; for
                        // example, keys {"Off", "Choice2"} with field value "Choice2" give true,
                        // while a field value of "Choice1" gives false.
                        if (!string.IsNullOrEmpty(value) && value == useValue)
                            res = true;
                }
            }
            return res;
        }
    }
}
